' Loads one configuration object into the service's shared fields, so that settings are read from
' fields of Service1 rather than from the object passed in. Before copying, two optional encrypted
' files beside AppPath are decrypted with Simple3Des, split on "~" and used to fill the
' digital-signature and GDrive fields. The copy then runs top to bottom. Settings held in compact
' forms (pipe-separated coordinates, JSON text, Base64 AES-encrypted secrets, tilde-separated
' tags) are parsed inline, most inside their own try block, so a bad value falls back or is
' skipped without stopping the rest. The outcome is reported through an OperationalResult(Of
' String) rather than by throwing.
Imports pelvozo.logging
Imports System.IO
Imports GdPicture14
Imports ipa_api
Imports ipa_api.sellenex.ipadbconnect.objects
Imports ipa_api.objects.kundenobjects
Imports System.Management
Imports pelvozo.sqlitedblocal
Imports System.Text.RegularExpressions
Imports System.Xml.XPath
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "Configdatei einlesen"

    ''' <summary>
    ''' Copies every setting from c into the matching field and returns x. Success becomes True only
    ''' if the main assignment block reaches its end. Assignments happen in file order and are not
    ''' rolled back. If one throws into the main catch, every field assigned before it already holds
    ''' the new value, and every field after it keeps whatever the previous call left. Callers
    ''' should check Success or HasException before trusting the fields.
    ''' </summary>
    Private Function ApplyConfiguration(c As C2PDF_Konfig_AltObject) As OperationalResult(Of String)
        ' x is only ever written in three places: the final Success line and the two catch blocks
        ' below. A run that fails therefore never sets Success.
        Dim x As New OperationalResult(Of String)

        ' Each inner block below has its own catch. This outer handler is reached only if code
        ' inside one of those catch blocks throws, for example the Logging call in the
        ' digital-signature handler.
        Try
            ' The digital-signature settings come only from the encrypted file, not from c. Any
            ' failure here is logged and the method goes on with the GDrive and main blocks.
            Try

                'Lizenzdatei für den digitlen signierung Konfig hierfür in diese Methode genommen, da das eine optionale erweiterung ist. Wird am ende so auch ausgeführt
                If System.IO.File.Exists(AppPath + "IPA-Config-1.ini") Then
                    ' The whole file text is decrypted in one call with this fixed key string. The
                    ' file must have been encrypted with the same key, or DecryptData fails and
                    ' the catch below logs the error.
                    Dim encryptobj As New Simple3Des("IpAddgtaTs678_")
                    Dim filecontentencrypted As String = My.Computer.FileSystem.ReadAllText(AppPath + "IPA-Config-1.ini")
                    ' After decryption the literal marker "#chr(10)" is turned into a real line
                    ' feed, so a field can carry multi-line text, and the result is split on "~".
                    ' For example, a decrypted "a#chr(10)b~x" gives "a" + LF + "b" as entry 0 and
                    ' "x" as entry 1. At least 14 entries are needed. With fewer, the first
                    ' missing index throws, the catch logs it, and the fields assigned before that
                    ' index keep their new values.
                    Dim ini() As String = encryptobj.DecryptData(filecontentencrypted).Replace("#chr(10)", Chr(10)).Split("~"c)
                    ' Position in the decrypted list decides meaning. Index 0 is the pfx file,
                    ' then password, stamp flag, image, validation mark, reason, location, contact
                    ' info and signer name, indexes 9 to 12 are the placement box, and 13 is the
                    ' certification level. Reordering the file breaks the mapping.
                    dsPfxFile = ini(0)
                    dsSignaturePassword = ini(1)
                    dsSignatureWithStamp = ini(2)
                    dsImageSignature = ini(3)
                    dsValidationMark = ini(4)
                    dsReason = ini(5)
                    dsLocation = ini(6)
                    dsContactInfo = ini(7)
                    dsSignerName = ini(8)
                    dsDestXBottomLeft = ini(9)
                    dsDestYBottomLeft = ini(10)
                    dsWidth = ini(11)
                    dsHeight = ini(12)
                    ' An empty 14th entry falls back to "DoNotCertify", so a file written without
                    ' a certification level still loads.
                    If ini(13) <> "" Then
                        dsCertificationLevel = ini(13)
                    Else
                        dsCertificationLevel = "DoNotCertify"
                    End If
                    ' Only the contact info is written to the log, not the pfx path or the
                    ' password read above.
                    Logging("Digital Sign activated for: {" & dsContactInfo, processname:=System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
            Catch ex As Exception
                ' Logged under the name of this method, so decryption or index errors from the
                ' signature file can be told apart in the log.
                Logging("DigitalSign:ERROR: " & ex.Message, LogSeverity.Error, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try

            ' GDrive credentials also come only from an encrypted file. Unlike the signature
            ' block, a failure here is swallowed without any log entry, and the four fields keep
            ' their previous values or whatever was assigned before the failure.
            Try
                'gdrive.ini
                If System.IO.File.Exists(AppPath + "gdrive.ini") Then
                    ' A different key from the signature file is used, so the two encrypted files
                    ' cannot be swapped.
                    Dim encryptobj As New Simple3Des("TsT-An_DrE+N22!")
                    Dim filecontentencrypted As String = My.Computer.FileSystem.ReadAllText(AppPath + "gdrive.ini")
                    ' Same "#chr(10)" and "~" handling as the signature file. The file needs at
                    ' least four entries, in the order client ID, client key, application name,
                    ' user name. Extra entries are ignored.
                    Dim file() As String = encryptobj.DecryptData(filecontentencrypted).Replace("#chr(10)", Chr(10)).Split("~"c)
                    GDrive_ClientID = file(0)
                    GDrive_Clientkey = file(1)
                    GDrive_ApplicationName = file(2)
                    GDrive_Username = file(3)
                    ' Logs the application name and user name only; the client ID and key stay out
                    ' of the log.
                    Logging("GDrive activated for: {" & GDrive_ApplicationName & " with username: " & GDrive_Username, processname:=System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
            Catch ex As Exception

            End Try

            ' Main block that copies c into the fields. Anything that throws here without its own
            ' try, such as a null string being split or a bad number, lands in the catch near the
            ' end. That catch skips every remaining assignment and leaves Success unset.
            Try

                FolderToWatch = c.FolderToWatch
                ' ConfigFileFolder is given the watch folder as well, so both fields always hold
                ' the same path after a successful call.
                ConfigFileFolder = c.FolderToWatch
                fileFilterOCR = c.fileFilterOCR
                ' The filter is only split when it is non-empty. With an empty filter,
                ' FileFilterArray keeps the array from an earlier call. The text is lowercased and
                ' split on commas without trimming: "PDF,Tif" gives {"pdf","tif"}, while "pdf,
                ' tif" gives {"pdf"," tif"} with a leading space.
                If fileFilterOCR <> "" Then
                    FileFilterArray = Split(fileFilterOCR.ToLower, ",")
                End If
                FilterFilename = c.FilterFilename
                FilterPath = c.FilterPath

                DeleteSource = c.DeleteSource
                CreateBackup = c.CreateBackup
                BackupPath = c.BackupPath
                ocrlanguage = c.ocrlanguage
                subfolders = c.subfolders

                PackPDF = c.PackPDF
                CONVERT_1BPP = c.CONVERT_1BPP
                CONVERT_8BPP = c.CONVERT_8BPP
                SCALE_FACTOR = c.SCALE_FACTOR
                JPEG_QUALITY_COLOUR = c.JPEG_QUALITY_COLOUR
                JPEG_QUALITY_GRAY = c.JPEG_QUALITY_GRAY
                MakePDFA = c.MakePDFA
                pdfRotation = c.pdfRotation
                pdfRotationDegree = c.pdfRotationDegree
                AddTextfield = c.AddTextfield
                TextFieldName = c.TextFieldName
                TextfieldText = c.TextfieldText
                Fontsize = c.Fontsize
                Fontcolor = c.Fontcolor
                Bordercolor = c.Bordercolor
                Backgroundcolor = c.Backgroundcolor
                DistanceFromBottomLeftMM = c.DistanceFromBottomLeftMM
                DistanceFromBottomTopMM = c.DistanceFromBottomTopMM
                TextFieldWidth = c.TextFieldWidth
                TextFieldHigh = c.TextFieldHigh
                AddTextfieldEveryPage = c.AddTextfieldEveryPage
                TextfieldRotation = 0 'Textfeld Rotation mus als input 0 sein, da es in der PDF Serverklasse immer auf dem Wert 0 gesetzt wird. Bei diesem wert kann das weiterdrehen einstellen sehr schwierig werden. 

                AddCircle = c.AddCircle
                CircleFill = c.CircleFill
                CircleLinecolor = c.CircleLinecolor
                CircleFromLeftMM = c.CircleFromLeftMM
                CircleFromBottomMM = c.CircleFromBottomMM
                CircleRadius = c.CircleRadius

                KeepSourceFile = c.BC1
                BC1typ = c.BC1typ
                BC1filter = c.BC1filter
                BC1Hold = c.BC1Hold

                BC2 = c.BC2
                BC2typ = c.BC2typ
                BC2filter = c.BC2filter
                BC2Hold = c.BC2Hold

                BC3 = c.BC3
                BC3typ = c.BC3typ
                BC3filter = c.BC3filter
                BC3Hold = c.BC3Hold

                BC4 = c.BC4
                BC4typ = c.BC4typ
                BC4filter = c.BC4filter
                BC4Hold = c.BC4Hold

                BC5 = c.BC5
                BC5typ = c.BC5typ
                BC5filter = c.BC5filter
                BC5Hold = c.BC5Hold

                BC6 = c.BC6
                BC6typ = c.BC6typ
                BC6filter = c.BC6filter
                BC6Hold = c.BC6Hold

                BC7 = c.BC7
                BC7typ = c.BC7typ
                BC7filter = c.BC7filter
                BC7Hold = c.BC7Hold

                BCOrdering = c.BCOrdering

                BarcodeSplitting = c.BarcodeSplitting
                BarcodeValue = c.BarcodeValue
                BarcodetypForSplitting = c.BarcodetypForSplitting
                DeleteBarcodePage = c.DeleteBarcodePage
                BarcodereadSensitivity = c.BarcodereadSensitivity

                OverwriteExisting = c.OverwriteExisting
                CreateNewFile = c.CreateNewFile
                InsertBeforeFirst = c.InsertBeforeFirst
                InsertAfterLast = c.InsertAfterLast
                FinalStorePath = c.FinalStorePath
                FinalFileName = c.FinalFileName

                CreateMetafile = c.CreateMetafile
                MetafileExtension = c.MetafileExtension
                MetafileStorepath = c.MetafileStorepath
                MetaFileText = c.MetafileText

                PageCountFinalPDF = c.PageCountFinalPDF
                DeleteBlankPages = c.DeleteBlankPages
                BlankPageConfidence = c.BlankPageConfidence
                ConvertToBW = c.ConvertToBW
                FolderPriority = c.FolderPriority
                AutoRotate = c.AutoRotate
                ' OutputFormat may be overridden to "jpg" further down when outputAsJPG is set, so
                ' its final value is known only after that later line.
                OutputFormat = c.OutputFormat
                FixedPageSplitting = c.FixedPageSplitting
                FixedPageSplittingValue = c.FixedPageSplittingValue

                AddBarcode = c.AddBarcode
                AddBarcodeType = c.AddBarcodeType
                AddBarcodeFactorWidth = c.AddBarcodeFactorWidth
                AddBarcodeData = c.AddBarcodeData
                AddBarcodeDistanceLeft = c.AddBarcodeDistanceLeft
                AddBarcodeDistanceTop = c.AddBarcodeDistanceTop

                ReadXST = c.ReadXST
                ReadXSTPattern = c.ReadXSTPattern

                readLDAP = c.readLDAP
                LDAProot = c.LDAProot
                LDAPserver = c.LDAPserver
                LDAProot2 = c.LDAProot2
                LDAPserver2 = c.LDAPserver2
                LDAProot3 = c.LDAProot3
                LDAPserver3 = c.LDAPserver3
                LDAProot4 = c.LDAProot4
                LDAPserver4 = c.LDAPserver4
                LDAProot5 = c.LDAProot5
                LDAPserver5 = c.LDAPserver5
                LDAPsearchFilter = c.LDAPsearchFilter

                SAPExportfile = c.SAPExportfile
                WriteScanlog = c.WriteScanlog
                ScanlogData = c.ScanlogData
                ScanlogPath = c.ScanlogPath

                folderCounterDigits = c.folderCounterDigits
                mainCounterDigits = c.mainCounterDigits
                totalpageCounterDigits = c.totalpageCounterDigits

                PDFTitle = c.PDFTitle
                PDFAuthor = c.PDFAuthor
                PDFSubject = c.PDFSubject
                PDFKeywords = c.PDFKeywords
                MaxThreadsToUse = c.MaxThreadsToUse
                ThreadingForMorePages = c.ThreadingForMorePages


                SendEmail = c.SendEmail
                EmailFrom = c.EmailFrom
                EmailTo = c.EmailTo
                EmailCC = c.EmailCC
                EmailBCC = c.EmailBCC
                EmailSubject = c.EmailSubject
                EmailAttachment = c.EmailAttachment
                EmailBody = c.EmailBody

                PrintFile = c.PrintFile
                PrintPrinter = c.PrintPrinter
                PrintPrinter2 = c.PrintPrinter2
                PrintPrinter3 = c.PrintPrinter3
                PrintPrinter4 = c.PrintPrinter4
                PrintPrinter5 = c.PrintPrinter5

                PrintCopies = c.PrintCopies
                PrintColor = c.PrintColor
                PrintDuplex = c.PrintDuplex
                PrintDuplexOrientation = c.PrintDuplexOrientation
                PrintAllPages = c.PrintAllPages
                PrintFromPage = c.PrintFromPage
                PrintToPage = c.PrintToPage
                PrintAutorotate = c.PrintAutorotate

                Regex1 = c.Regex1
                Regex2 = c.Regex2
                Regex3 = c.Regex3
                Regex4 = c.Regex4
                Regex5 = c.Regex5
                Regex6 = c.Regex6
                Regex7 = c.Regex7
                Regex1Pattern = c.Regex1Pattern
                Regex2Pattern = c.Regex2Pattern
                Regex3Pattern = c.Regex3Pattern
                Regex4Pattern = c.Regex4Pattern
                Regex5Pattern = c.Regex5Pattern
                Regex6Pattern = c.Regex6Pattern
                Regex7Pattern = c.Regex7Pattern

                Regex1Group = c.Regex1Group
                Regex2Group = c.Regex2Group
                Regex3Group = c.Regex3Group
                Regex4Group = c.Regex4Group
                Regex5Group = c.Regex5Group
                Regex6Group = c.Regex6Group
                Regex7Group = c.Regex7Group


                upfrontToPDF = c.upfrontToPDF
                StoreFileSecondLocation = c.StoreFileSecondLocation
                ocrActive = c.ocrActive
                DeleteProcessedFileAfterMail = c.DeleteProcessedFileAfterMail
                DeleteProcessedFileAfterPrint = c.DeleteProcessedFileAfterPrint
                DeleteEmptyPageIf1Page = c.DeleteEmptyPageIf1Page
                pageNumbering = c.pageNumbering
                pageNumberingPre = c.pageNumberingPre
                pageNumberingPost = c.pageNumberingPost
                pageNumberingMax = c.pageNumberingMax
                pageNumberingSize = c.pageNumberingSize
                pageNumberingDistanceLeft = c.pageNumberingDistanceLeft
                pageNumberingDistanceBottom = c.pageNumberingDistanceBottom

                ImageStamp = c.ImageStamp
                ImageStampFile = c.ImageStampFile
                ImageStampFaktor = c.ImageStampFaktor
                ImageStampDistanceLeft = c.ImageStampDistanceLeft
                ImageStampDistanceBottom = c.ImageStampDistanceBottom
                AddImageStampEveryPage = c.AddImageStampEveryPage

                ReadASCII = c.ReadASCII
                ReadASCIIRegEx = c.ReadASCIIRegEx

                ' OCRZoneContext is cleared on every call, so text gathered under a previous
                ' configuration is not carried over.
                OCRZoneContext = ""
                OCRZone1 = c.OCRZone1
                ' Zone coordinates are a pipe-separated string: left|top|width|height|page, with
                ' an optional sixth blank-confidence value. For example, "10|20|100|30|1" gives
                ' left 10, top 20, width 100, height 30, page 1 and confidence 0. With an empty
                ' string, the zone's coordinate, pattern, language and whitelist fields keep their
                ' earlier values, while the OCRZone1 flag above is still updated.
                If c.OCRZone1Coordinates <> "" Then
                    Dim Value1() As String = c.OCRZone1Coordinates.Split("|"c)

                    ' Convert.ToSingle parses with the current culture, so the decimal separator
                    ' in the stored coordinates must match the server's culture. Fewer than five
                    ' parts, or a non-numeric part, throws into the main catch and stops all later
                    ' assignments.
                    OCRZone1left = Convert.ToSingle(Value1(0))
                    OCRZone1top = Convert.ToSingle(Value1(1))
                    OCRZone1width = Convert.ToSingle(Value1(2))
                    OCRZone1height = Convert.ToSingle(Value1(3))
                    OCRZone1Pagenumber = Convert.ToSingle(Value1(4))
                    ' Only a string with exactly six parts supplies a blank confidence. Five
                    ' parts, or seven or more, give 0.
                    If Value1.Length = 6 Then
                        OCRZone1BlankConfidence = Convert.ToSingle(Value1(5))
                    Else
                        OCRZone1BlankConfidence = 0
                    End If
                    OCRZone1Pattern = c.OCRZone1RegEx
                    OCRZone1Group = c.OCRZone1RegExGroup

                    OCRZone1Language = c.OCRZone1Language
                    OCRZone1CharWhitelist = c.OCRZone1CharWhitelist
                End If

                OCRZone2 = c.OCRZone2
                ' Same pipe format and fallback rules as zone 1: five or six parts,
                ' culture-dependent parsing, and earlier values kept when the string is empty.
                If c.OCRZone2Coordinates <> "" Then
                    Dim Value2() As String = c.OCRZone2Coordinates.Split("|"c)

                    OCRZone2left = Convert.ToSingle(Value2(0))
                    OCRZone2top = Convert.ToSingle(Value2(1))
                    OCRZone2width = Convert.ToSingle(Value2(2))
                    OCRZone2height = Convert.ToSingle(Value2(3))
                    OCRZone2Pagenumber = Convert.ToSingle(Value2(4))
                    If Value2.Length = 6 Then
                        OCRZone2BlankConfidence = Convert.ToSingle(Value2(5))
                    Else
                        OCRZone2BlankConfidence = 0
                    End If
                    OCRZone2Pattern = c.OCRZone2RegEx
                    OCRZone2Group = c.OCRZone2RegExGroup

                    OCRZone2Language = c.OCRZone2Language
                    OCRZone2CharWhitelist = c.OCRZone2CharWhitelist
                End If

                OCRZone3 = c.OCRZone3
                ' Same parsing as zone 1; a malformed string here also ends the whole main block,
                ' so zones 4 to 7 and everything after them stay unchanged.
                If c.OCRZone3Coordinates <> "" Then
                    Dim Value3() As String = c.OCRZone3Coordinates.Split("|"c)

                    OCRZone3left = Convert.ToSingle(Value3(0))
                    OCRZone3top = Convert.ToSingle(Value3(1))
                    OCRZone3width = Convert.ToSingle(Value3(2))
                    OCRZone3height = Convert.ToSingle(Value3(3))
                    OCRZone3Pagenumber = Convert.ToSingle(Value3(4))
                    If Value3.Length = 6 Then
                        OCRZone3BlankConfidence = Convert.ToSingle(Value3(5))
                    Else
                        OCRZone3BlankConfidence = 0
                    End If
                    OCRZone3Pattern = c.OCRZone3RegEx
                    OCRZone3Group = c.OCRZone3RegExGroup

                    OCRZone3Language = c.OCRZone3Language

                    OCRZone3CharWhitelist = c.OCRZone3CharWhitelist
                End If

                OCRZone4 = c.OCRZone4
                ' Same pipe format as zone 1; the blank confidence is read only when exactly six
                ' parts are present.
                If c.OCRZone4Coordinates <> "" Then
                    Dim Value4() As String = c.OCRZone4Coordinates.Split("|"c)

                    OCRZone4left = Convert.ToSingle(Value4(0))
                    OCRZone4top = Convert.ToSingle(Value4(1))
                    OCRZone4width = Convert.ToSingle(Value4(2))
                    OCRZone4height = Convert.ToSingle(Value4(3))
                    OCRZone4Pagenumber = Convert.ToSingle(Value4(4))
                    If Value4.Length = 6 Then
                        OCRZone4BlankConfidence = Convert.ToSingle(Value4(5))
                    Else
                        OCRZone4BlankConfidence = 0
                    End If
                    OCRZone4Pattern = c.OCRZone4RegEx
                    OCRZone4Group = c.OCRZone4RegExGroup

                    OCRZone4Language = c.OCRZone4Language

                    OCRZone4CharWhitelist = c.OCRZone4CharWhitelist
                End If

                OCRZone5 = c.OCRZone5
                ' Same pipe format as zone 1, with the same empty-string and culture rules.
                If c.OCRZone5Coordinates <> "" Then
                    Dim Value5() As String = c.OCRZone5Coordinates.Split("|"c)

                    OCRZone5left = Convert.ToSingle(Value5(0))
                    OCRZone5top = Convert.ToSingle(Value5(1))
                    OCRZone5width = Convert.ToSingle(Value5(2))
                    OCRZone5height = Convert.ToSingle(Value5(3))
                    OCRZone5Pagenumber = Convert.ToSingle(Value5(4))
                    If Value5.Length = 6 Then
                        OCRZone5BlankConfidence = Convert.ToSingle(Value5(5))
                    Else
                        OCRZone5BlankConfidence = 0
                    End If
                    OCRZone5Pattern = c.OCRZone5RegEx
                    OCRZone5Group = c.OCRZone5RegExGroup

                    OCRZone5Language = c.OCRZone5Language

                    OCRZone5CharWhitelist = c.OCRZone5CharWhitelist
                End If

                OCRZone6 = c.OCRZone6
                ' Same pipe format as zone 1.
                If c.OCRZone6Coordinates <> "" Then
                    Dim Value6() As String = c.OCRZone6Coordinates.Split("|"c)

                    OCRZone6left = Convert.ToSingle(Value6(0))
                    OCRZone6top = Convert.ToSingle(Value6(1))
                    OCRZone6width = Convert.ToSingle(Value6(2))
                    OCRZone6height = Convert.ToSingle(Value6(3))
                    OCRZone6Pagenumber = Convert.ToSingle(Value6(4))
                    If Value6.Length = 6 Then
                        OCRZone6BlankConfidence = Convert.ToSingle(Value6(5))
                    Else
                        OCRZone6BlankConfidence = 0
                    End If
                    OCRZone6Pattern = c.OCRZone6RegEx
                    OCRZone6Group = c.OCRZone6RegExGroup
                    OCRZone6Language = c.OCRZone6Language
                    OCRZone6CharWhitelist = c.OCRZone6CharWhitelist
                End If

                OCRZone7 = c.OCRZone7
                ' Same pipe format as zone 1. This is the last coordinate string, and a bad value
                ' here still skips every setting that follows.
                If c.OCRZone7Coordinates <> "" Then
                    Dim Value7() As String = c.OCRZone7Coordinates.Split("|"c)

                    OCRZone7left = Convert.ToSingle(Value7(0))
                    OCRZone7top = Convert.ToSingle(Value7(1))
                    OCRZone7width = Convert.ToSingle(Value7(2))
                    OCRZone7height = Convert.ToSingle(Value7(3))
                    OCRZone7Pagenumber = Convert.ToSingle(Value7(4))
                    If Value7.Length = 6 Then
                        OCRZone7BlankConfidence = Convert.ToSingle(Value7(5))
                    Else
                        OCRZone7BlankConfidence = 0
                    End If
                    OCRZone7Pattern = c.OCRZone7RegEx
                    OCRZone7Group = c.OCRZone7RegExGroup

                    OCRZone7Language = c.OCRZone7Language
                    OCRZone7CharWhitelist = c.OCRZone7CharWhitelist
                End If

                '10.04.2025 - umgewidmet auf Pickheight Edit. 
                OverwriteMetadataFileIfExists = c.FaxDocument
                '11.04.2025 - umgewidmet auf PickHeight Konfig.
                OmrKonfig = c.FaxNumber
                '05.04.2025 - umgewidmet auf Pickheight -> CSV Ausgabepfad. 
                OmrCsvFilePath = c.FaxIP
                ' Forces a .csv extension with a case-insensitive check. "out" becomes "out.csv",
                ' "Data.CSV" stays unchanged, and an empty value becomes ".csv". A null source
                ' value throws on ToLower and ends the main block.
                If Not OmrCsvFilePath.ToLower.EndsWith(".csv") Then OmrCsvFilePath += ".csv"
                '12.04.2025 - Umgewidmet auf Pickheight Pfad. 
                FaxDeleteProcessedFileAfterFax = c.FaxDeleteProcessedFileAfterFax
                '13.04.2025 - umgewidmet auf Pickheight - Tif hochskaliert erstellen.
                ExtendMetadataFileIfExists = c.FaxEmailAfterFax
                '14.04.2025 - Umgewidmet auf Pickheight - Kartei öffnen. 
                ChangeEmailSubject = c.FaxMailaddress

                TemplateManagerAltStringDB = c.tm

                TemplateManagementActive = c.TemplateManagementActive
                MainOCRWithWhitelist = c.MainOCRWithWhitelist
                FolderResponseDelay = c.FolderResponseDelay

                PictureEnhancement = c.PictureEnhancement
                PicConvertTo8BppGrayScaleAdv = c.PicConvertTo8BppGrayScaleAdv
                PicRemoveRedComponent = c.PicRemoveRedComponent
                PicRemoveGreenComponent = c.PicRemoveGreenComponent
                PicRemoveBlueComponent = c.PicRemoveBlueComponent

                PicDelate4Directions = c.PicDelate4Directions
                PicDelate8Directions = c.PicDelate8Directions

                PicFxBitonalErode8 = c.PicFxBitonalErode8

                PicDespeckle = c.PicDespeckle
                PicDespeckleMore = c.PicDespeckleMore
                PicBitonalRemoveIsolatedDots2x2 = c.PicBitonalRemoveIsolatedDots2x2

                PicAutoDeskew = c.PicAutoDeskew

                PicRemoveHolePunch = c.PicRemoveHolePunch
                PicRemoveLinesHorizontal = c.PicRemoveLinesHorizontal
                PicRemoveLinesVertical = c.PicRemoveLinesVertical

                PicBitonalTreshhold = c.PicBitonalTreshhold

                CreateMetafileANSI = c.CreateMetafileANSI
                ReadDatamatrixOnLastPageRegEx = c.ReadDatamatrixOnLastPageRegEx

                ESMEnabled = c.ESMEnabled
                ESMExecuteTime = c.ESMExecuteTime
                ESMScriptFile = c.ESMScriptFile
                ESMScriptFileTempStorePath = c.ESMScriptFileTempStorePath
                ESMFileText = c.ESMFile

                ExtractTextAsMetafile = c.ExtractTextAsMetafile
                ExtractTextAsMetafilePageSeperator = c.ExtractTextAsMetafilePageSeperator
                WriteXstCopy = c.WriteXstCopy
                DPIConvert2TIF = c.DPIConvert2TIF
                outputAsJPG = c.outputAsJPG
                ' Must stay after the OutputFormat assignment above. Moving it earlier would let
                ' c.OutputFormat overwrite the "jpg" choice.
                If outputAsJPG = True Then
                    OutputFormat = "jpg"
                End If
                PickLog = c.PickLog
                PickLogPath = c.PickLogPath
                PickLogPath = c.PickLogPath

                IsMasterServer = c.IsMasterServer
                IsSlaveServer = c.IsSlaveServer
                MasterServerIP = c.MasterServerIP

                dsDigitalSign = c.dsDigitalSign

                ReadSTRING = c.ReadString
                ReadSTRINGRegEx = c.ReadSTRINGRegEx
                ReadSTRINGFileExtension = c.ReadSTRINGFileExtension

                ChangeFileOwner = c.ChangeFileOwner
                ChangeFileOwnerValue = c.ChangeFileOwnerValue

                ChangeFolderOwner = c.ChangeFolderOwner

                AddBarcodeStamp = c.AddBarcodeStamp
                AddBarcodeStampValue = c.AddBarcodeStampValue
                AddBarcodeStampDistLeft = c.AddBarcodeStampDistLeft
                AddBarcodeStampDistTop = c.AddBarcodeStampDistTop
                AddBarcodeStampFaktor = c.AddBarcodeStampFaktor
                AddBarcodeStampEveryPage = c.AddBarcodeStampEveryPage

                GetAllBarcodes = c.GetAllBarcodes

                CheckIsAccountDisabled = c.CheckIsAccountDisabled

                'email send
                EmailCheckAttachmentSize = c.EmailCheckAttachmentSize
                Try
                    ' The configured wait time is taken as seconds and stored in milliseconds:
                    ' "2.5" gives 2500. CDbl uses the current culture. A value it cannot parse is
                    ' ignored silently, and the field keeps its previous value.
                    waittimeMailRequest = CDbl(c._waittime) * 1000
                Catch ex As Exception

                End Try
                EmailMaxAttachmentSize = c.EmailMaxAttachmentSize
                Try
                    Dim x1 As New ObjectContainer.EmailOut
                    ' Only the "SplitAttachment" key is read from the e-mail JSON. A missing key
                    ' or invalid JSON throws into the empty catch, leaving the split setting as it
                    ' was.
                    If Not IsNothing(c.emailOutJSON) AndAlso Not String.IsNullOrEmpty(c.emailOutJSON) Then
                        Dim jsonobjemailout As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.emailOutJSON)
                        If Not IsNothing(jsonobjemailout) Then
                            EmailSplitIfAttachmentIsBiggerThenMaxAttachmentSize = jsonobjemailout("SplitAttachment")
                        End If
                    End If
                Catch ex As Exception

                End Try

                Email_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted = c.ProcessJPG
                ScriptingModuleHoldScript = c.ScriptingModuleHoldScript
                OCRZone1DeleteBlanks = c.OCRZone1DeleteBlanks
                OCRZone2DeleteBlanks = c.OCRZone2DeleteBlanks
                OCRZone3DeleteBlanks = c.OCRZone3DeleteBlanks
                OCRZone4DeleteBlanks = c.OCRZone4DeleteBlanks
                OCRZone5DeleteBlanks = c.OCRZone5DeleteBlanks
                OCRZone6DeleteBlanks = c.OCRZone6DeleteBlanks
                OCRZone7DeleteBlanks = c.OCRZone7DeleteBlanks

                OCRZone1CharacterReplace = c.OCRZone1CharacterReplace
                OCRZone2CharacterReplace = c.OCRZone2CharacterReplace
                OCRZone3CharacterReplace = c.OCRZone3CharacterReplace
                OCRZone4CharacterReplace = c.OCRZone4CharacterReplace
                OCRZone5CharacterReplace = c.OCRZone5CharacterReplace
                OCRZone6CharacterReplace = c.OCRZone6CharacterReplace
                OCRZone7CharacterReplace = c.OCRZone7CharacterReplace


                lckFolderWaitTime = c.lckFolderWaitTime
                PDF_A_Standard = c.PDF_A_Standard
                BlankSpaceDetectorValue = c.BlankSpaceDetectorValue

                GDrive_Enabled = c.GDrive_enabled
                GDrive_foldername = c.GDrive_Foldername
                GDrive_filename = c.GDrive_Filename
                GDrive_RenameFileIfExists = c.GDrive_RenameFileIfExists
                GDrive_Basefolder = c.GDrive_Basefolder

                SharePoint_enabled = c.SharePoint_enabled
                SharePoint_Online = c.SharePoint_Online
                Try


                    ' Deserialized without a target type, so keys are read from the resulting
                    ' object through late binding. If the text is null or is not valid JSON, the
                    ' catch resets every SharePoint field to empty or False, the same state as a
                    ' null result. Because the connection settings arrive as one JSON string, the
                    ' field named SharePoint_uri is filled from the "clientUrl" key.
                    Dim objSharepointNew = Newtonsoft.Json.JsonConvert.DeserializeObject(c.SharePoint_uri)
                    If Not IsNothing(objSharepointNew) Then
                        SharePoint_uri = objSharepointNew("clientUrl")
                        SharePoint_useremail = objSharepointNew("userEmail")
                        SharePoint_userpass = objSharepointNew("userPass")

                        SharePoint_tenantId = objSharepointNew("tenantId")
                        SharePoint_Folder = objSharepointNew("sharepoint_folder")
                        SharePoint_OverwriteIfExists = objSharepointNew("overwrite")
                        SharePoint_NewVersionIfExists = objSharepointNew("newVersion") 'anderer Name weil das für den dialog auch bei Laufwerk verwendet wird

                        SharePoint_foldername = objSharepointNew("subFolder")
                        SharePoint_filename = objSharepointNew("fileName")
                    Else
                        SharePoint_uri = ""
                        SharePoint_useremail = ""
                        SharePoint_userpass = ""
                        SharePoint_tenantId = ""
                        SharePoint_Folder = ""
                        SharePoint_OverwriteIfExists = False
                        SharePoint_NewVersionIfExists = False 'anderer Name weil das für den dialog auch bei Laufwerk verwendet wird
                        SharePoint_foldername = ""
                        SharePoint_filename = ""
                    End If
                Catch ex As Exception
                    SharePoint_uri = ""
                    SharePoint_useremail = ""
                    SharePoint_userpass = ""
                    SharePoint_tenantId = ""
                    SharePoint_Folder = ""
                    SharePoint_OverwriteIfExists = False
                    SharePoint_NewVersionIfExists = False 'anderer Name weil das für den dialog auch bei Laufwerk verwendet wird
                    SharePoint_foldername = ""
                    SharePoint_filename = ""
                End Try

                Dropbox_enabled = c.Dropbox_enabled


                ' The access token is stored as Base64 of AES-encrypted bytes. The key is the
                ' SHA-256 hash of a fixed string, which always gives 32 bytes. This block has no
                ' try of its own, unlike the FTP, WebDAV and PDF password blocks, so a null or
                ' malformed value ends the main block and leaves every later setting unchanged.
                Dim accessTokenDecryptByte As Byte() = System.Convert.FromBase64String(c.Dropbox_AccessToken)
                Dim accessTokenHash As Byte() = System.Text.Encoding.UTF8.GetBytes("w9NI2t8nRisv1mg9uUqv")
                accessTokenHash = System.Security.Cryptography.SHA256.Create().ComputeHash(accessTokenHash)
                Dim accessTokenDecryptedByte As Byte() = pelvozo.encryption.encryption.AES_Decrypt(accessTokenDecryptByte, accessTokenHash)
                Dropbox_AccessToken = System.Text.Encoding.UTF8.GetString(accessTokenDecryptedByte)

                Dropbox_filename = c.Dropbox_filename
                Dropbox_foldername = c.Dropbox_foldername
                Dropbox_OverwriteIfExists = c.Dropbox_OverwriteIfExists
                Dropbox_NewVersionIfExists = c.Dropbox_NewVersionIfExists

                AttachMetadataFileToPDF = c.AttachMetadataFileToPDF

                ftp_enabled = c.Ftp_enabled
                ftp_ServerAddress = c.Ftp_ServerAddress
                ftp_Basefolder = c.Ftp_Basefolder
                ftp_username = c.Ftp_username
                ' ftp_userpass keeps the stored Base64 text as it is. The decrypted password is
                ' placed in ftp_UserEncrypted by the block below.
                ftp_userpass = c.Ftp_userpass
                ftp_OverwriteIfExists = c.Ftp_OverwriteIfExists
                ftp_NewVersionIfExists = c.Ftp_NewVersionIfExists
                Try
                    ' Same Base64 and SHA-256 key scheme as the access token. An empty value or
                    ' any decryption failure gives an empty ftp_UserEncrypted instead of stopping
                    ' the method.
                    If c.Ftp_userpass <> "" Then
                        Dim ftpuserpassDecryptByte As Byte() = System.Convert.FromBase64String(c.Ftp_userpass)
                        Dim ftpuserpassHash As Byte() = System.Text.Encoding.UTF8.GetBytes("w9NI2t8nRisv1mg9uUqv")
                        ftpuserpassHash = System.Security.Cryptography.SHA256.Create().ComputeHash(ftpuserpassHash)
                        Dim ftpuserpassDecryptedByte As Byte() = pelvozo.encryption.encryption.AES_Decrypt(ftpuserpassDecryptByte, ftpuserpassHash)
                        ftp_UserEncrypted = System.Text.Encoding.UTF8.GetString(ftpuserpassDecryptedByte)
                    Else
                        ftp_UserEncrypted = ""
                    End If
                Catch ex As Exception
                    ftp_UserEncrypted = ""
                End Try
                ftp_filename = c.Ftp_filename
                ftp_foldername = c.Ftp_foldername

                CloudDeleteFileAfterProcess = c.CloudDeleteFileAfterProcess

                DeletePagesWithSpecificText = c.DeletePagesWithSpecificText
                DeletePagesWithSpecificTextRegEx1 = c.DeletePagesWithSpecificTextRegEx1
                DeletePagesWithSpecificTextRegEx2 = c.DeletePagesWithSpecificTextRegEx2
                DeletePagesWithSpecificTextRegEx3 = c.DeletePagesWithSpecificTextRegEx3
                DeletePagesWithSpecificTextRegEx1G = c.DeletePagesWithSpecificTextRegEx1G
                DeletePagesWithSpecificTextRegEx2G = c.DeletePagesWithSpecificTextRegEx2G
                DeletePagesWithSpecificTextRegEx3G = c.DeletePagesWithSpecificTextRegEx3G

                BlankPageSplitting = c.BlankPageSplitting
                PicFXEdgeEnhance = c.PicFXEdgeEnhance
                mrcCompression = c.mrcCompression

                LoggedInUserFromVar = c.LoggedInUserFromVar
                GetAlsoBodyOfEmail = c.GetAlsoBodyOfEmail

                oneQ_active = c.oneQ_active
                oneQ_ProcessName = c.oneQ_ProcessName

                EmailSaveAttachmentsInSeperateFolder = c.EmailSaveAttachmentsInSeperateFolder
                EmailSaveAttachmentsInSeperateFolderName = c.EmailSaveAttachmentsInSeperateFolderName

                InputMoveFileAfterProcess = c.InputMoveFileAfterProcess
                InputMoveFileAfterProcessName = c.InputMoveFileAfterProcessName

                FileFormatNotConvertableFolder = c.FileFormatNotConvertableFolder
                FileFormatNotConvertableEmail = c.FileFormatNotConvertableEmail
                FileFormatNotConvertableAlwaysMail = c.FileFormatNotConvertableAlwaysMail

                AttachMailbodyToFile = c.AttachMailbodyToFile

                Zone7IsJobSplitter = c.BC7IsJobSplitter
                ZE7IsJobSplitterValue = c.BC7IsJobSplitterValue

                EmailImapMoveToFolder = c.EmailImapMoveToFolder

                JustMoveInputfileToOutputfolder = c.JustMoveInputfileToOutputfolder

                Webdav_enabled = c.Webdav_enabled
                Webdav_Url = c.Webdav_Url
                Webdav_Port = c.Webdav_Port
                Webdav_username = c.Webdav_username
                Try
                    ' Same decryption scheme with a different key source string, so values
                    ' encrypted for the FTP password cannot be reused here. An empty value gives
                    ' an empty password. A failure is swallowed and the previous password stays in
                    ' place.
                    If c.Webdav_password <> "" Then
                        Dim accessTokenDecryptBytew As Byte() = System.Convert.FromBase64String(c.Webdav_password)
                        Dim accessTokenHashw As Byte() = System.Text.Encoding.UTF8.GetBytes("6s6+Z3beckOCiF4ct/xfWQ==")

                        accessTokenHashw = System.Security.Cryptography.SHA256.Create().ComputeHash(accessTokenHashw)
                        Dim accessTokenDecryptedBytew As Byte() = pelvozo.encryption.encryption.AES_Decrypt(accessTokenDecryptBytew, accessTokenHashw)

                        Webdav_password = System.Text.Encoding.UTF8.GetString(accessTokenDecryptedBytew)
                    Else
                        Webdav_password = ""
                    End If

                Catch ex As Exception

                End Try

                DAenabled = c.DAenabled
                DAPathToDbFolder = c.DAPathToDbFolder

                '####################################################################
                'aktuell unterstützte varianten: 
                'Variante 1: ~12_42_4 -> <roomID>~<boxID>~<doctypeID>
                'Variante 2: ~1454668~213265~Vertrag~C1coloumnname~2024-04-08~C2~C1coloumnname~2024-04-08~C2~C1coloumnname~2024-04-08~C2 -> <doctypeID>~<Daten aus der Confs im Format C1coloumnname~2024-04-08~C2~C1>>oloumnname~2024-04-08~C~...
                '####################################################################
                Try

                    ' Splits only on a "~" that has no backslash before it, so "\~" stays inside a
                    ' segment. If no unescaped "~" exists (Count 1), the text is split on every
                    ' "~" or, failing that, on commas. Otherwise only the first segment is split
                    ' on "~". allTags is assigned only in these cases. With neither separator
                    ' present, reading its Length throws into the silent catch, and the ID fields
                    ' keep their earlier values.
                    Dim DATagnValueSplit As String() = Regex.Split(c.DATags, "(?<!\\)~")
                    Dim allTags As Object()
                    If DATagnValueSplit.Count = 1 Then
                        If c.DATags.Contains("~") Then

                            allTags = c.DATags.Split("~"c)
                        Else
                            If c.DATags.Contains(",") AndAlso Not c.DATags.Contains("~") Then
                                allTags = c.DATags.Split(","c)
                            End If

                        End If
                    Else
                        allTags = DATagnValueSplit(0).Split("~"c)
                    End If


                    ' Exactly three parts are required, and position decides meaning: index 0 goes
                    ' to IPA_doctypeID, 1 to IPA_roomID and 2 to IPA_boxID. For example, "12,42,4"
                    ' gives doctype 12, room 42 and box 4. Any other count leaves all three IDs
                    ' unchanged.
                    If allTags.Length = 3 Then
                        IPA_doctypeID = allTags(0)
                        IPA_roomID = allTags(1)
                        IPA_boxID = allTags(2)
                    End If

                    ' Metadata is taken only from the second unescaped segment. Later segments are
                    ' ignored, and with fewer than two segments IPA_Metadata keeps its earlier
                    ' value.
                    If DATagnValueSplit.Count >= 2 AndAlso Not String.IsNullOrEmpty(DATagnValueSplit(1)) Then
                        ' The last character of the segment is dropped: "C1name;" becomes
                        ' "C1name". A segment of one character becomes empty.
                        IPA_Metadata = DATagnValueSplit(1).Substring(0, DATagnValueSplit(1).Length - 1)

                        ' Metadata made of exactly three tilde-separated fields (two "~", escaped
                        ' or not) is discarded. "a~b~c" is cleared, while "a~b~c~d" and "a~b" are
                        ' kept.
                        If System.Text.RegularExpressions.Regex.IsMatch(IPA_Metadata, "^[^~]*?~[^~]*?~[^~]*?$") Then

                            IPA_Metadata = ""
                        End If
                    End If

                Catch ex As Exception

                End Try
                '#####################################################################################################

                DAWv = c.DAWv

                ScaleImageEnabled = c.ScaleImageEnabled
                ScaleImageWidthThreshold = c.ScaleImageWidthThreshold
                ScaleImageHeightThreshold = c.ScaleImageHeightThreshold
                ScaleImageWidthTarget = c.ScaleImageWidthTarget
                ScaleImageHeightTarget = c.ScaleImageHeightTarget
                ScaleImageInterpolation = c.ScaleImageInterpolation
                ScaleImageResolution = c.ScaleImageResolution

                TemplateManagerNutzen = c.TemplateManagerNutzen
                TemplateManagerTemplateDB = c.TemplateManagerTemplateDB
                TemplateManagerDoctypeDB = c.TemplateManagerDoctypeDB
                TemplateManagerImageDB = c.TemplateManagerImageDB
                TemplateManagerMinimumConfidence = c.TemplateManagerMinimumConfidence
                TemplateManagerTrainingspfad = c.TemplateManagerTrainingspfad
                TemplateManagerEmail = c.TemplateManagerEmail

                'PDF Encryption
                PdfEncryptionEnabled = c.PdfEncryptionEnabled

                '---- Decrypt Password
                Try
                    ' The user password is decrypted in place only when c holds a value. With an
                    ' empty value this field is not assigned at all and keeps whatever an earlier
                    ' call left. A failure here also skips the owner password, because both share
                    ' one try.
                    If c.PdfEncryptionUserpass <> "" Then
                        Dim PdfEncrypPwDecryptByte As Byte() = System.Convert.FromBase64String(c.PdfEncryptionUserpass)
                        Dim PdfEncrypUserPWHash As Byte() = System.Text.Encoding.UTF8.GetBytes("6s6+Z3beckOCiF4ct/xfWQ==")
                        PdfEncrypUserPWHash = System.Security.Cryptography.SHA256.Create().ComputeHash(PdfEncrypUserPWHash)
                        Dim PdfEncrypUserPWDecryptedByte As Byte() = pelvozo.encryption.encryption.AES_Decrypt(PdfEncrypPwDecryptByte, PdfEncrypUserPWHash)
                        PdfEncryptionUserpass = System.Text.Encoding.UTF8.GetString(PdfEncrypUserPWDecryptedByte)
                    End If

                    ' The owner password uses its own key source string, distinct from the user
                    ' password's. Both are hashed with SHA-256 into a 32-byte key before
                    ' AES_Decrypt.
                    If c.PdfEncryptionOwnerPass <> "" Then
                        Dim PdfEncrypPwOwnerDecryptByte As Byte() = System.Convert.FromBase64String(c.PdfEncryptionOwnerPass)
                        Dim PdfEncrypOwnerPWHash As Byte() = System.Text.Encoding.UTF8.GetBytes("fgShaikC3dzcfrotadCzj")
                        PdfEncrypOwnerPWHash = System.Security.Cryptography.SHA256.Create().ComputeHash(PdfEncrypOwnerPWHash)
                        Dim PdfEncrypOwnerPWDecryptedByte As Byte() = pelvozo.encryption.encryption.AES_Decrypt(PdfEncrypPwOwnerDecryptByte, PdfEncrypOwnerPWHash)
                        PdfEncryptionOwnerPass = System.Text.Encoding.UTF8.GetString(PdfEncrypOwnerPWDecryptedByte)
                    End If
                Catch ex As Exception

                End Try

                PdfEncryptionCanPrint = c.PdfEncryptionCanPrint
                PdfEncryptionCanCopy = c.PdfEncryptionCanCopy
                PdfEncryptionCanModify = c.PdfEncryptionCanModify
                PdfEncryptionCanAddNotes = c.PdfEncryptionCanAddNotes
                PdfEncryptionCanFillFields = c.PdfEncryptionCanFillFields
                PdfEncryptionCanCopyAccess = c.PdfEncryptionCanCopyAccess
                PdfEncryptionCanAssemble = c.PdfEncryptionCanAssemble
                PdfEncryptionCanPrintFull = c.PdfEncryptionCanPrintFull

                tifCompression = c.tifCompression
                AddMetafileToEmailAsAttachment = c.AddMetafileToEmailAsAttachment
                PdfAdvancedImageCompressionColorDetection = c.PdfAdvancedImageCompressionColorDetection

                SAPExportfileANSI = c.SAPExportfileANSI

                ReadDatamatrixOnLastPage = c.ReadDatamatrixOnLastPage
                WriteMetaDateToPDF = c.WriteMetaDateToPDF
                LDAPHomeDirExchange = c.LDAPHomeDirExchange
                TheTextInEmailBody = c.TheTextInEmailBody
                HelperBCConvert1bppTreshold = c.HelperBCConvert1bppTreshold
                DeleteOrgFilepathAfterProcess = c.DeleteOrgFilepathAfterProcess


                '22.07.2020 - neue Tasks
                Zone6IsJobSplitter = c.BC6IsJobSplitter
                ZE6IsJobSplitterValue = c.BC6IsJobSplitterValue
                Zone5IsJobSplitter = c.BC5IsJobSplitter
                ZE5IsJobSplitterValue = c.BC5IsJobSplitterValue
                Zone4IsJobSplitter = c.BC4IsJobSplitter
                ZE4IsJobSplitterValue = c.BC4IsJobSplitterValue
                Zone3IsJobSplitter = c.BC3IsJobSplitter
                ZE3IsJobSplitterValue = c.BC3IsJobSplitterValue
                Zone2IsJobSplitter = c.BC2IsJobSplitter
                ZE2IsJobSplitterValue = c.BC2IsJobSplitterValue
                Zone1IsJobSplitter = c.BC1IsJobSplitter
                ZE1IsJobSplitterValue = c.BC1IsJobSplitterValue
                WriteXmlCopy = c.WriteXmlCopy
                NoSecondMetafileIfScanToExistingPDF = c.NoSecondMetafileIfScanToExistingPDF
                ConvertEXml = c.ConvertXmlToPDF
                ConvertXmlToPDFDeleteXml = c.ConvertXmlToPDFDeleteXml
                EmbeddFileInPdf = c.EmbeddFileInPdf
                EmbeddFileExtension = c.EmbeddFileExtension
                EmbeddFileDeleteAfter = c.EmbeddFileDeleteAfter
                EmbeddFileEmbeddedFilename = c.EmbeddFileEmbeddedFilename

                ZUGFeRD = c.ZUGFeRD
                ZUGFeRD_Profil = c.ZUGFeRD_Profil

                DataExchangerStr = c.DataExchanger
                LDAPField = c.LDAP_Field

                HandwrittenOCR = c.HandwrittenOCR

                'Modifiziert vom 11.04.2024
                Dim splitToccoURL As String() = c.toccoURL.Split("|")
                If Not String.IsNullOrEmpty(splitToccoURL(0)) Then
                    ToccoStoreInTocco = Convert.ToBoolean(splitToccoURL(0))
                    If splitToccoURL.Count > 1 Then
                        ToccoUrl = splitToccoURL(1)
                        ToccoUser = c.toccoUser
                        ToccoApiKey = c.toccoAPIKey
                        ToccoXBusinessHeader = c.toccoXBusinessHeader
                        ToccoInfoMail = c.processInformationEmail
                        ToccoResourcePk = c.toccoResourcePK
                    End If
                End If

                'Vitec Modification from 15.04.2024

                Dim splitVitecURL As String() = c.vitecUrl.Split("|")
                ' Unlike the block above, the flag and the credentials are handled separately
                ' here. The credentials are copied whenever a URL part exists, even when the flag
                ' part is empty and the flag keeps its previous value.
                If Not String.IsNullOrEmpty(splitVitecURL(0)) Then VitecStoreInVitec = Convert.ToBoolean(splitVitecURL(0))
                If splitVitecURL.Count > 1 Then
                    VitecUrl = splitVitecURL(1)
                    VitecUser = c.vitecUser
                    VitecPassword = c.vitecPassword
                    VitecAdvertise = c.vitecAdvertise
                    VitecInfoMail = c.processInformationEmail
                End If

                'OneDrive Modified in Version 9.0.3.6 ab 20.07.2024
                Try
                    Dim newOneObj As New ObjectContainer.oneDriveObject
                    ' Five keys are read from the JSON in order: active, clientId, clientSecret,
                    ' msGraphJson and path. A missing key throws into the empty catch, so the
                    ' fields read before it are updated and the rest keep their earlier values.
                    If Not IsNothing(c.OneDriveJSON) AndAlso Not String.IsNullOrEmpty(c.OneDriveJSON) Then
                        Dim jsonOneDrive As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.OneDriveJSON)
                        If Not IsNothing(jsonOneDrive) Then
                            oneDriveActive = jsonOneDrive("active")
                            oneDriveClientID = jsonOneDrive("clientId")
                            oneDriveClientSecretValue = jsonOneDrive("clientSecret")
                            oneDriveMsGraph_json = jsonOneDrive("msGraphJson")
                            oneDrivePath = jsonOneDrive("path")

                        End If
                    End If
                Catch ex As Exception

                End Try

                'eGecko Modification New in Version 9.0.3.6 ab 20.07.2024
                Try
                    Dim newGeckoObj As New ObjectContainer.eGeckoObject
                    ' Same pattern as the block above. Keys are read in order, and a missing key
                    ' or bad JSON stops at that point without any error being reported.
                    If Not IsNothing(c.eGeckoConfig) AndAlso Not String.IsNullOrEmpty(c.eGeckoConfig) Then
                        Dim eGeckoJsonResultObj As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.eGeckoConfig)
                        If Not IsNothing(eGeckoJsonResultObj) Then
                            eGeckoActive = eGeckoJsonResultObj("active")
                            eGeckoUri = eGeckoJsonResultObj("uri")
                            eGeckoUsername = eGeckoJsonResultObj("username")
                            eGeckoPassword = eGeckoJsonResultObj("password")
                            eGeckoOrganisationunit = eGeckoJsonResultObj("eGeckoOrganisationUnit")
                        End If
                    End If
                Catch ex As Exception

                End Try


                'Efalia Modification New in Version 9.0.3.45 ab 08.01.2025
                Try
                    Dim newEfaliaObj As New ObjectContainer.EfaliaObject
                    ' Reads seven keys in order. The "templateType" key fills efaliaApiGabaritId,
                    ' and a missing key leaves that field and every later one unchanged.
                    If Not IsNothing(c.EfaliaConfig) AndAlso Not String.IsNullOrEmpty(c.EfaliaConfig) Then
                        Dim EfaliaJsonResultObj As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.EfaliaConfig)
                        If Not IsNothing(EfaliaJsonResultObj) Then
                            efaliaActive = EfaliaJsonResultObj("efaliaActive")
                            efaliaApiUri = EfaliaJsonResultObj("apiUrl")
                            efaliaApiUser = EfaliaJsonResultObj("apiUser")
                            efaliaApiPass = EfaliaJsonResultObj("apiPass")
                            efaliaApiKey = EfaliaJsonResultObj("apiKey")
                            efaliaApiBanetteId = EfaliaJsonResultObj("bannetteId")
                            efaliaApiGabaritId = EfaliaJsonResultObj("templateType")
                        End If
                    End If
                Catch ex As Exception

                End Try

                'chatGPT Modification New in Version 9.0.3.51 ab 16.07.2025
                Try
                    ' The prompt is stored Base64-encoded and decoded with ConvertFromBase64. A
                    ' word limit of -1 is the switch for image analysis. Any other limit,
                    ' including 0, turns it off. With no prompt, or on any failure, the prompt,
                    ' temperature, word limit and image flag fall back to "", "0.0", 0 and False.
                    ' chatGptKiModell is not reset in those cases.
                    If Not IsNothing(c.chatGPT_prompt) AndAlso Not String.IsNullOrEmpty(c.chatGPT_prompt) Then
                        chatGptPrompt = ConvertFromBase64(c.chatGPT_prompt)
                        chatGptTemperature = c.chatGPT_temperature
                        chatGptWordLimit = c.chatGPT_WordLimit
                        chatGptKiModell = c.chatGPT_KiModell
                        If chatGptWordLimit = -1 Then
                            AiAnalyseImage = True
                        Else
                            AiAnalyseImage = False
                        End If
                    Else
                        chatGptPrompt = ""
                        chatGptTemperature = "0.0"
                        chatGptWordLimit = 0
                        AiAnalyseImage = False
                    End If

                Catch ex As Exception
                    chatGptPrompt = ""
                    chatGptTemperature = "0.0"
                    chatGptWordLimit = 0
                    AiAnalyseImage = False
                End Try

                'chatGPT Batch Modification New in Version 9.0.3.51 ab 16.07.2025 
                Try

                    ' Only Nothing is checked before deserializing. An empty string deserializes
                    ' to Nothing and is skipped by the next check. Any failure resets only
                    ' AiBatchEnabled, so the other batch fields may keep values from an earlier
                    ' call.
                    If Not IsNothing(c.chatGptBatchJSON) Then
                        Dim jsonChatGptBatch As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.chatGptBatchJSON)
                        If Not IsNothing(jsonChatGptBatch) Then
                            AiBatchEnabled = jsonChatGptBatch("aiBatchEnabled")
                            AiBatchVariables = jsonChatGptBatch("batchVariables")
                            AiSplitDocument = jsonChatGptBatch("splitDocument")
                            AiBatchSplitStoreFolder = jsonChatGptBatch("aiBatchSplitStoreFolder")
                            AiBatchAdditionalPromptInfo = jsonChatGptBatch("addPromptInfo")
                        End If
                    End If
                Catch ex As Exception
                    AiBatchEnabled = False
                End Try

                ' dataExchangerEnabled is set to True on every successful pass, whatever c
                ' contains.
                dataExchangerEnabled = True
                GetAllBarcodes = c.GetAllBarcodes

                ' Reached only when no assignment above threw into the main catch. Failures
                ' swallowed by the smaller try blocks still allow Success.
                x.Success = True
            Catch ex As Exception
                ' This handler fills HasException and ExceptionMessage but leaves ResultMessage
                ' unset. Callers reading only ResultMessage will not see errors from the main
                ' assignment block.
                x.HasException = True
                x.ExceptionMessage = ex.Message
            End Try

        Catch ex As Exception
            ' Unlike the inner handler, this one also copies the message into ResultMessage.
            x.HasException = True
            x.ExceptionMessage = ex.Message
            x.ResultMessage = ex.Message
        End Try

        Return x
    End Function

#End Region

End Class
