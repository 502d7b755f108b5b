''' <summary>
''' Public module fields act as global OCR options, reachable anywhere without qualification and
''' shared by all threads.
''' </summary>
Module OcrSettings
    Public m_DictPath As String = ip.x00827
    Public m_Dictlang As String = ip.x01458
    Public m_PDFA As Boolean = False
    Public m_Finished As Boolean = False
    Public m_Threads As Int32 = 0
    Public m_Loglevel As String = ip.x01151
    Public m_DeleteBlankPages As Boolean = False
    ''' <summary>
    ''' Stored as a Single, so fractional thresholds such as 97.5 fit.
    ''' </summary>
    Public m_blankPageConfidence As Single = 99
    Public m_pageCount As Int32 = 0
    Public m_autoRotate As Boolean = True
    Public m_MainOCRWithWhitelist As String = ""
    Public m_BlankSpaceDetectorValue As Int32 = 8

End Module
