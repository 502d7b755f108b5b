' Stand-in for the imaging SDK's enumerations: only the members the callers name or cast.
' Numbers are this stand-in's own, except where a caller casts a number (kept so those casts land on the meant member).

Public Enum GdPictureStatus
    OK = 0
    GenericError = 1
    InvalidParameter = 2
    NotImplemented = 6
    WrongState = 8
    FileNotFound = 10
    UnknownImageFormat = 13
    UnsupportedFeature = 30
    PrintingError = 31
    OCRFailed = 32
    ProcessTimeout = 33
End Enum

Public Enum LicenseType
    Unknown = 0
End Enum

Public Enum MICRAlignment
    None = 0
End Enum

Public Enum DocumentType
    DocumentTypeUnknown = 0
    DocumentTypeBitmap = 1
    DocumentTypePDF = 2
End Enum

Public Enum DocumentFormat
    DocumentFormatUNKNOWN = 0
    DocumentFormatPDF = 1
    DocumentFormatRTF = 2
    DocumentFormatWORD = 3
    DocumentFormatWORD_XML = 4
    DocumentFormatDOC = 5
    DocumentFormatDOCX = 6
    DocumentFormatWMF = 7
    DocumentFormatTXT = 8
End Enum

Public Enum PdfConformance
    PDF = 0
    PDF_A_1a = 1
    PDF_A_1b = 2
    PDF_A_2a = 3
    PDF_A_2b = 4
    PDF_A_2u = 5
    PDF_A_3a = 6
    PDF_A_3b = 7
    PDF_A_3u = 8
    PDF1_0 = 10
    PDF1_1 = 11
    PDF1_2 = 12
    PDF1_3 = 13
    PDF1_4 = 14
    PDF1_5 = 15
    PDF1_6 = 16
    PDF1_7 = 17
    PDF2_0 = 21
End Enum

Public Enum PdfMeasurementUnit
    PdfMeasurementUnitPoint = 0
    PdfMeasurementUnitInch = 1
    PdfMeasurementUnitMillimeter = 2
    PdfMeasurementUnitCentimeter = 3
End Enum

Public Enum PdfOrigin
    PdfOriginBottomLeft = 0
    PdfOriginTopLeft = 1
End Enum

Public Enum PdfStandardFont
    PdfStandardFontCourier = 0
    PdfStandardFontHelvetica = 1
    PdfStandardFontHelveticaBold = 2
    PdfStandardFontHelveticaOblique = 3
    PdfStandardFontHelveticaItalic = 3
    PdfStandardFontHelveticaBoldOblique = 4
    PdfStandardFontTimesBold = 5
    PdfStandardFontTimesRoman = 6
End Enum

Public Enum TextAlignment
    TextAlignmentNear = 0
    TextAlignmentCenter = 1
    TextAlignmentFar = 2
End Enum

Public Enum PdfSignatureCertificationLevel
    PdfSignatureNoCertification = 0
    NotCertified = 0
    PdfSignatureCertifiedNoChangesAllowed = 1
    NoChanges = 1
    PdfSignatureCertifiedAllowFormFilling = 2
    FormFilling = 2
    PdfSignatureCertifiedAllowAnnotationsAndFormFilling = 3
    FormFillingAndAnnotations = 3
End Enum

Public Enum PdfSignatureHash
    PdfSignatureSha256 = 0
    SHA256 = 0
    SHA384 = 1
    SHA512 = 2
End Enum

Public Enum PdfSignatureMode
    PdfSignatureSubfilterPkcs7Detached = 0
    PdfSignatureModeAdobePPKMS = 1
End Enum

Public Enum PdfEncryption
    PdfEncryptionNone = 0
    PdfEncryption128BitRC4 = 1
    PdfEncryption128BitAES = 2
    PdfEncryption256BitAES = 3
End Enum

Public Enum PdfPortFolioType
    PdfPortFolioTypeNone = 0
    PdfPortFolioTypeDetails = 1
End Enum

