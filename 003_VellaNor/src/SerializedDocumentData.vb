''' <summary>
''' Acts as a plain data carrier: every member is a public read-write auto-property of type String,
''' with no constructor, validation or behavior, so each value is Nothing until a caller assigns it.
''' Since dates, flags and identifiers are all held as text, converting them to Date, Boolean or
''' numeric types and checking their format is left to the code that fills or reads the object.
''' </summary>
Public Class SerializedDocumentData
    Public Property sFullpath As String
    Public Property sAkte As String
    Public Property sAbsender As String
    Public Property EmpfaengerArt As String
    Public Property sBemerkung As String
    ''' <summary>
    ''' Dates are kept as text with no format enforced, so the code that writes them and the code
    ''' that reads them must use the same format.
    ''' </summary>
    Public Property dtDatum As String
    Public Property dtZugangsdatum As String
    Public Property sSchlagW As String
    Public Property sRubrik As String
    Public Property sPosteing As String
    Public Property sRAEPost_AbSAkte As String
    Public Property sRAEPost_AbsName As String
    Public Property sRAEPost_AbsSB As String
    Public Property sRAEPost_AbsAdresse As String
    Public Property sRAEPost_EmpfName As String
    Public Property sRAEPost_EmpfSB As String
    Public Property sRAEPost_EmpfAdresse As String
    Public Property sStamp As String
    Public Property QuelleIntValue As String
    Public Property Crypto As String
    Public Property sUnterordner As String
    Public Property sPoolName As String
    Public Property sRADatPathUsed As String
    Public Property sExternalPoolPath As String
    Public Property sDKSWeg As String
    Public Property sDKSRichtung As String
    Public Property sDKSKuerzel As String
    ''' <summary>
    ''' Flags are Strings rather than Boolean, so an unset flag is Nothing, not False.
    ''' </summary>
    Public Property bSofortnachricht As String
    Public Property ReceiptStamp As String
    Public Property dtFrist1 As String
    Public Property dtWV1 As String
    Public Property bDrucken As String
    Public Property bLoeschen As String
    Public Property lOnlineRechnung As String
    Public Property bAktePoolPreset As String
    Public Property DocumentDate As String
    Public Property selectedForVerfuegung As String
    ''' <summary>
    ''' Identifiers compare as strings, so "07" and "7" count as different values.
    ''' </summary>
    Public Property TheRecordID As String
    Public Property TheParentRecordID As String
    Public Property DMSArchDateiname As String
    Public Property IsMessageConfidential As String
    Public Property iDMSDokStatus As String
    Public Property iDMSDokBearbeiter As String
    Public Property NeedsValidation As String
    Public Property UserAllowsItToSave As String
    Public Property uniqueID As String
    Public Property Quelle As String
    Public Property TheLastChangeDate As String
    Public Property beAStructureType As String
    Public Property TheMessageID As String
    Public Property TheEEBStatus As String
    Public Property VisitenKartenInfo As String
    Public Property BeaIsStructuredDatasetValid As String
    Public Property ExtractedText As String
    Public Property SerializedFilePath As String
    ''' <summary>
    ''' The extension is stored exactly as assigned, with no change of case and no leading dot added
    ''' or removed.
    ''' </summary>
    Public Property SourceFileExtension As String ' Quelldateiendung
    Public Property DocumentType As String     ' Dokument Hauptart

End Class
