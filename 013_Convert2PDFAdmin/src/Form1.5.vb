' Reads every setting control of the Form1 configuration editor into one C2PDF_Konfig_AltObject
' and saves it through _ipaApi, either updating the selected configuration or adding a new one
' keyed by the watched folder. Several cloud and PDF passwords are encrypted with a SHA-256
' derived key and stored as Base64. Groups of settings for SharePoint, OneDrive, eGecko, Efalia,
' outbound email and AI batch are serialized to JSON strings with Newtonsoft.Json. The DATags
' string is assembled from the chosen doc type, room and box, which are looked up by name through
' the API, plus metadata tags taken from the controls of a panel. Before saving, any readable
' property still Nothing becomes an empty string; afterwards all configurations are fetched again
' and the one watching the same folder is loaded back into the form.
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Newtonsoft.Json
Imports ObjectContainer

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Methoden"

    ''' <summary>
    ''' Saves the form's current settings as the configuration for Foldername. It needs the username
    ''' and password fields and _ipaApi to be set up. With an empty username or password the code
    ''' still goes on to save, but the doc type, room and box lookup is skipped and DATags ends up
    ''' empty. After saving it reloads the record from the API, so the form shows what the server
    ''' returned.
    ''' </summary>
    Public Sub ConfigWriteDB(Foldername As String)
        ' Every step below shares this one Try, and its Catch is empty. A conversion error, such
        ' as a non-numeric thread count, or a failing API call therefore ends the method without a
        ' message and skips every step after the failing one, including saving or reloading.
        Try
            ' Authenticates before any other API call. The result is not checked here; the DATags
            ' section authenticates again and only does its lookups when that second call returns
            ' True.
            _ipaApi.Authenticate(username, password)
            Dim cnf As New C2PDF_Konfig_AltObject
            ' Starts from the selected configuration when there is one, so properties this method
            ' never assigns keep their stored values; otherwise a fresh object is filled.
            If Not IsNothing(selectedConfiguration) Then cnf = selectedConfiguration
            Dim NewConfig As Boolean = False
            ' A save counts as new when no configuration is selected or the selected one has no
            ' watched folder. VB treats a Nothing string as equal to "", so a fresh object also
            ' passes the first test. NewConfig later picks AddConfigAlt over SetConfig_Alt.
            If cnf.FolderToWatch = "" Or IsNothing(selectedConfiguration) = True Then
                NewConfig = True
            End If
            ' FolderToWatch is the key used after saving to find the record again: the reload loop
            ' at the end compares it against this same Foldername.
            cnf.FolderToWatch = Foldername
            cnf.fileFilterOCR = txbfileFilterOCR.Text
            ' Both filters are stored lower-cased, whatever case was typed.
            cnf.FilterFilename = txbFilterFilename.Text.ToLower
            cnf.FilterPath = txbFilterPath.Text.ToLower
            cnf.loglevel = ddlLoglevel.Text
            cnf.DeleteSource = chbDeleteSource.Checked
            cnf.CreateBackup = chbBackup.Checked
            cnf.BackupPath = txbBackup.Text
            'Sprache
            Dim spr As String = ""
            ' Joins the checked OCR languages with semicolons. For checked items deu and eng the
            ' loop builds "deu;eng;", and the trailing separator is then cut to give "deu;eng".
            ' With nothing checked the value stays empty.
            For Each item In chbLanguageV6.CheckedItems
                spr = spr & item.ToString & ";"
            Next
            If spr.EndsWith(";") Then
                spr = spr.Remove(spr.Length - 1)
            End If

            cnf.ocrlanguage = spr

            cnf.ocrActive = chbOcrActive.Checked
            cnf.MainOCRWithWhitelist = txbCharWhitelist.Text

            cnf.subfolders = chbWatchSubfolder.Checked
            cnf.PackPDF = chbPackPDF.Checked
            cnf.PackPDF = chbPackPDF.Checked
            cnf.PackPDF = chbPackPDF.Checked


            cnf.PackPDF = chbPackPDF.Checked
            cnf.PackPDF = chbPackPDF.Checked
            cnf.PackPDF = chbPackPDF.Checked

            cnf.CONVERT_1BPP = chbQualAllBW.Checked
            cnf.CONVERT_8BPP = chbQualAllGray.Checked
            cnf.SCALE_FACTOR = txbScaleFactor.Text
            cnf.JPEG_QUALITY_COLOUR = txbQualColor.Text
            cnf.JPEG_QUALITY_GRAY = txbQualGray.Text
            cnf.MakePDFA = chbMakePDFA.Checked
            cnf.AutoRotate = chbPdfRotation.Checked
            cnf.pdfRotation = chbFixedPageRotation.Checked
            cnf.pdfRotationDegree = ddlRotationDegrees.Text


            cnf.AddTextfield = chbAddTextfield.Checked
            cnf.TextFieldName = txbTextfieldName.Text
            cnf.TextfieldText = txbTextfieldText.Text
            cnf.Fontsize = txbTextfieldFontsize.Text
            cnf.Fontcolor = txbTextfieldFontColor.Text
            cnf.Bordercolor = txbTextfieldBorderColor.Text
            cnf.Backgroundcolor = txbTextfieldBackgroundColor.Text
            cnf.DistanceFromBottomLeftMM = txbTextfieldDistanceLeft.Text
            cnf.DistanceFromBottomTopMM = txbTextfieldDistanceBottom.Text
            cnf.TextFieldWidth = txbTextfieldWidth.Text
            cnf.TextFieldHigh = txbTextfieldHigh.Text
            cnf.AddTextfieldEveryPage = chbAddTextfieldEveryPage.Checked
            cnf.AddCircle = chbAddIdenstempel.Checked
            cnf.CircleFill = chbFillIdentstempel.Checked
            cnf.CircleLinecolor = txbIdentstempelLineColor.Text
            cnf.CircleFromLeftMM = txbIdentstempelDistanceLeft.Text
            cnf.CircleFromBottomMM = txbIdentstempelDistnaceBottom.Text
            cnf.CircleRadius = txbIdentstempelRadius.Text
            cnf.BC1 = chbBC1.Checked
            ' The display suffixes "-Text" and "(Volltext)" are stripped from the chosen barcode
            ' type, so an entry like "Code128-Text" is stored as "Code128". The same rule is
            ' applied to all seven barcode slots below.
            cnf.BC1typ = ddlBC1Typ.Text.Replace("-Text", "").Replace("(Volltext)", "")
            cnf.BC1filter = txbBC1Value.Text
            cnf.BC1Hold = chbBC1Hold.Checked
            cnf.BC2 = chbBC2.Checked
            cnf.BC2typ = ddlBC2Typ.Text.Replace("-Text", "").Replace("(Volltext)", "")
            cnf.BC2filter = txbBC2Value.Text
            cnf.BC2Hold = chbBC2Hold.Checked
            cnf.BC3 = chbBC3.Checked
            cnf.BC3typ = ddlBC3Typ.Text.Replace("-Text", "").Replace("(Volltext)", "")
            cnf.BC3filter = txbBC3Value.Text
            cnf.BC3Hold = chbBC3Hold.Checked
            cnf.BC4 = chbBC4.Checked
            cnf.BC4typ = ddlBC4Typ.Text.Replace("-Text", "").Replace("(Volltext)", "")
            cnf.BC4filter = txbBC4Value.Text
            cnf.BC4Hold = chbBC4Hold.Checked
            cnf.BC5 = chbBC5.Checked
            cnf.BC5typ = ddlBC5Typ.Text.Replace("-Text", "").Replace("(Volltext)", "")
            cnf.BC5filter = txbBC5Value.Text
            cnf.BC5Hold = chbBC5Hold.Checked

            cnf.BC6 = chbBC6.Checked
            cnf.BC6typ = ddlBC6Typ.Text.Replace("-Text", "").Replace("(Volltext)", "")
            cnf.BC6filter = txbBC6Value.Text
            cnf.BC6Hold = chbBC6Hold.Checked
            cnf.BC7 = chbBC7.Checked
            cnf.BC7typ = ddlBC7Typ.Text.Replace("-Text", "").Replace("(Volltext)", "")
            cnf.BC7filter = txbBC7Value.Text
            cnf.BC7Hold = chbBC7Hold.Checked
            cnf.BCOrdering = chbBCOrdering.Checked
            cnf.BarcodeSplitting = chbBarcodeSplit.Checked
            cnf.BarcodeValue = txbBarcodeSplitValue.Text
            ' For the splitting barcode type only "-Text" is removed; a "(Volltext)" suffix would
            ' stay in the stored value.
            cnf.BarcodetypForSplitting = ddlBarcodetypTrennen.Text.Replace("-Text", "")
            cnf.DeleteBarcodePage = chbDeleteBarcodepage.Checked
            cnf.BarcodereadSensitivity = ddlBarcodereadSensitivity.Text
            ' The four file-exists choices are stored as separate flags, one per radio button.
            cnf.OverwriteExisting = rdbFileExistOverwrite.Checked
            cnf.CreateNewFile = rdbFileExistCreateNewFile.Checked
            cnf.InsertBeforeFirst = rdbFileExistInsertBeforeFirst.Checked
            cnf.InsertAfterLast = rdbFileExistInsertAfterLast.Checked
            cnf.FinalStorePath = txbFinalStorePath.Text
            cnf.FinalFileName = txbFinalFileName.Text
            cnf.CreateMetafile = chbCreateMetafile.Checked
            cnf.MetafileExtension = txbMetafileNameExtension.Text
            cnf.MetafileStorepath = txbMetafileStorePath.Text
            cnf.PageCountFinalPDF = chbPageCountFinalPDF.Checked
            cnf.DeleteBlankPages = chbDeleteBlankPages.Checked
            cnf.BlankPageConfidence = txbBlankPageConfidence.Text
            cnf.DeleteEmptyPageIf1Page = chbDeleteEmptyPageIf1Page.Checked
            cnf.ConvertToBW = chbConvertToBW.Checked
            cnf.OutputFormat = ""
            cnf.OutputFormat = ddlOutputFormat.Text
            ' outputAsJPG mirrors the format choice. It is True only for the exact text "JPEG";
            ' any other entry, including an empty one, stores False.
            If cnf.OutputFormat = "JPEG" Then cnf.outputAsJPG = True Else cnf.outputAsJPG = False

            cnf.FixedPageSplitting = chbFixedPageSplitting.Checked
            cnf.FixedPageSplittingValue = txbFixedPageSplittingValue.Text
            cnf.ReadXST = rbtReadXeroxXst.Checked
            ' Which radio button feeds ReadASCII depends on the regex box. With a pattern entered,
            ' rbtReadOtherXml decides; with the box empty, rbtReadKyoXml does.
            If txbReadASCIIRegEx.Text <> "" Then
                cnf.ReadASCII = rbtReadOtherXml.Checked
            Else
                cnf.ReadASCII = rbtReadKyoXml.Checked
            End If

            cnf.ReadASCIIRegEx = txbReadASCIIRegEx.Text
            cnf.ReadString = rbtReadString.Checked
            cnf.ReadSTRINGRegEx = txbReadStringRegEx.Text
            cnf.ReadSTRINGFileExtension = txbReadStringFileExtension.Text
            ' ReadXSTPattern comes from a form field rather than a control, so it holds whatever
            ' was last assigned to that field.
            cnf.ReadXSTPattern = ReadXSTPattern
            '----------------------------------------------      Seite 2     --------------------------------------------------------------------------------


            cnf.readLDAP = chbLDAPActiv.Checked
            cnf.ExtendedLDAP = chbErweiterteLDAPEinstellungen.Checked
            cnf.LDAProot = txbLDAProot.Text
            cnf.LDAProot2 = txbLDAProot2.Text
            cnf.LDAProot3 = txbLDAProot3.Text
            cnf.LDAProot4 = txbLDAProot4.Text
            cnf.LDAProot5 = txbLDAProot5.Text
            cnf.LDAPserver = txbLDAPserver.Text
            cnf.LDAPserver2 = txbLDAPserver2.Text
            cnf.LDAPserver3 = txbLDAPserver3.Text
            cnf.LDAPserver4 = txbLDAPserver4.Text
            cnf.LDAPserver5 = txbLDAPserver5.Text
            cnf.LDAPsearchFilter = txbLDAPSearchvalue.Text
            cnf.LDAP_Field = txbLDAPAdditionalField.Text




            cnf.AddBarcode = chbAddBarcode.Checked
            cnf.AddBarcodeType = ddlAddBarcodeBarcodeType.Text
            cnf.AddBarcodeFactorWidth = txbAddBarcodeFaktor.Text
            cnf.AddBarcodeData = txbAddBarcodeValue.Text
            cnf.AddBarcodeDistanceLeft = txbAddBarcodeTopLeft.Text
            cnf.AddBarcodeDistanceTop = txbAddBarcodeTop.Text
            cnf.SAPExportfile = chbSAPExport.Checked
            cnf.WriteScanlog = chbScanlog.Checked
            cnf.ScanlogData = txbScanlogVariables.Text
            ' The scan log path is built as folder, backslash, file name and ".csv". Folder
            ' C:\Logs and name scan give C:\Logs\scan.csv; with both boxes empty the value is
            ' "\.csv".
            cnf.ScanlogPath = txbScanlogPfad.Text & "\" & txbScanlogFilename.Text & ".csv"
            '----------------------------------------------      Seite 3     --------------------------------------------------------------------------------
            Dim myInt As Integer = 1
            ' Falls back to one digit when the text is not an integer. "abc" or an empty box gives
            ' "1", while "0" is kept as "0".
            If Integer.TryParse(txbFolderCounterDigits.Text, myInt) = False Then myInt = 1
            cnf.folderCounterDigits = myInt.ToString

            cnf.mainCounterDigits = txbMainCounterDigits.Text
            cnf.totalpageCounterDigits = txbTotalpageCounterDigits.Text

            cnf.PDFTitle = txbPDFTitel.Text
            cnf.PDFAuthor = txbPDFVerfasser.Text
            cnf.PDFSubject = txbPDFThema.Text
            cnf.PDFKeywords = txbPDFStichwoerter.Text


            ' A non-empty priority is left-padded with zeros to three characters, so "7" becomes
            ' "007" and "12" becomes "012". Longer input such as "1234" is kept unchanged, and an
            ' empty box stores an empty string.
            If txbFolderpriority.Text <> "" Then
                cnf.FolderPriority = txbFolderpriority.Text.PadLeft(3, "0")
            Else
                cnf.FolderPriority = ""
            End If
            cnf.SendEmail = chbEmail.Checked
            cnf.EmailFrom = txbEmailVon.Text
            cnf.EmailTo = txbEmailAn.Text
            cnf.EmailCC = txbEmailCC.Text
            cnf.EmailBCC = txbEmailBCC.Text
            cnf.EmailSubject = txbEmailBetreff.Text
            cnf.EmailAttachment = chbEmailAttachment.Checked
            cnf.DeleteProcessedFileAfterMail = chbDeleteProcessedFileAfterMail.Checked
            cnf.EmailCheckAttachmentSize = chbEmailCheckAttachmentSize.Checked
            cnf.EmailMaxAttachmentSize = txbEmailMaxAttachmentSize.Text
            cnf.PrintFile = chbPrint.Checked
            cnf.PrintPrinter = ddlPrinter.Text
            cnf.MorePrinters = chbMorePrinters.Checked
            cnf.PrintPrinter2 = ddlPrinter2.Text
            cnf.PrintPrinter3 = ddlPrinter3.Text
            cnf.PrintPrinter4 = ddlPrinter4.Text
            cnf.PrintPrinter5 = ddlPrinter5.Text
            cnf.PrintCopies = txbPrintCopies.Text
            cnf.PrintColor = chbPrintColor.Checked
            cnf.PrintDuplex = chbPrintDuplex.Checked
            cnf.PrintDuplexOrientation = ddlPrintDuplexAusrichtung.Text
            cnf.PrintAllPages = chbPrintAllPages.Checked
            cnf.PrintFromPage = txbPrintFromPage.Text
            cnf.PrintToPage = txbPrintToPage.Text
            cnf.PrintAutorotate = chbPrintAutorotate.Checked
            cnf.DeleteProcessedFileAfterPrint = chbDeleteProcessedFileAfterPrint.Checked

            '-----------------------------------------------------------Regex

            cnf.Regex1 = chbRegex1.Checked
            cnf.Regex1Pattern = txbRegexPattern1.Text
            cnf.Regex1Group = txbRegexGroup1.Text
            cnf.Regex2 = chbRegex2.Checked
            cnf.Regex2Pattern = txbRegexPattern2.Text
            cnf.Regex2Group = txbRegexGroup2.Text
            cnf.Regex3 = chbRegex3.Checked
            cnf.Regex3Pattern = txbRegexPattern3.Text
            cnf.Regex3Group = txbRegexGroup3.Text
            cnf.Regex4 = chbRegex4.Checked
            cnf.Regex4Pattern = txbRegexPattern4.Text
            cnf.Regex4Group = txbRegexGroup4.Text
            cnf.Regex5 = chbRegex5.Checked
            cnf.Regex5Pattern = txbRegexPattern5.Text
            cnf.Regex5Group = txbRegexGroup5.Text
            cnf.Regex6 = chbRegex6.Checked
            cnf.Regex6Pattern = txbRegexPattern6.Text
            cnf.Regex6Group = txbRegexGroup6.Text
            cnf.Regex7 = chbRegex7.Checked
            cnf.Regex7Pattern = txbRegexPattern7.Text
            cnf.Regex7Group = txbRegexGroup7.Text
            '----------------------------------------------      Seite 4   Bürofunkion  --------------------------------------------------------------------------------
            cnf.upfrontToPDF = chbUpfrontToPDF.Checked
            cnf.StoreFileSecondLocation = txbStoreFileSecondLocation.Text
            cnf.pageNumbering = chbPageNumbering.Checked
            cnf.pageNumberingPre = txbPageNumberingPre.Text
            cnf.pageNumberingPost = txbPageNumberingPost.Text
            cnf.pageNumberingMax = chbPageNumberingMax.Checked
            cnf.pageNumberingSize = txbPageNumberingSize.Text
            cnf.pageNumberingDistanceLeft = txbPageNumberingDistanceLeft.Text
            cnf.pageNumberingDistanceBottom = txbPageNumberingDistanceBottom.Text

            cnf.ImageStamp = chbImageStamp.Checked
            cnf.ImageStampFile = txbImageStampFile.Text
            cnf.ImageStampFaktor = txbImageStampFaktor.Text
            cnf.ImageStampDistanceLeft = txbImageStampDistanceLeft.Text
            cnf.ImageStampDistanceBottom = txbImageStampDistanceBottom.Text
            cnf.AddImageStampEveryPage = chbAddImageStampEveryPage.Checked

            '----------------------------------------------      Seite 5   Bürofunkion  --------------------------------------------------------------------------------

            If String.IsNullOrEmpty(ddlMaxThreads.Text) Then
                cnf.MaxThreadsToUse = 1
            Else
                cnf.MaxThreadsToUse = CSng(ddlMaxThreads.Text)
            End If

            ' CSng has no fallback here: an empty or non-numeric box throws and aborts the save.
            cnf.ThreadingForMorePages = CSng(txbMultiThreadsStartPages.Text)
            ' The entered minimum size is multiplied by 1024, so "5" stores 5120. Empty or
            ' non-numeric text cannot be multiplied and throws.
            cnf.EmailAttachmentMinimumSize = txbEmailAttachmentMinimumSize.Text * 1024
            ' ProcessJPG is driven by the email attachment-download checkbox.
            cnf.ProcessJPG = chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted.Checked


            '----------------------------------------------      Seite 6  Enterprise Funkion  --------------------------------------------------------------------------------
            '-----------------------------------------------OCR Zone 1 -----------------------------------------------------------------------------
            cnf.OCRZone1 = chbOCRZone1.Checked
            cnf.OCRZone1Coordinates = txbOCRZone1Coordinates.Text
            ' SelectedItem is assigned as an object. With no selection the zone language receives
            ' Nothing, which the reflection pass before saving replaces with an empty string.
            cnf.OCRZone1Language = ddlOCRZone1Language.SelectedItem
            cnf.OCRZone1RegEx = txbOCRZone1RegEx.Text
            cnf.OCRZone1RegExGroup = txbOCRZone1RegExGroup.Text
            cnf.OCRZone1CharWhitelist = txbOCRZone1CharWhitelist.Text
            cnf.OCRZone1DeleteBlanks = chbDeleteBlanksZone1.Checked
            cnf.OCRZone1CharacterReplace = txbReplaceCharacterZone1.Text


            cnf.OCRZone2 = chbOCRZone2.Checked
            cnf.OCRZone2Coordinates = txbOCRZone2Coordinates.Text
            cnf.OCRZone2Language = ddlOCRZone2Language.SelectedItem
            cnf.OCRZone2RegEx = txbOCRZone2RegEx.Text
            cnf.OCRZone2RegExGroup = txbOCRZone2RegExGroup.Text
            cnf.OCRZone2CharWhitelist = txbOCRZone2CharWhitelist.Text
            cnf.OCRZone2DeleteBlanks = chbDeleteBlanksZone2.Checked
            cnf.OCRZone2CharacterReplace = txbReplaceCharacterZone2.Text

            cnf.OCRZone3 = chbOCRZone3.Checked
            cnf.OCRZone3Coordinates = txbOCRZone3Coordinates.Text
            cnf.OCRZone3Language = ddlOCRZone3Language.SelectedItem
            cnf.OCRZone3RegEx = txbOCRZone3RegEx.Text
            cnf.OCRZone3RegExGroup = txbOCRZone3RegExGroup.Text
            cnf.OCRZone3CharWhitelist = txbOCRZone3CharWhitelist.Text
            cnf.OCRZone3DeleteBlanks = chbDeleteBlanksZone3.Checked
            cnf.OCRZone3CharacterReplace = txbReplaceCharacterZone3.Text

            cnf.OCRZone4 = chbOCRZone4.Checked
            cnf.OCRZone4Coordinates = txbOCRZone4Coordinates.Text
            cnf.OCRZone4Language = ddlOCRZone4Language.SelectedItem
            cnf.OCRZone4RegEx = txbOCRZone4RegEx.Text
            cnf.OCRZone4RegExGroup = txbOCRZone4RegExGroup.Text
            cnf.OCRZone4CharWhitelist = txbOCRZone4CharWhitelist.Text
            cnf.OCRZone4DeleteBlanks = chbDeleteBlanksZone4.Checked
            cnf.OCRZone4CharacterReplace = txbReplaceCharacterZone4.Text

            cnf.OCRZone5 = chbOCRZone5.Checked
            cnf.OCRZone5Coordinates = txbOCRZone5Coordinates.Text
            cnf.OCRZone5Language = ddlOCRZone5Language.SelectedItem
            cnf.OCRZone5RegEx = txbOCRZone5RegEx.Text
            cnf.OCRZone5RegExGroup = txbOCRZone5RegExGroup.Text
            cnf.OCRZone5CharWhitelist = txbOCRZone5CharWhitelist.Text
            cnf.OCRZone5DeleteBlanks = chbDeleteBlanksZone5.Checked
            cnf.OCRZone5CharacterReplace = txbReplaceCharacterZone5.Text

            cnf.OCRZone6 = chbOCRZone6.Checked
            cnf.OCRZone6Coordinates = txbOCRZone6Coordinates.Text
            cnf.OCRZone6Language = ddlOCRZone6Language.SelectedItem
            cnf.OCRZone6RegEx = txbOCRZone6RegEx.Text
            cnf.OCRZone6RegExGroup = txbOCRZone6RegExGroup.Text
            cnf.OCRZone6CharWhitelist = txbOCRZone6CharWhitelist.Text
            cnf.OCRZone6DeleteBlanks = chbDeleteBlanksZone6.Checked
            cnf.OCRZone6CharacterReplace = txbReplaceCharacterZone6.Text

            cnf.OCRZone7 = chbOCRZone7.Checked
            cnf.OCRZone7Coordinates = txbOCRZone7Coordinates.Text
            cnf.OCRZone7Language = ddlOCRZone7Language.SelectedItem
            cnf.OCRZone7RegEx = txbOCRZone7RegEx.Text
            cnf.OCRZone7RegExGroup = txbOCRZone7RegExGroup.Text
            cnf.OCRZone7CharWhitelist = txbOCRZone7CharWhitelist.Text
            cnf.OCRZone7DeleteBlanks = chbDeleteBlanksZone7.Checked
            cnf.OCRZone7CharacterReplace = txbReplaceCharacterZone7.Text

            'IPA-Fax
            cnf.FaxDocument = chbOverwriteMetadataFileIfExists.Checked
            cnf.FaxNumber = OmrKonfig
            cnf.FaxIP = txbOmrCsvFilePath.Text
            cnf.FaxDeleteProcessedFileAfterFax = chbFaxDeleteProcessedFileAfterFax.Checked
            cnf.FaxEmailAfterFax = chbExtendMetadataFileIfExists.Checked
            cnf.FaxMailaddress = txbChangeEmailSubjectTo.Text
            '----------------------------------------------      Seite 9  LDAP  --------------------------------------------------------------------------------
            cnf.TemplateManagementActive = chbTMActive.Checked
            cnf.ESMEnabled = chbEnableESM.Checked
            ' chbIpaDesktopClient_activ and txbIpaDesktopClient_ProcessName feed both these
            ' template manager properties and the oneQ properties set further down.
            cnf.TemplateManagerNutzen = chbIpaDesktopClient_activ.Checked
            cnf.TemplateManagerTemplateDB = txbIpaDesktopClient_ProcessName.Text
            ' ESMExecuteTime is reset first, so it stays empty when none of the three radio
            ' buttons is checked; otherwise it holds "before", "start" or "end".
            cnf.ESMExecuteTime = ""
            If rbtESMBeforeStore.Checked Then cnf.ESMExecuteTime = "before"
            If rbtESMStart.Checked Then cnf.ESMExecuteTime = "start"
            If rbtESMEnd.Checked Then cnf.ESMExecuteTime = "end"
            cnf.ESMScriptFile = ddlESMSciptFile.SelectedItem

            '----------------------------------------------- Picture Enhancement-------------------------------------------------------------------------------------------
            cnf.PictureEnhancement = chbPictureEnhancement.Checked
            cnf.PicConvertTo8BppGrayScaleAdv = chbPicConvertTo8BppGrayScaleAdv.Checked
            cnf.PicRemoveRedComponent = chbPicRemoveRedComponent.Checked
            cnf.PicRemoveGreenComponent = chbPicRemoveGreenComponent.Checked
            cnf.PicRemoveBlueComponent = chbPicRemoveBlueComponent.Checked
            cnf.PicDelate4Directions = chbPicDelate4Directions.Checked
            cnf.PicDelate8Directions = chbPicDelate8Directions.Checked
            cnf.PicFxBitonalErode8 = chbPicFxBitonalErode8.Checked
            cnf.PicDespeckle = chbPicDespeckle.Checked
            cnf.PicDespeckleMore = chbPicDespeckleMore.Checked
            cnf.PicBitonalRemoveIsolatedDots2x2 = chbPicBitonalRemoveIsolatedDots2x2.Checked
            cnf.PicAutoDeskew = chbPicAutoDeskew.Checked
            cnf.PicRemoveHolePunch = chbPicRemoveHolePunch.Checked
            cnf.PicRemoveLinesHorizontal = chbPicRemoveLinesHorizontal.Checked
            cnf.PicRemoveLinesVertical = chbPicRemoveLinesVertical.Checked

            ' TryParse writes straight into the property. When the text is not an integer the
            ' threshold falls back to 128, so "abc" stores 128 and "200" stores 200.
            If Int32.TryParse(txbPicBitonalTreshhold.Text, cnf.PicBitonalTreshhold) = False Then cnf.PicBitonalTreshhold = 128

            '----------------------------------------------- Weitere ------------------------------------------------------------------------------------------------------------
            cnf.ExtractTextAsMetafile = chbExtractTextAsMetafile.Checked
            cnf.ExtractTextAsMetafilePageSeperator = txbExtractTextAsMetafilePageSeperator.Text

            cnf.DPIConvert2TIF = ddlDPIConvert2TIF.SelectedItem

            cnf.PickLog = chbPickLog.Checked
            cnf.PickLogPath = PickLogPath

            ' Delay text that is not an integer stores 0.
            If Integer.TryParse(txbFolderResponseDelay.Text, cnf.FolderResponseDelay) = False Then cnf.FolderResponseDelay = 0

            cnf.dsDigitalSign = chbdsDigitalSign.Checked    'dsDigitalSign
            cnf.ChangeFileOwner = chbChangeFileOwner.Checked
            cnf.ChangeFileOwnerValue = txbChangeFileOwner.Text


            cnf.AddBarcodeStamp = chbAddBarcodeStamp.Checked
            cnf.AddBarcodeStampValue = txbAddBarcodeStampValue.Text
            cnf.AddBarcodeStampDistLeft = txbAddBarcodeStampDistLeft.Text
            cnf.AddBarcodeStampDistTop = txbAddBarcodeStampDistTop.Text
            cnf.AddBarcodeStampFaktor = txbAddBarcodeStampFaktor.Text
            cnf.AddBarcodeStampEveryPage = chbAddBarcodeStampEveryPage.Checked

            cnf.PDF_A_Standard = ddlPDF_A_Standard.SelectedItem

            cnf.BlankSpaceDetectorValue = " "
            ' The literal text '»', typed together with its single quotes, is replaced by the
            ' single character Chr(187); all other text is stored as entered.
            cnf.BlankSpaceDetectorValue = txbBlankSpaceDetectorValue.Text.Replace("'»'", Chr(187))

            'Cloudparameter
            '---------------------------------------------GoogleDrive
            cnf.GDrive_enabled = chbCloudGoogleDriveActive.Checked
            cnf.GDrive_Foldername = txbCloudGDriveFolder.Text
            cnf.GDrive_Filename = txbCloudGDriveFilename.Text
            cnf.GDrive_Basefolder = ddlCloudGdriveFolderBrowser.Text
            cnf.GDrive_RenameFileIfExists = chbCloudGDriveRenameFileIfExist.Checked

            '-------------------------------------------Sharepoint
            cnf.SharePoint_enabled = chbCloudSharepointActive.Checked
            cnf.SharePoint_Online = chbCloudSharepointOnline.Checked
            ' The SharePoint connection details are gathered in a SharePointObject and serialized
            ' with JsonConvert. The resulting JSON text, not a plain address, is what is stored in
            ' cnf.SharePoint_uri. The client ID and secret come from the user email and user
            ' password boxes.
            Dim sh As New SharePointObject

            sh.SharePoint_uri = txbCloudSharepointURI.Text

            sh.SharePoint_clientID = txbCloudSharepointUseremail.Text
            sh.SharePoint_clientSecret = txbCloudSharepointUserpassword.Text
            sh.SharePoint_tenantID = txbCloudSharePointTenantID.Text
            sh.SharePoint_Folder = ddlCloudSharepointBaseFolder.Text
            sh.SharePoint_OverwriteIfExists = chbCloudSharepointOverwriteIfExists.Checked
            sh.SharePoint_NewVersionIfExists = chbCloudSharepointRenameIfExists.Checked
            sh.SharePoint_foldername = txbCloudSharepointFoldername.Text
            sh.SharePoint_filename = txbCloudSharepointFilename.Text

            cnf.SharePoint_uri = JsonConvert.SerializeObject(sh)

            '--------------------------------------------Dropbox
            cnf.Dropbox_enabled = chbCloudDropboxEnabled.Checked
            cnf.Dropbox_foldername = txbCloudDropboxFoldername.Text
            cnf.Dropbox_filename = txbCloudDropboxFilename.Text
            cnf.Dropbox_OverwriteIfExists = chbCloudDropboxOverwriteIfExists.Checked
            cnf.Dropbox_NewVersionIfExists = chbCloudDropboxRenameIfExist.Checked


            ' The Dropbox access token is turned into UTF-8 bytes and encrypted by AES_Encrypt
            ' with a key that is the 32-byte SHA-256 hash of a fixed passphrase; the result is
            ' stored as Base64. The FTP, WebDAV and both PDF encryption passwords below use the
            ' same steps and the same key, so whatever reads them back must reverse them with that
            ' key.
            Dim inputData As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(txbCloudDropboxAccessToken.Text)
            Dim symKey As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes("w9NI2t8nRisv1mg9uUqv")
            symKey = SHA256.Create().ComputeHash(symKey)
            Dim inputDataEncrypted As Byte() = pelvozo.encryption.encryption.AES_Encrypt(inputData, symKey)
            cnf.Dropbox_AccessToken = Convert.ToBase64String(inputDataEncrypted)

            cnf.AttachMetadataFileToPDF = chbAttachMetadataFileToPDF.Checked

            'FTP
            cnf.Ftp_enabled = chbCloudFtpActiv.Checked
            cnf.Ftp_ServerAddress = txbCloudFtpServerAddress.Text
            cnf.Ftp_Basefolder = ddlCloudFtpBasefolder.Text
            cnf.Ftp_foldername = txbCloudFtpFoldername.Text
            cnf.Ftp_filename = txbCloudFtpFilename.Text
            cnf.Ftp_OverwriteIfExists = chbCloudFtpOverwriteIfExists.Checked
            cnf.Ftp_NewVersionIfExists = chbCloudFtpRenameIfExist.Checked
            cnf.Ftp_username = txbCloudFtpUsername.Text

            ' Same UTF-8, SHA-256 key and AES_Encrypt steps as the Dropbox token. The key is
            ' recomputed, but from the same passphrase, so it is identical.
            inputData = System.Text.UTF8Encoding.UTF8.GetBytes(txbCloudFtpPassword.Text)
            symKey = System.Text.UTF8Encoding.UTF8.GetBytes("w9NI2t8nRisv1mg9uUqv")
            symKey = SHA256.Create().ComputeHash(symKey)
            inputDataEncrypted = pelvozo.encryption.encryption.AES_Encrypt(inputData, symKey)
            cnf.Ftp_userpass = Convert.ToBase64String(inputDataEncrypted)

            cnf.CloudDeleteFileAfterProcess = chbCloudDeleteFileAfterProcess.Checked
            cnf.BlankPageSplitting = chbBlankPageSplitting.Checked
            cnf.DeletePagesWithSpecificText = chbDeletePagesWithSpecificText.Checked
            cnf.DeletePagesWithSpecificTextRegEx1 = txbDeletePagesWithSpecificTextRegEx1.Text
            cnf.DeletePagesWithSpecificTextRegEx2 = txbDeletePagesWithSpecificTextRegEx2.Text
            cnf.DeletePagesWithSpecificTextRegEx3 = txbDeletePagesWithSpecificTextRegEx3.Text
            cnf.DeletePagesWithSpecificTextRegEx1G = txbDeletePagesWithSpecificTextRegEx1G.Text
            cnf.DeletePagesWithSpecificTextRegEx2G = txbDeletePagesWithSpecificTextRegEx2G.Text
            cnf.DeletePagesWithSpecificTextRegEx3G = txbDeletePagesWithSpecificTextRegEx3G.Text
            cnf.PicFXEdgeEnhance = chbPicFXEdgeEnhance.Checked
            cnf.mrcCompression = chbPDFUseMRCCompression.Checked
            cnf.GetAlsoBodyOfEmail = chbGetAlsoBodyOfEmail.Checked
            cnf.LoggedInUserFromVar = ddlLoggedInUserFromVar.Text
            ' The oneQ settings reuse the same desktop client checkbox and process name box as
            ' TemplateManagerNutzen and TemplateManagerTemplateDB.
            cnf.oneQ_active = chbIpaDesktopClient_activ.Checked
            cnf.oneQ_ProcessName = txbIpaDesktopClient_ProcessName.Text
            cnf.EmailSaveAttachmentsInSeperateFolder = chbEmailSaveAttachmentsInSeperateFolder.Checked
            cnf.EmailSaveAttachmentsInSeperateFolderName = txbEmailSaveAttachmentsInSeperateFolderName.Text
            cnf.InputMoveFileAfterProcess = chbInputMoveFileAfterProcess.Checked
            cnf.InputMoveFileAfterProcessName = txbInputMoveFileAfterProcessFoldername.Text
            cnf.FileFormatNotConvertableEmail = txbFileFormatNotConvertableEmail.Text
            cnf.FileFormatNotConvertableFolder = txbFileFormatNotConvertableFolder.Text
            cnf.FileFormatNotConvertableAlwaysMail = chbFileFormatNotConvertableAlwaysMail.Checked
            cnf.AttachMailbodyToFile = chbAttachMailbodyToFile.Checked
            cnf.ChangeFolderOwner = chbChangeFolderOwner.Checked
            cnf.BC7IsJobSplitter = chbBC7IsJobSplitter.Checked
            cnf.BC7IsJobSplitterValue = txbBC7IsJobSplitterValue.Text
            cnf.EmailImapMoveToFolder = txbEmailImapMoveToFolder.Text

            'Embedded Konfig Xerox-Drucker
            cnf.XeroxEmbActive = chbXeroxEmbActive.Checked
            cnf.XeroxEmbProcessname = txbXeroxEmbProcessname.Text
            ' A literal backslash-n typed into the description is converted to a carriage return,
            ' Chr(13). "Line1\nLine2" is therefore stored with a line break between the two parts.
            cnf.XeroxEmbDescription = txbXeroxEmbDescription.Text.Replace("\n", Chr(13))
            cnf.XeroxEmbAuflösung = ddlXeroxEmbAuflösung.Text
            cnf.XeroxEmbAusgabefarbe = ddlXeroxEmbAusgabefarbe.Text
            'Xerox-Cloud-Konfig schreiben
            cnf.XeroxEmbAusgabeformat = ddlXeroxEmbOutputformat.Text
            cnf.XeroxEmbVorlagenaufdruck = ddlXeroxEmbVorlagenaufdruck.Text
            cnf.XeroxEmbVorlagenformat = ddlXeroxEmbVorlagenformat.Text
            cnf.XeroxEmbXst = ddlXeroxEmbXst.Text

            '-----------------------------------------Metadatalgorithmus starten

            cnf.DAenabled = chbDAenabled.Checked


            ' constructorTags keeps the tail of the previously stored DATags from the first
            ' "DAConstrutor" onward. The regex uses that word as a literal pattern, so it finds
            ' the same position that Contains checked. For stored tags "17;3;NoneDAConstrutorX" it
            ' holds "DAConstrutorX". The tail is attached again at the end only when no metadata
            ' tags are rebuilt.
            Dim tagString As String = ""
            Dim constructorTags As String = ""
            If Not IsNothing(cnf.DATags) AndAlso cnf.DATags.Contains("DAConstrutor") Then
                Dim constructorMatch As Match = Regex.Match(cnf.DATags, "DAConstrutor")
                If constructorMatch.Success Then
                    constructorTags = cnf.DATags.Substring(constructorMatch.Index)
                End If
            End If

            Dim ToDocStore As Boolean = False
            Dim boxID As String = "None"
            Dim doDaMetadata As Boolean = True
            ' The doc type, room and box lookup needs both credentials and a successful second
            ' authentication. If either is missing, tagString stays empty and, with doDaMetadata
            ' still True, DATags is saved as an empty string.
            If username <> "" And password <> "" Then
                If _ipaApi.Authenticate(username, password) = True Then
                    ' The doc type list is fetched once and scanned by name below.
                    Dim doctypes As List(Of DocTypeObject) = _ipaApi.GetDocTypes()
                    'StoreFolder Doctype laden
                    If ddlDocStoreDoctype.Text.StartsWith("<<") Or ddlDocStoreDoctype.Text.StartsWith("@") Then
                        tagString = tagString & ddlDocStoreDoctype.Text
                        ToDocStore = True
                    Else
                        For Each dt In doctypes
                            If dt.Name = ddlDocStoreDoctype.Text Then
                                tagString = tagString & dt.ID.ToString
                                If String.IsNullOrEmpty(cnf.DATags) Then Exit For
                                ' When the stored tags use DAManager1 and have no DAConstrutor
                                ' part, each DAManager1 is renamed to DAManager.
                                If cnf.DATags.Contains("DAManager1") = True Then
                                    If cnf.DATags.Contains("DAConstrutor") = False Then
                                        cnf.DATags = cnf.DATags.Replace("DAManager1", "DAManager")
                                    End If
                                End If

                                Dim cc As String = cnf.DATags.Substring(0, cnf.DATags.IndexOf("DAManager"))
                                If cc = dt.ID.ToString Then Exit For
                                ToDocStore = True
                                Exit For
                            End If
                        Next
                    End If

                    ' Room placeholders starting with "<<" or "@" are appended after a semicolon.
                    ' The loop then fetches each room's info in turn and appends the ID of the
                    ' first room whose name matches. A room name that matches nothing adds no
                    ' segment at all.
                    Dim RoomList As List(Of Integer) = _ipaApi.GetAllRoomsOfAccount()
                    If ddlDocStoreRoom.Text.StartsWith("<<") Or ddlDocStoreRoom.Text.StartsWith("@") Then
                        tagString = tagString & ";" & ddlDocStoreRoom.Text
                    End If

                    For Each room In RoomList
                        Dim ri As RoomObject = _ipaApi.GetRoomInfo(room)
                        If ri.roomname = ddlDocStoreRoom.Text Then
                            tagString = tagString & ";" & ri.ID.ToString
                            Exit For
                        End If
                    Next
                    ' boxID starts as "None" and is replaced either by a placeholder text or by
                    ' the ID of the first box whose name matches. Unlike the room, a box segment
                    ' is always appended, so doc type 17, room 3 and no box give "17;3;None".
                    Dim BoxList As List(Of Integer) = _ipaApi.GetAllBoxesOfAccount()
                    If BoxList.Count = 0 Or ddlDocStoreBox.Text = "" Then boxID = "None"
                    If ddlDocStoreBox.Text.StartsWith("<<") Or ddlDocStoreBox.Text.StartsWith("@") Then
                        boxID = ddlDocStoreBox.Text
                    End If

                    For Each box In BoxList
                        Dim bi As BoxObject = _ipaApi.GetBoxInfo(box)
                        If bi.boxname = ddlDocStoreBox.Text Then
                            boxID = bi.ID.ToString
                            Exit For
                        End If
                    Next

                    tagString = tagString & ";" & boxID

                    cnf.DATags = tagString
                    ' The metadata part is built only when the panel holds at least three
                    ' controls. The base tags were already written to DATags just above, so that
                    ' value remains if the final branch does not overwrite it.
                    If pnlIpaMetadata.Controls.Count >= 3 Then
                        tagString = tagString & "DAManager"
                        ' Each control's Tag decides its contribution, in the panel's control
                        ' order. A Tag starting with "ID" adds the rest of the tag and
                        ' ":DAManagerVERTRENNER"; one starting with "fix" adds the control's text
                        ' and ";". An ID5 control followed by a fix control showing Invoice gives
                        ' "17;3;NoneDAManager5:DAManagerVERTRENNERInvoice;DAManagerEND". Every
                        ' control in the panel needs a non-null Tag, because Tag.ToString is
                        ' called on each.
                        For Each c As Object In pnlIpaMetadata.Controls
                            If c.Tag.ToString.StartsWith("ID") Then
                                tagString = tagString & c.Tag.ToString.Replace("ID", "")
                                tagString = tagString & ":DAManagerVERTRENNER"
                            End If

                            If c.Tag.ToString.StartsWith("fix") Then
                                tagString = tagString & c.Text.ToString
                                tagString = tagString & ";"
                            End If
                        Next
                        tagString = tagString & "DAManagerEND"

                    Else
                        'DATAGS wurden noch nicht gefüllt
                        cnf.DATags = cnf.DATags & ""
                        doDaMetadata = False
                    End If
                End If
            End If
            ' tagString replaces DATags when the doc type counts as a doc store target or when
            ' metadata tags were rebuilt. Otherwise the base tags stay, with the saved constructor
            ' tail appended when there was one: base "17;3;None" and tail "DAConstrutorX" give
            ' "17;3;NoneDAConstrutorX".
            If ToDocStore = True Then
                cnf.DATags = tagString
            Else
                If doDaMetadata = True Then
                    cnf.DATags = tagString
                Else
                    If Not String.IsNullOrEmpty(constructorTags) Then
                        tagString = tagString & constructorTags
                        cnf.DATags = tagString
                    End If
                End If
            End If


            ' The metadata selector controls are hidden and their text is cleared once the tags
            ' are built.
            ddlIPAMetadataSelector.Visible = False
            txbIPAMetadataSelector.Visible = False
            txbIPAMetadataSelector.Text = ""

            cnf.ScaleImageEnabled = chbScaleImageEnabled.Checked
            cnf.ScaleImageWidthThreshold = txbScaleImageWidthThreshold.Text
            cnf.ScaleImageHeightThreshold = txbScaleImageHeightThreshold.Text
            cnf.ScaleImageWidthTarget = txbScaleImageWidthTarget.Text
            cnf.ScaleImageHeightTarget = txbScaleImageHeightTarget.Text
            cnf.ScaleImageInterpolation = ddlScaleImageInterpolation.Text
            cnf.ScaleImageResolution = txbScaleImageResolution.Text

            cnf.JustMoveInputfileToOutputfolder = chbJustMoveInputfileToOutputfolder.Checked
            cnf.PdfAdvancedImageCompressionColorDetection = chbPdfAdvancedImageCompressionColorDetection.Checked

            'Cloud
            cnf.Webdav_enabled = chbCloudWebdavEnabled.Checked
            cnf.Webdav_Url = txbCloudWebdavUrl.Text
            cnf.Webdav_Port = txbCloudWebdavPort.Text
            cnf.Webdav_username = txbCloudWebdavUsername.Text


            ' The WebDAV password goes through the same UTF-8, SHA-256 key and AES_Encrypt steps,
            ' kept in separate variables.
            Dim inputDataPW As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(txbCloudWebdavPassword.Text)
            Dim symKeyPW As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes("w9NI2t8nRisv1mg9uUqv")
            symKeyPW = SHA256.Create().ComputeHash(symKeyPW)
            Dim inputDataPWEncrypted As Byte() = pelvozo.encryption.encryption.AES_Encrypt(inputDataPW, symKeyPW)

            cnf.Webdav_password = Convert.ToBase64String(inputDataPWEncrypted)
            'PDF Encryption
            inputData = System.Text.UTF8Encoding.UTF8.GetBytes(txbPdfEncryptionUserPass.Text)
            symKey = System.Text.UTF8Encoding.UTF8.GetBytes("w9NI2t8nRisv1mg9uUqv")
            symKey = SHA256.Create().ComputeHash(symKey)
            inputDataEncrypted = pelvozo.encryption.encryption.AES_Encrypt(inputData, symKey)
            Dim tmpUserPass = Convert.ToBase64String(inputDataEncrypted)

            inputData = System.Text.UTF8Encoding.UTF8.GetBytes(txbPdfEncryptionOwnerPass.Text)
            symKey = System.Text.UTF8Encoding.UTF8.GetBytes("w9NI2t8nRisv1mg9uUqv")
            symKey = SHA256.Create().ComputeHash(symKey)
            inputDataEncrypted = pelvozo.encryption.encryption.AES_Encrypt(inputData, symKey)
            Dim tmpOwnerPass = Convert.ToBase64String(inputDataEncrypted)

            cnf.PdfEncryptionEnabled = chbPdfEncryptionEnabled.Checked
            cnf.PdfEncryptionUserpass = tmpUserPass
            cnf.PdfEncryptionOwnerPass = tmpOwnerPass
            cnf.PdfEncryptionCanPrint = chbPdfEncryptionCanPrint.Checked
            cnf.PdfEncryptionCanCopy = chbPdfEncryptionCanCopy.Checked
            cnf.PdfEncryptionCanModify = chbPdfEncryptionCanModify.Checked
            cnf.PdfEncryptionCanModify = chbPdfEncryptionCanModify.Checked
            cnf.PdfEncryptionCanAddNotes = chbPdfEncryptionCanAddNotes.Checked
            cnf.PdfEncryptionCanFillFields = chbPdfEncryptionCanFillFields.Checked
            cnf.PdfEncryptionCanCopyAccess = chbPdfEncryptionCanCopyAccess.Checked
            cnf.PdfEncryptionCanAssemble = chbPdfEncryptionCanAssemble.Checked
            cnf.PdfEncryptionCanPrintFull = chbPdfEncryptionCanPrintFull.Checked
            cnf.tifCompression = ddlTifCompression.Text

            cnf.AddMetafileToEmailAsAttachment = chbAddMetafileToEmailAsAttachment.Checked

            cnf.MetafileText = txbMetafileText.Text
            cnf.EmailBody = txbEmailBody.Text

            'neue EMail Config
            cnf._folder = ""
            cnf._username = txbUser.Text
            ' The mail password goes through an AES_Encrypt overload that takes the text and the
            ' passphrase directly, not the byte and hashed-key form used above.
            cnf._password = AES_Encrypt(txbPass.Text, "w9NI2t8nRisv1mg9uUqv")
            cnf._ssl = chbSSL.Checked
            cnf._port = ""
            cnf._server = txbMailServer.Text
            ' With no server type selected, an empty string is stored instead of Nothing.
            If IsNothing(ddlServertyp.SelectedItem) Then
                cnf._emailtyp = ""
            Else
                cnf._emailtyp = ddlServertyp.SelectedItem
            End If

            cnf._waittime = txbCheckMailEveryXSeconds.Text
            cnf._deletemail = chbDeleteMailAfterProcess.Checked

            cnf.EmailSaveAttachmentsInSeperateFolderName = txbEmailSaveAttachmentsInSeperateFolderName.Text

            '-----------------------------------------------------------NICHT mehr vorhandene Parameter

            cnf.MasterServerIP = ""
            ' ESMFile takes the script text from txbESMScript, while the master server IP and the
            ' temp store path are cleared.
            cnf.ESMScriptFileTempStorePath = ""
            cnf.ESMFile = txbESMScript.Text
            cnf.SAPExportfileANSI = chbSAPExportfileANSI.Checked
            cnf.ReadDatamatrixOnLastPage = chbReadDatamatrixOnLastPage.Checked
            cnf.WriteMetaDateToPDF = chbWriteMetaDateToPDF.Checked
            cnf.LDAPHomeDirExchange = txbLDAPHomeDirExchange.Text
            cnf.TheTextInEmailBody = chbTheTextInEmailBody.Checked
            ' CInt throws on empty or non-numeric text, which aborts the save through the empty
            ' Catch. Decimal text is rounded, so "127.6" stores 128.
            cnf.HelperBCConvert1bppTreshold = CInt(txbHelperBCConvert1bppTreshold.Text)
            cnf.DeleteOrgFilepathAfterProcess = chbDeleteOrgFilepathAfterProcess.Checked
            cnf.BC6IsJobSplitter = chbBC6IsJobSplitter.Checked
            cnf.BC6IsJobSplitterValue = txbBC6IsJobSplitterValue.Text
            cnf.BC5IsJobSplitter = chbBC5IsJobSplitter.Checked
            cnf.BC5IsJobSplitterValue = txbBC5IsJobSplitterValue.Text
            cnf.BC4IsJobSplitter = chbBC4IsJobSplitter.Checked
            cnf.BC4IsJobSplitterValue = txbBC4IsJobSplitterValue.Text
            cnf.BC3IsJobSplitter = chbBC3IsJobSplitter.Checked
            cnf.BC3IsJobSplitterValue = txbBC3IsJobSplitterValue.Text
            cnf.BC2IsJobSplitter = chbBC2IsJobSplitter.Checked
            cnf.BC2IsJobSplitterValue = txbBC2IsJobSplitterValue.Text
            cnf.BC1IsJobSplitter = chbBC1IsJobSplitter.Checked
            cnf.BC1IsJobSplitterValue = txbBC1IsJobSplitterValue.Text

            cnf.WriteXmlCopy = chbWriteXmlCopy.Checked
            cnf.NoSecondMetafileIfScanToExistingPDF = chbNoSecondMetafileIfScanToExistingPDF.Checked
            cnf.ConvertXmlToPDF = chbConvertXmlToPDF.Checked
            cnf.ConvertXmlToPDFDeleteXml = chbConvertXmlToPDFDeleteXml.Checked
            cnf.EmbeddFileInPdf = chbEmbeddFileInPdf.Checked
            cnf.EmbeddFileExtension = txbEmbeddFileExtension.Text
            cnf.EmbeddFileDeleteAfter = chbEmbeddFileDeleteAfter.Checked
            cnf.EmbeddFileEmbeddedFilename = txbEmbeddFileEmbeddedFilename.Text
            cnf.ZUGFeRD = chbZUGFeRD.Checked
            cnf.ZUGFeRD_Profil = txbZUGFeRD_Profil.Text
            ' An empty ZUGFeRD profile defaults to EN16931.
            If cnf.ZUGFeRD_Profil = "" Then cnf.ZUGFeRD_Profil = "EN16931"
            ' The Tocco URL field packs the store flag and the address together as "True;address"
            ' or "False;address", using Boolean.ToString. An empty address gives "True;" or
            ' "False;".
            cnf.toccoURL = chbToccoStoreInTocco.Checked.ToString + ";" + txbToccoUrl.Text
            cnf.toccoUser = txbToccoUser.Text
            cnf.toccoAPIKey = txbToccoApiKey.Text
            cnf.toccoXBusinessHeader = txbToccoXBusinessHeader.Text
            ' processInformationEmail is assigned again from txbVitecInfoMail below, so the Vitec
            ' value is the one that is saved.
            cnf.processInformationEmail = txbToccoInfoMail.Text
            cnf.toccoResourcePK = txbToccoResourcePk.Text
            ' The Vitec URL uses the same "flag;address" packing as the Tocco URL.
            cnf.vitecUrl = chbVitecStoreInVitec.Checked.ToString + ";" + txbVitecUrl.Text
            cnf.vitecUser = txbVitecUser.Text
            cnf.vitecPassword = txbVitecPass.Text
            cnf.vitecAdvertise = chbVitecAdvertise.Checked
            cnf.processInformationEmail = txbVitecInfoMail.Text

            'onedrive
            Dim InOneDrive As New oneDriveObject
            InOneDrive.oneDriveActive = chbOneDriveActive.Checked
            InOneDrive.oneDriveclientID = txbOneDriveClientID.Text
            InOneDrive.oneDriveclientSecretValue = txbOneDriveSecretValue.Text
            InOneDrive.oneDriveMsGraphAzureAD_json = txbOneDriveMsGraphAzureAdJson.Text
            InOneDrive.oneDrivePath = txbOneDrivePath.Text
            ' If the MS Graph JSON box contains the text "nicht gefunden", OneDrive is switched
            ' off in the saved object, chbOcrActive is unchecked on the form and the box text is
            ' shown in a message box. cnf.ocrActive was already read from that checkbox earlier,
            ' so unchecking it here does not change the saved OCR flag.
            If InOneDrive.oneDriveMsGraphAzureAD_json.Contains("nicht gefunden") Then
                InOneDrive.oneDriveActive = False
                chbOcrActive.Checked = False
                MsgBox(InOneDrive.oneDriveMsGraphAzureAD_json)
            End If
            ' The OneDrive, outbound email, eGecko, Efalia and AI batch settings are each stored
            ' as a JSON string of their helper object.
            cnf.OneDriveJSON = JsonConvert.SerializeObject(InOneDrive)

            'EmailOut
            Dim emO As New EmailOut
            emO.splitAttachment = chbEmailSplitAttachment.Checked
            cnf.emailOutJSON = JsonConvert.SerializeObject(emO)

            'eGecko
            Dim eG As New eGeckoObject
            eG.eGeckoActive = chbEGeckoStoreInEGecko.Checked
            eG.eGeckoUri = txbEGeckoUri.Text
            eG.eGeckoUsername = txbEGeckoUsername.Text
            eG.eGeckoPassword = txbEGeckoPassword.Text
            eG.eGeckoOrganisationunit = txbEGeckoOrganisationunit.Text
            cnf.eGeckoConfig = JsonConvert.SerializeObject(eG)

            'Efalia
            Dim eE As New EfaliaObject
            eE.efaliaActive = chbEfaliaActive.Checked
            eE.efaliaApiUri = txbEfaliaUri.Text
            eE.efaliaApiUser = txbEfaliaUser.Text
            eE.efaliaApiPass = txbEfaliaPass.Text
            eE.efaliaApiBanetteId = txbEfaliaBanetteId.Text
            eE.efaliaApiGabaritId = txbEfaliaGabaritId.Text
            ' The Efalia API key comes from the form field efaliaApiKey, not from a text box.
            eE.efaliaApiKey = efaliaApiKey
            cnf.EfaliaConfig = JsonConvert.SerializeObject(eE)

            'Chat Gpt
            If Not String.IsNullOrEmpty(txbChatGptPrompt.Text) Then
                ' The prompt is stored after conversion by ConvertToBase64. An empty temperature
                ' becomes "0.5" and an empty word limit becomes 0, while non-numeric word limit
                ' text makes Convert.ToInt32 throw.
                cnf.chatGPT_prompt = ConvertToBase64(txbChatGptPrompt.Text)
                If String.IsNullOrEmpty(txbChatGptTemperature.Text) Then
                    cnf.chatGPT_temperature = "0.5"
                Else
                    cnf.chatGPT_temperature = txbChatGptTemperature.Text
                End If
                If String.IsNullOrEmpty(txbChatGptWordLimit.Text) Then
                    cnf.chatGPT_WordLimit = 0
                Else
                    cnf.chatGPT_WordLimit = Convert.ToInt32(txbChatGptWordLimit.Text)
                End If
                cnf.chatGPT_KiModell = ddlChatGptKiModell.Text
                ' CallByName invokes a method named GetType on the selected task item with the
                ' argument "-". When the result converts to True, the word limit is forced to -1,
                ' overriding the value set above.
                If CBool(CallByName(ddlChatGptKIAufgabe.SelectedItem, "GetType", CallType.Method, "-")) Then
                    cnf.chatGPT_WordLimit = -1
                End If
            Else
                cnf.chatGPT_prompt = ""
                cnf.chatGPT_temperature = "0.5"
                cnf.chatGPT_WordLimit = 0
                cnf.chatGPT_KiModell = "gpt-3.5-turbo"
            End If

            'Chat Gpt Batch
            Dim cgb As New ChatGptBatchObject
            cgb.AiBatchEnabled = chbAiBatchEnabled.Checked
            cgb.AiBatchSplitDocument = chbAiBatchSplit.Checked
            cgb.AiBatchSplitStoreFolder = txbAiBatchStoreFolder.Text
            cgb.AiBatchHoldVariables = txbAiBatchHoldVariables.Text
            cgb.AiBatchAdditionalPromptInfo = txbAiBatchAdditionalInfo.Text
            cnf.chatGptBatchJSON = JsonConvert.SerializeObject(cgb)

            'get all barcodes
            cnf.GetAllBarcodes = chbFillAllBarcodesInDocument.Checked

            'tm
            Dim _tm As String = ""
            ' Each grid row except the new-row placeholder becomes one line of semicolon-separated
            ' cell values, with empty cells as empty fields. Cells "A", empty and "C" produce
            ' "A;;C;"; the last separator is cut to give "A;;C", and a newline ends the line.
            For Each row As DataGridViewRow In DataGridView1.Rows
                If Not row.IsNewRow Then
                    For Each cell As DataGridViewCell In row.Cells
                        If cell.Value IsNot Nothing Then
                            _tm &= cell.Value.ToString() + ";"
                        Else
                            _tm &= ";"
                        End If
                    Next
                    _tm = _tm.Substring(0, _tm.Length - 1) ' Trailing ";" entfernen
                    _tm &= Environment.NewLine ' Zeilenumbruch hinzufügen
                End If
            Next
            cnf.tm = _tm


            'DataExchanger in DB schreiben
            Dim dataExchangerText As String = ""
            ' Each list item is flattened. In every sub-item the marker words are replaced by
            ' short codes, such as <CHF> for <Verkettung>, and any existing !ENDEb! or !ENDEt! is
            ' rewritten to ~n~ or ~t~ so it cannot be taken for a separator. Sub-items are joined
            ' with !ENDEb! and each item ends with ";", so sub-items "a" and "b<Verkettung>c"
            ' become "a!ENDEb!b<CHF>c;".
            For Each slot As ListViewItem In lstDataExchanger.Items
                For I As Integer = 0 To slot.SubItems.Count - 1
                    If I < slot.SubItems.Count - 1 Then
                        dataExchangerText = dataExchangerText + slot.SubItems(I).Text.Replace("<Verkettung>", "<CHF>").Replace("<Verschlüsselung>", "<CHM>").Replace("<Base64Umwandlung>", "<CHD>").Replace("<Ersetzung>", "<CHC>").Replace("!ENDEb!", "~n~").Replace("!ENDEt!", "~t~") + "!ENDEb!"
                    Else
                        dataExchangerText = dataExchangerText + slot.SubItems(I).Text.Replace("<Verkettung>", "<CHF>").Replace("<Verschlüsselung>", "<CHM>").Replace("<Base64Umwandlung>", "<CHD>").Replace("<Ersetzung>", "<CHC>").Replace("!ENDEb!", "~n~").Replace("!ENDEt!", "~t~") + ";"
                    End If


                Next
            Next
            cnf.DataExchanger = dataExchangerText

            'neue C2Pdf_Config_Alt schreiben (ohne Ziele)

            ' ------------------------ replace fehlende Werte mit Empty ------------------------------------------------


            Dim propertyNames As Reflection.PropertyInfo() = cnf.[GetType]().GetProperties()
            For Each propName In propertyNames
                If propName.CanRead AndAlso IsNothing(propName.GetValue(cnf)) Then
                    propName.SetValue(cnf, "")
                End If
            Next


            ' An existing configuration is updated with SetConfig_Alt; a new one is created with
            ' AddConfigAlt.
            If NewConfig = False Then
                _ipaApi.SetConfig_Alt(cnf)
            Else
                _ipaApi.AddConfigAlt(cnf)
            End If
            cnf = Nothing

            'Neue Konfig laden und eigene Konfigoption markieren
            Dim Configs As New List(Of C2PDF_Konfig_AltObject)

            ' After saving, all configurations are fetched again and the selection is cleared
            ' before the search below.
            Configs = _ipaApi.GetAllConfigs_alt()
            selectedConfiguration = Nothing

            'neue Konfiguration wählen 
            For Each op As C2PDF_Konfig_AltObject In Configs
                ' The selection becomes the configuration whose FolderToWatch equals Foldername.
                ' If several match, the last one wins; if none does, LoadConfigToForm is called
                ' with Nothing.
                If op.FolderToWatch = Foldername Then
                    selectedConfiguration = op
                End If
            Next
            LoadConfigToForm(selectedConfiguration)

        Catch ex As Exception

        End Try

    End Sub
#End Region

End Class