Public Enum PdfCompression
    PdfCompressionNone = 0
    PdfCompressionFlate = 1
    PdfCompressionCCITT4 = 2
    PdfCompressionJpeg = 3
End Enum

Public Enum PdfAdvancedImageCompression
    PdfAdvancedImageCompressionNone = 0
    PdfAdvancedImageCompressionMRC = 1
    PdfAdvancedImageCompressionJBIG2 = 2
End Enum

Public Enum PrinterColorMode
    PrinterColorModeColor = 0
    PrinterColorModeMonochrome = 1
End Enum

Public Enum TiffCompression
    TiffCompressionAUTO = 0
    TiffCompressionNONE = 1
    TiffCompressionCCITT3 = 2
    TiffCompressionCCITT4 = 3
    TiffCompressionCCITTRLE = 4
    TiffCompressionCCITTRLEW = 5
    TiffCompressionDEFLATE = 6
    TiffCompressionADOBEDEFLATE = 7
    TiffCompressionJPEG = 8
    TiffCompressionOJPEG = 9
    TiffCompressionLZW = 10
    TiffCompressionPACKBITS = 11
    TiffCompressionTHUNDERSCAN = 12
    TiffCompressionNEXT = 13
End Enum

Public Enum ExrCompression
    ExrCompressionNone = 0
    ExrCompressionZip = 1
End Enum

Public Enum OCRContext
    OCRContextDocument = 0
    Document = 0
    OCRContextSingleLine = 1
    SingleLine = 1
    OCRContextSingleWord = 2
    SingleWord = 2
    OCRContextSingleBlockVertText = 3
    OCRContextSingleBlockVertical = 3
    SingleBlockVertical = 3
    OCRContextSingleColumn = 4
    SingleColumn = 4
    OCRContextRawLine = 5
    RawLine = 5
    OCRContextSingleBlock = 6
    SingleBlock = 6
    OCRContextSparseText = 7
    SparseText = 7
    OCRContextSingleChar = 8
    SingleChar = 8
    OCRContextSparseTextOSD = 9
    OCRContextSingleWordCircle = 10
    SingleWordCircle = 10
    None = 20
    [Date] = 21
    Number = 22
    Currency = 23
    Money = 23
    FreeText = 24
    Table = 25
    MixedTextBlocks = 26
End Enum

Public Enum OCRMode
    FavorSpeed = 0
    Speed = 0
    FastQuality = 0
    FavorAccuracy = 1
    Quality = 1
    BestQuality = 1
End Enum

Public Enum OCRSpecialContext
    OCRContextNone = 0
    OCRContextLine = 1
    OCRContextMRZ = 3
    OCRContextHandwriting = 6
End Enum

Public Enum KeyValuePairDataType
    KeyValuePairDataTypeText = 0
    KeyValuePairDataTypeNumber = 1
    KeyValuePairDataTypeDate = 2
    KeyValuePairDataTypeEmail = 3
    KeyValuePairDataTypeUrl = 4
End Enum

Public Enum OMRMode
    MarkAsBlack = 0
    MarkAsWhite = 1
End Enum

Public Enum LineRemoveOrientation
    Horizontal = 0
    Vertical = 1
End Enum

Public Enum ForegroundMixMode
    ForegroundMixModeCOPYPEN = 0
    ForegroundMixModeMASKPEN = 13
End Enum

Public Enum Barcode1DReaderType
    Barcode1DReaderNone = 0
    Barcode1DReaderIndustrial2of5 = 1
    Barcode1DReaderInverted2of5 = 2
    Barcode1DReaderInterleaved2of5 = 4
    Barcode1DReaderIata2of5 = 8
    Barcode1DReaderMatrix2of5 = 16
    Barcode1DReaderCode39 = 32
    Barcode1DReaderCodabar = 64
    Barcode1DReaderBcdMatrix = 128
    Barcode1DReaderDataLogic2of5 = 256
    Barcode1DReaderCode128 = 512
    Barcode1DReaderCODE93 = 1024
    Barcode1DReaderEAN13 = 2048
    Barcode1DReaderUPCA = 4096
    Barcode1DReaderEAN8 = 8192
    Barcode1DReaderUPCE = 16384
    Barcode1DReaderADD5 = 32768
    Barcode1DReaderADD2 = 65536
End Enum

Public Enum Barcode1DWriterType
    Barcode1DWriterEAN13 = 4
    Barcode1DWriterEAN8 = 5
    Barcode1DWriterInterleaved2of5 = 6
    Barcode1DWriterUPCA = 7
    Barcode1DWriterIndustrial2of5 = 8
    Barcode1DWriterCode39 = 9
    Barcode1DWriterDPLeitcode = 20
    Barcode1DWriterCode128 = 26
    Barcode1DWriterCode93 = 31
End Enum

Public Enum Barcode1DReaderScanMode
    BestSpeed = 0
    BestQuality = 1
End Enum

Public Enum BarcodeDataMatrixReaderScanMode
    BestSpeed = 0
    BestQuality = 1
End Enum

Public Enum BarcodeQRReaderScanMode
    BestSpeed = 0
    BarcodeQRReaderNormalScan = 0
    BestQuality = 1
End Enum

Public Enum BarcodePDF417ReaderScanMode
    BestSpeed = 0
    BestQuality = 1
End Enum

Public Enum BarcodeAztecReaderScanMode
    BestSpeed = 0
    BestQuality = 1
End Enum

Public Enum PatchCodeType
    PatchCodeUnknown = 0
    PatchCode1 = 1
    PatchCode2 = 2
    PatchCode3 = 3
    PatchCode4 = 4
    PatchCode6 = 6
    PatchCodeT = 7
End Enum

Public Enum BarcodeQREncodingMode
    BarcodeQREncodingModeUndefined = 0
    BarcodeQREncodingModeNumeric = 1
    BarcodeQREncodingModeAlphaNumeric = 2
    BarcodeQREncodingModeByte = 3
End Enum

Public Enum BarcodeQRErrorCorrectionLevel
    BarcodeQRErrorCorrectionLevelL = 0
    BarcodeQRErrorCorrectionLevelM = 1
    BarcodeQRErrorCorrectionLevelQ = 2
    BarcodeQRErrorCorrectionLevelH = 3
End Enum

Public Enum BarcodeDataMatrixEncodingMode
    BarcodeDataMatrixEncodingModeUndefined = 0
End Enum

Public Enum BarcodeDataMatrixVersion
    BarcodeDataMatrixVersionAuto = 0
End Enum

' Viewer enumerations (GdViewer).
Public Enum ViewerZoomMode
    ZoomMode100 = 0
    ZoomModeFitToViewer = 1
    ZoomModeWidthViewer = 2
    ZoomModeCustom = 3
End Enum

Public Enum ViewerMouseMode
    MouseModeDefault = 0
    MouseModeAreaSelection = 1
    MouseModeAreaZooming = 2
    MouseModePan = 3
End Enum

Public Enum ViewerMouseWheelMode
    MouseWheelModeZoom = 0
    MouseWheelModeVerticalScroll = 1
End Enum

Public Enum ViewerDocumentAlignment
    DocumentAlignmentTopLeft = 0
    DocumentAlignmentMiddleCenter = 2
End Enum

Public Enum ViewerDocumentPosition
    DocumentPositionTopLeft = 0
    DocumentPositionMiddleCenter = 2
End Enum

Public Enum DisplayQuality
    DisplayQualityAutomatic = 0
    DisplayQualityLow = 1
    DisplayQualityBilinear = 2
    DisplayQualityBicubic = 3
    DisplayQualityHighQualityBicubic = 4
End Enum

Public Enum MouseButton
    MouseButtonNone = 0
    MouseButtonLeft = 1
    MouseButtonRight = 2
End Enum

Public Enum PageDisplayMode
    SinglePageView = 0
    MultiplePagesView = 1
End Enum
