' Copies a stored configuration object into the admin form's controls so it can be viewed and
' edited, working top to bottom through general, OCR, barcode, output, cloud, email, print and
' integration settings. Plain properties go straight into controls, while several settings arrive
' as nested JSON, pipe- or tilde-delimited strings, or Base64 ciphertext that is unpacked first.
' Two sections reach outside the object: the document-store part calls the _ipaApi client and may
' prompt for credentials, and the email part fetches extra email records by the configuration's
' ID. Form-level fields such as chatGptVars, varsOmr, OmrKonfig, ReadXSTPattern, PickLogPath, the
' PDF encryption passwords and efaliaApiKey are also set here for use elsewhere in the form.
Imports System.Data.OleDb
Imports System.Diagnostics.Eventing.Reader
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Convert2PDF_Admin.ObjectContainer
Imports DotNet4.Utilities
Imports GdPicture14
Imports iniFileClass.IniFile
Imports zalratec
Imports pelvozo
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Microsoft.VisualBasic.ApplicationServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing is returned; each section reads from c and writes to controls or form fields. Where
    ''' two sections write the same control, the one further down wins, so moving a section can
    ''' change what the user sees.
    ''' </summary>
    Private Sub LoadConfigToForm(c As C2PDF_Konfig_AltObject)
        ' Receives the three parts of DATags; it stays Nothing when DATags matches none of the
        ' split rules further down, and the whole document-store lookup is then skipped.
        Dim _var As Object()

        ' Everything runs inside one Try whose Catch is empty. The first exception not handled by
        ' an inner Try stops loading at that point, so controls above it show the new
        ' configuration while every control below keeps whatever the previous configuration left
        ' in it.
        Try
            ' Cleared up front because it is refilled only when the new configuration carries an
            ' AI prompt; without this, variables from the previously loaded configuration would
            ' survive.
            chatGptVars.Clear()

            txbfileFilterOCR.Text = c.fileFilterOCR
            txbFilterFilename.Text = c.FilterFilename
            txbFilterPath.Text = c.FilterPath
            ddlLoglevel.Text = c.loglevel
            chbDeleteSource.Checked = c.DeleteSource
            chbBackup.Checked = c.CreateBackup
            txbBackup.Text = c.BackupPath

            Dim i As Integer
            ' Every language is unchecked first, because the loop below only ever checks items and
            ' would otherwise leave languages of the previous configuration ticked.
            For i = 0 To chbLanguageV6.Items.Count - 1
                chbLanguageV6.SetItemChecked(i, False)
            Next
            ' ocrlanguage holds codes joined by "+"; for "deu+eng" the array is {"deu","eng"} and
            ' each list item whose text equals one of them exactly is ticked. Codes with no
            ' matching item are ignored, and an empty string ticks nothing.
            Dim charArray() As String = c.ocrlanguage.Split("+")
            Dim ii As Integer
            For Each language As String In charArray
                For ii = 0 To chbLanguageV6.Items.Count - 1
                    If chbLanguageV6.Items.Item(ii).ToString = language Then
                        chbLanguageV6.SetItemChecked(ii, True)
                    End If
                Next
            Next

            chbOcrActive.Checked = c.ocrActive
            txbCharWhitelist.Text = c.MainOCRWithWhitelist
            chbWatchSubfolder.Checked = c.subfolders
            chbPackPDF.Checked = c.PackPDF
            chbPackPDF.Checked = c.PackPDF
            chbPackPDF.Checked = c.PackPDF
            chbPackPDF.Checked = c.PackPDF
            chbPackPDF.Checked = c.PackPDF
            chbPackPDF.Checked = c.PackPDF
            chbQualAllBW.Checked = c.CONVERT_1BPP
            chbQualAllGray.Checked = c.CONVERT_8BPP
            txbScaleFactor.Text = c.SCALE_FACTOR
            txbQualColor.Text = c.JPEG_QUALITY_COLOUR
            txbQualGray.Text = c.JPEG_QUALITY_GRAY
            chbMakePDFA.Checked = c.MakePDFA
            chbPdfRotation.Checked = c.AutoRotate
            chbFixedPageRotation.Checked = c.pdfRotation

            ddlRotationDegrees.Text = c.pdfRotationDegree
            chbAddTextfield.Checked = c.AddTextfield
            txbTextfieldName.Text = c.TextFieldName
            txbTextfieldText.Text = c.TextfieldText
            txbTextfieldFontsize.Text = c.Fontsize
            txbTextfieldFontColor.Text = c.Fontcolor
            txbTextfieldBorderColor.Text = c.Bordercolor
            txbTextfieldBackgroundColor.Text = c.Backgroundcolor
            txbTextfieldDistanceLeft.Text = c.DistanceFromBottomLeftMM
            txbTextfieldDistanceBottom.Text = c.DistanceFromBottomTopMM
            txbTextfieldWidth.Text = c.TextFieldWidth
            txbTextfieldHigh.Text = c.TextFieldHigh
            chbAddTextfieldEveryPage.Checked = c.AddTextfieldEveryPage
            chbAddIdenstempel.Checked = c.AddCircle
            chbFillIdentstempel.Checked = c.CircleFill
            txbIdentstempelLineColor.Text = c.CircleLinecolor
            txbIdentstempelDistanceLeft.Text = c.CircleFromLeftMM
            txbIdentstempelDistnaceBottom.Text = c.CircleFromBottomMM
            txbIdentstempelRadius.Text = c.CircleRadius
            ' The seven barcode slots share one layout: enable flag, type, filter value and hold
            ' flag, each copied into its own set of controls.
            chbBC1.Checked = c.BC1
            ddlBC1Typ.Text = c.BC1typ
            txbBC1Value.Text = c.BC1filter
            chbBC1Hold.Checked = c.BC1Hold
            chbBC2.Checked = c.BC2
            ddlBC2Typ.Text = c.BC2typ
            txbBC2Value.Text = c.BC2filter
            chbBC2Hold.Checked = c.BC2Hold
            chbBC3.Checked = c.BC3
            ddlBC3Typ.Text = c.BC3typ
            txbBC3Value.Text = c.BC3filter
            chbBC3Hold.Checked = c.BC3Hold
            chbBC4.Checked = c.BC4
            ddlBC4Typ.Text = c.BC4typ
            txbBC4Value.Text = c.BC4filter
            chbBC4Hold.Checked = c.BC4Hold
            chbBC5.Checked = c.BC5
            ddlBC5Typ.Text = c.BC5typ
            txbBC5Value.Text = c.BC5filter
            chbBC5Hold.Checked = c.BC5Hold
            chbBC6.Checked = c.BC6
            ddlBC6Typ.Text = c.BC6typ
            txbBC6Value.Text = c.BC6filter
            chbBC6Hold.Checked = c.BC6Hold
            chbBC7.Checked = c.BC7
            ddlBC7Typ.Text = c.BC7typ
            txbBC7Value.Text = c.BC7filter
            chbBC7Hold.Checked = c.BC7Hold
            chbBCOrdering.Checked = c.BCOrdering
            chbBarcodeSplit.Checked = c.BarcodeSplitting
            txbBarcodeSplitValue.Text = c.BarcodeValue
            ddlBarcodetypTrennen.Text = c.BarcodetypForSplitting
            chbDeleteBarcodepage.Checked = c.DeleteBarcodePage
            ddlBarcodereadSensitivity.Text = c.BarcodereadSensitivity
            rdbFileExistOverwrite.Checked = c.OverwriteExisting
            rdbFileExistCreateNewFile.Checked = c.CreateNewFile
            rdbFileExistInsertBeforeFirst.Checked = c.InsertBeforeFirst
            rdbFileExistInsertAfterLast.Checked = c.InsertAfterLast
            txbFinalStorePath.Text = c.FinalStorePath
            txbFinalFileName.Text = c.FinalFileName
            chbCreateMetafile.Checked = c.CreateMetafile
            txbMetafileNameExtension.Text = c.MetafileExtension
            txbMetafileStorePath.Text = c.MetafileStorepath
            chbPageCountFinalPDF.Checked = c.PageCountFinalPDF
            chbDeleteBlankPages.Checked = c.DeleteBlankPages
            txbBlankPageConfidence.Text = c.BlankPageConfidence
            chbDeleteEmptyPageIf1Page.Checked = c.DeleteEmptyPageIf1Page
            chbConvertToBW.Checked = c.ConvertToBW

            ' SelectedText replaces only the selected part of the edit text; the Text assignment
            ' right after sets the whole displayed value and so decides what is shown.
            ddlOutputFormat.SelectedText = c.OutputFormat
            ddlOutputFormat.Text = c.OutputFormat
            chbFixedPageSplitting.Checked = c.FixedPageSplitting
            txbFixedPageSplittingValue.Text = c.FixedPageSplittingValue

            ' These flags set the read-mode radios directly; the checks below can then override
            ' them depending on whether the regex fields hold text.
            rbtReadXeroxXst.Checked = c.ReadXST
            rbtReadOtherXml.Checked = c.ReadASCII
            txbReadASCIIRegEx.Text = c.ReadASCIIRegEx
            rbtReadString.Checked = c.ReadString
            txbReadStringRegEx.Text = c.ReadSTRINGRegEx
            txbReadStringFileExtension.Text = c.ReadSTRINGFileExtension

            ' Kept in a form field rather than a control, so the pattern is carried along without
            ' being shown in this form.
            ReadXSTPattern = c.ReadXSTPattern

            ' A non-empty ASCII regex always selects the "other XML" radio; otherwise
            ' rbtReadKyoXml follows ReadASCII, so ReadASCII = True with an empty regex lands on
            ' that radio.
            If c.ReadASCIIRegEx <> "" Then
                rbtReadOtherXml.Checked = True
                txbReadASCIIRegEx.Text = c.ReadASCIIRegEx
            Else
                rbtReadKyoXml.Checked = c.ReadASCII
            End If

            ' A non-empty string regex selects the string radio and reloads its two text boxes
            ' with the values already assigned above.
            If c.ReadSTRINGRegEx <> "" Then
                rbtReadString.Checked = True
                txbReadStringRegEx.Text = c.ReadSTRINGRegEx
                txbReadStringFileExtension.Text = c.ReadSTRINGFileExtension
            End If

            ' When all three read flags are False, the "read nothing" radio is selected.
            If c.ReadASCII = False And c.ReadASCII = False And c.ReadXST = False And c.ReadXST = False _
            And c.ReadString = False And c.ReadString = False Then rbtReadNothing.Checked = True

            chbLDAPActiv.Checked = c.readLDAP

            chbErweiterteLDAPEinstellungen.Checked = c.ExtendedLDAP

            txbLDAProot.Text = c.LDAProot

            txbLDAProot2.Text = c.LDAProot2

            txbLDAProot3.Text = c.LDAProot3

            txbLDAProot4.Text = c.LDAProot4

            txbLDAProot5.Text = c.LDAProot5

            txbLDAPserver.Text = c.LDAPserver

            txbLDAPserver2.Text = c.LDAPserver2

            txbLDAPserver3.Text = c.LDAPserver3
            txbLDAPserver4.Text = c.LDAPserver4
            txbLDAPserver5.Text = c.LDAPserver5

            txbLDAPSearchvalue.Text = c.LDAPsearchFilter

            txbLDAPAdditionalField.Text = c.LDAP_Field

            chbAddBarcode.Checked = c.AddBarcode
            ddlAddBarcodeBarcodeType.Text = c.AddBarcodeType
            txbAddBarcodeFaktor.Text = c.AddBarcodeFactorWidth
            txbAddBarcodeValue.Text = c.AddBarcodeData
            txbAddBarcodeTopLeft.Text = c.AddBarcodeDistanceLeft
            txbAddBarcodeTop.Text = c.AddBarcodeDistanceTop
            chbSAPExport.Checked = c.SAPExportfile
            chbScanlog.Checked = c.WriteScanlog
            txbScanlogVariables.Text = c.ScanlogData

            ' The scan log is stored as one full path but shown in two boxes, so it is split at
            ' the last backslash after quotes are stripped. "C:\logs\scan.csv" has length 16 and
            ' its last backslash at 7, so index is 8, giving path "C:\logs" and file "scan.csv".
            Dim spath As String = ""
            Dim sfilename As String = ""
            Try
                Dim fullpathoflogfile As String = c.ScanlogPath
                Dim newfullpathoflogfile As String = fullpathoflogfile.Replace(Chr(34), "")

                Dim length As Integer = newfullpathoflogfile.Length
                Dim index As Integer = newfullpathoflogfile.LastIndexOf("\") + 1
                ' A value with no backslash makes Substring(0, -1) throw; the inner catch then
                ' leaves both boxes empty, as does a value that is only "\" or a Nothing path.
                If newfullpathoflogfile <> "" AndAlso newfullpathoflogfile <> "\" Then
                    spath = newfullpathoflogfile.Substring(0, newfullpathoflogfile.LastIndexOf("\"))
                    sfilename = newfullpathoflogfile.Substring(index, length - index)
                ElseIf newfullpathoflogfile = "\" Then
                    newfullpathoflogfile = ""
                End If

            Catch ex As Exception

            End Try

            txbScanlogPfad.Text = spath
            txbScanlogFilename.Text = sfilename

            txbFolderCounterDigits.Text = c.folderCounterDigits
            txbMainCounterDigits.Text = c.mainCounterDigits
            txbTotalpageCounterDigits.Text = c.totalpageCounterDigits

            txbPDFTitel.Text = c.PDFTitle
            txbPDFVerfasser.Text = c.PDFAuthor
            txbPDFThema.Text = c.PDFSubject
            txbPDFStichwoerter.Text = c.PDFKeywords

            txbFolderpriority.Text = c.FolderPriority

            chbEmail.Checked = c.SendEmail
            txbEmailVon.Text = c.EmailFrom
            txbEmailAn.Text = c.EmailTo
            txbEmailCC.Text = c.EmailCC
            txbEmailBCC.Text = c.EmailBCC
            txbEmailBetreff.Text = c.EmailSubject
            chbEmailAttachment.Checked = c.EmailAttachment

            chbDeleteProcessedFileAfterMail.Checked = c.DeleteProcessedFileAfterMail

            chbEmailCheckAttachmentSize.Checked = c.EmailCheckAttachmentSize
            txbEmailMaxAttachmentSize.Text = c.EmailMaxAttachmentSize

            ' Only the SplitAttachment key of emailOutJSON is read. An empty or Nothing value
            ' unchecks the box; a missing key or unparsable JSON throws into the empty catch and
            ' leaves the checkbox as the previous configuration left it.
            Try
                Dim _emailOut As New ObjectContainer.EmailOut
                If Not IsNothing(c.emailOutJSON) AndAlso Not String.IsNullOrEmpty(c.emailOutJSON) Then
                    Dim _emailObject As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.emailOutJSON)
                    If Not IsNothing(_emailObject) Then
                        chbEmailSplitAttachment.Checked = _emailObject.Item("SplitAttachment")
                    End If
                Else
                    chbEmailSplitAttachment.Checked = False
                End If

            Catch ex As Exception

            End Try

            chbPrint.Checked = c.PrintFile
            ddlPrinter.Text = c.PrintPrinter
            chbMorePrinters.Checked = c.MorePrinters
            ddlPrinter2.Text = c.PrintPrinter2
            ddlPrinter3.Text = c.PrintPrinter3
            ddlPrinter4.Text = c.PrintPrinter4
            ddlPrinter5.Text = c.PrintPrinter5
            txbPrintCopies.Text = c.PrintCopies
            chbPrintColor.Checked = c.PrintColor
            chbPrintDuplex.Checked = c.PrintDuplex
            ddlPrintDuplexAusrichtung.Text = c.PrintDuplexOrientation
            chbPrintAllPages.Checked = c.PrintAllPages
            txbPrintFromPage.Text = c.PrintFromPage
            txbPrintToPage.Text = c.PrintToPage
            chbPrintAutorotate.Checked = c.PrintAutorotate
            chbDeleteProcessedFileAfterPrint.Checked = c.DeleteProcessedFileAfterPrint

            ' Each of the seven regex slots carries an enable flag, a pattern and a group, copied
            ' as a set.
            chbRegex1.Checked = c.Regex1
            txbRegexPattern1.Text = c.Regex1Pattern
            txbRegexGroup1.Text = c.Regex1Group

            chbRegex2.Checked = c.Regex2
            txbRegexPattern2.Text = c.Regex2Pattern
            txbRegexGroup2.Text = c.Regex2Group

            chbRegex3.Checked = c.Regex3
            txbRegexPattern3.Text = c.Regex3Pattern
            txbRegexGroup3.Text = c.Regex3Group

            chbRegex4.Checked = c.Regex4
            txbRegexPattern4.Text = c.Regex4Pattern
            txbRegexGroup4.Text = c.Regex4Group

            chbRegex5.Checked = c.Regex5
            txbRegexPattern5.Text = c.Regex5Pattern
            txbRegexGroup5.Text = c.Regex5Group

            chbRegex6.Checked = c.Regex6
            txbRegexPattern6.Text = c.Regex6Pattern
            txbRegexGroup6.Text = c.Regex6Group

            chbRegex7.Checked = c.Regex7
            txbRegexPattern7.Text = c.Regex7Pattern
            txbRegexGroup7.Text = c.Regex7Group

            chbUpfrontToPDF.Checked = c.upfrontToPDF
            txbStoreFileSecondLocation.Text = c.StoreFileSecondLocation
            chbPageNumbering.Checked = c.pageNumbering
            txbPageNumberingPre.Text = c.pageNumberingPre
            txbPageNumberingPost.Text = c.pageNumberingPost
            chbPageNumberingMax.Checked = c.pageNumberingMax
            txbPageNumberingSize.Text = c.pageNumberingSize
            txbPageNumberingDistanceLeft.Text = c.pageNumberingDistanceLeft
            txbPageNumberingDistanceBottom.Text = c.pageNumberingDistanceBottom

            chbImageStamp.Checked = c.ImageStamp
            txbImageStampFile.Text = c.ImageStampFile

            txbImageStampFaktor.Text = c.ImageStampFaktor
            txbImageStampDistanceLeft.Text = c.ImageStampDistanceLeft
            txbImageStampDistanceBottom.Text = c.ImageStampDistanceBottom
            chbAddImageStampEveryPage.Checked = c.AddImageStampEveryPage

            ddlMaxThreads.Text = c.MaxThreadsToUse
            txbMultiThreadsStartPages.Text = c.ThreadingForMorePages
            ' The stored size is divided by 1024 for display, so 51200 appears as "50"; a value
            ' that is not a multiple of 1024 shows a fraction, e.g. 1536 gives "1.5".
            txbEmailAttachmentMinimumSize.Text = c.EmailAttachmentMinimumSize / 1024
            chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted.Checked = c.ProcessJPG

            chbOCRZone1.Checked = c.OCRZone1
            txbOCRZone1Coordinates.Text = c.OCRZone1Coordinates
            ' SelectedItem only selects a value already in the list, so an OCR language not
            ' present leaves the combo's previous selection in place, unlike the Text assignments
            ' used elsewhere. The six zones below behave the same way.
            ddlOCRZone1Language.SelectedItem = c.OCRZone1Language
            txbOCRZone1RegEx.Text = c.OCRZone1RegEx
            txbOCRZone1RegExGroup.Text = c.OCRZone1RegExGroup
            txbOCRZone1CharWhitelist.Text = c.OCRZone1CharWhitelist
            chbDeleteBlanksZone1.Checked = c.OCRZone1DeleteBlanks
            txbReplaceCharacterZone1.Text = c.OCRZone1CharacterReplace

            chbOCRZone2.Checked = c.OCRZone2
            txbOCRZone2Coordinates.Text = c.OCRZone2Coordinates
            ddlOCRZone2Language.SelectedItem = c.OCRZone2Language
            txbOCRZone2RegEx.Text = c.OCRZone2RegEx
            txbOCRZone2RegExGroup.Text = c.OCRZone2RegExGroup
            txbOCRZone2CharWhitelist.Text = c.OCRZone2CharWhitelist
            chbDeleteBlanksZone2.Checked = c.OCRZone2DeleteBlanks
            txbReplaceCharacterZone2.Text = c.OCRZone2CharacterReplace

            chbOCRZone3.Checked = c.OCRZone3
            txbOCRZone3Coordinates.Text = c.OCRZone3Coordinates
            ddlOCRZone3Language.SelectedItem = c.OCRZone3Language
            txbOCRZone3RegEx.Text = c.OCRZone3RegEx
            txbOCRZone3RegExGroup.Text = c.OCRZone3RegExGroup
            txbOCRZone3CharWhitelist.Text = c.OCRZone3CharWhitelist
            chbDeleteBlanksZone3.Checked = c.OCRZone3DeleteBlanks
            txbReplaceCharacterZone3.Text = c.OCRZone3CharacterReplace

            chbOCRZone4.Checked = c.OCRZone4
            txbOCRZone4Coordinates.Text = c.OCRZone4Coordinates
            ddlOCRZone4Language.SelectedItem = c.OCRZone4Language
            txbOCRZone4RegEx.Text = c.OCRZone4RegEx
            txbOCRZone4RegExGroup.Text = c.OCRZone4RegExGroup
            txbOCRZone4CharWhitelist.Text = c.OCRZone4CharWhitelist
            chbDeleteBlanksZone4.Checked = c.OCRZone4DeleteBlanks
            txbReplaceCharacterZone4.Text = c.OCRZone4CharacterReplace

            chbOCRZone5.Checked = c.OCRZone5
            txbOCRZone5Coordinates.Text = c.OCRZone5Coordinates
            ddlOCRZone5Language.SelectedItem = c.OCRZone5Language
            txbOCRZone5RegEx.Text = c.OCRZone5RegEx
            txbOCRZone5RegExGroup.Text = c.OCRZone5RegExGroup
            txbOCRZone5CharWhitelist.Text = c.OCRZone5CharWhitelist
            chbDeleteBlanksZone5.Checked = c.OCRZone5DeleteBlanks
            txbReplaceCharacterZone5.Text = c.OCRZone5CharacterReplace

            chbOCRZone6.Checked = c.OCRZone6
            txbOCRZone6Coordinates.Text = c.OCRZone6Coordinates
            ddlOCRZone6Language.SelectedItem = c.OCRZone6Language
            txbOCRZone6RegEx.Text = c.OCRZone6RegEx
            txbOCRZone6RegExGroup.Text = c.OCRZone6RegExGroup
            txbOCRZone6CharWhitelist.Text = c.OCRZone6CharWhitelist
            chbDeleteBlanksZone6.Checked = c.OCRZone6DeleteBlanks
            txbReplaceCharacterZone6.Text = c.OCRZone6CharacterReplace

            chbOCRZone7.Checked = c.OCRZone7
            txbOCRZone7Coordinates.Text = c.OCRZone7Coordinates
            ddlOCRZone7Language.SelectedItem = c.OCRZone7Language
            txbOCRZone7RegEx.Text = c.OCRZone7RegEx
            txbOCRZone7RegExGroup.Text = c.OCRZone7RegExGroup
            txbOCRZone7CharWhitelist.Text = c.OCRZone7CharWhitelist
            chbDeleteBlanksZone7.Checked = c.OCRZone7DeleteBlanks
            txbReplaceCharacterZone7.Text = c.OCRZone7CharacterReplace

            ' These four controls take properties whose names differ from their own; the pairing
            ' in this block, not the names, decides which stored value each control shows.
            chbOverwriteMetadataFileIfExists.Checked = c.FaxDocument
            chbFaxDeleteProcessedFileAfterFax.Checked = c.FaxDeleteProcessedFileAfterFax
            chbExtendMetadataFileIfExists.Checked = c.FaxEmailAfterFax
            txbChangeEmailSubjectTo.Text = c.FaxMailaddress

            chbTMActive.Checked = c.TemplateManagementActive

            chbEnableESM.Checked = c.ESMEnabled
            ' Only the exact strings "start", "nach Tiff" and "end" are recognised, each checking
            ' its own radio and unchecking the other two; any other value, including empty, leaves
            ' all three radios as they were.
            Select Case c.ESMExecuteTime
                Case Is = "start"
                    rbtESMStart.Checked = True
                    rbtESMBeforeStore.Checked = False
                    rbtESMEnd.Checked = False
                Case Is = "nach Tiff"
                    rbtESMBeforeStore.Checked = True
                    rbtESMStart.Checked = False
                    rbtESMEnd.Checked = False
                Case Is = "end"
                    rbtESMEnd.Checked = True
                    rbtESMStart.Checked = False
                    rbtESMBeforeStore.Checked = False
            End Select
            ' Chosen through SelectedItem, so a script file name not already in the list is not
            ' shown.
            ddlESMSciptFile.SelectedItem = c.ESMScriptFile

            chbPictureEnhancement.Checked = c.PictureEnhancement
            chbPicConvertTo8BppGrayScaleAdv.Checked = c.PicConvertTo8BppGrayScaleAdv
            chbPicRemoveRedComponent.Checked = c.PicRemoveRedComponent
            chbPicRemoveGreenComponent.Checked = c.PicRemoveGreenComponent
            chbPicRemoveBlueComponent.Checked = c.PicRemoveBlueComponent
            chbPicDelate4Directions.Checked = c.PicDelate4Directions
            chbPicDelate8Directions.Checked = c.PicDelate8Directions
            chbPicFxBitonalErode8.Checked = c.PicFxBitonalErode8
            chbPicDespeckle.Checked = c.PicDespeckle
            chbPicDespeckleMore.Checked = c.PicDespeckleMore
            chbPicBitonalRemoveIsolatedDots2x2.Checked = c.PicBitonalRemoveIsolatedDots2x2
            chbPicAutoDeskew.Checked = c.PicAutoDeskew
            chbPicRemoveHolePunch.Checked = c.PicRemoveHolePunch
            chbPicRemoveLinesHorizontal.Checked = c.PicRemoveLinesHorizontal
            chbPicRemoveLinesVertical.Checked = c.PicRemoveLinesVertical
            txbPicBitonalTreshhold.Text = c.PicBitonalTreshhold
            chbExtractTextAsMetafile.Checked = c.ExtractTextAsMetafile
            txbExtractTextAsMetafilePageSeperator.Text = c.ExtractTextAsMetafilePageSeperator

            ' SelectedItem again: the stored resolution must match an existing entry or the
            ' selection stays unchanged.
            ddlDPIConvert2TIF.SelectedItem = c.DPIConvert2TIF

            chbPickLog.Checked = c.PickLog
            ' Held in a form field; no control in this method shows the path.
            PickLogPath = c.PickLogPath

            txbFolderResponseDelay.Text = c.FolderResponseDelay

            chbdsDigitalSign.Checked = c.dsDigitalSign

            chbChangeFileOwner.Checked = c.ChangeFileOwner
            txbChangeFileOwner.Text = c.ChangeFileOwnerValue

            chbAddBarcodeStamp.Checked = c.AddBarcodeStamp
            txbAddBarcodeStampValue.Text = c.AddBarcodeStampValue
            txbAddBarcodeStampDistLeft.Text = c.AddBarcodeStampDistLeft
            txbAddBarcodeStampDistTop.Text = c.AddBarcodeStampDistTop
            txbAddBarcodeStampFaktor.Text = c.AddBarcodeStampFaktor
            chbAddBarcodeStampEveryPage.Checked = c.AddBarcodeStampEveryPage

            ' The PDF/A standard is also picked through SelectedItem and needs a matching list
            ' entry.
            ddlPDF_A_Standard.SelectedItem = c.PDF_A_Standard

            txbBlankSpaceDetectorValue.Text = c.BlankSpaceDetectorValue
            txbBlankSpaceDetectorValue.Text = c.BlankSpaceDetectorValue

            chbCloudGoogleDriveActive.Checked = c.GDrive_enabled
            txbCloudGDriveFolder.Text = c.GDrive_Foldername
            txbCloudGDriveFilename.Text = c.GDrive_Filename
            ddlCloudGdriveFolderBrowser.Text = c.GDrive_Basefolder
            chbCloudGDriveRenameFileIfExist.Checked = c.GDrive_RenameFileIfExists

            chbCloudSharepointActive.Checked = c.SharePoint_enabled
            chbCloudSharepointOnline.Checked = c.SharePoint_Online

            Dim obj As Object

            Try
                ' SharePoint_uri holds a JSON object rather than a plain URI. DeserializeObject
                ' without a type yields a JObject for object text and Nothing for an empty string,
                ' which takes the Else branch and blanks every field.
                obj = JsonConvert.DeserializeObject(c.SharePoint_uri)
                If Not IsNothing(obj) Then
                    txbCloudSharepointURI.Text = obj("sharepointUri")
                    txbCloudSharepointUseremail.Text = obj("sharepointEmail")
                    txbCloudSharepointUserpassword.Text = obj("sharepointPassword")
                    txbCloudSharePointTenantID.Text = obj("sharepointtenantId")
                    ddlCloudSharepointBaseFolder.Text = obj("sharepointBasefolder")
                    chbCloudSharepointOverwriteIfExists.Checked = obj("sharepointoverwrite")
                    chbCloudSharepointRenameIfExists.Checked = obj("sharepointversion")
                    txbCloudSharepointFoldername.Text = obj("sharepointfoldername")
                    txbCloudSharepointFilename.Text = obj("sharepointfilename")
                Else
                    txbCloudSharepointURI.Text = ""
                    txbCloudSharepointUseremail.Text = ""
                    txbCloudSharepointUserpassword.Text = ""
                    txbCloudSharePointTenantID.Text = ""
                    ddlCloudSharepointBaseFolder.Text = ""
                    chbCloudSharepointOverwriteIfExists.Checked = False
                    chbCloudSharepointRenameIfExists.Checked = False
                    txbCloudSharepointFoldername.Text = ""
                    txbCloudSharepointFilename.Text = ""
                End If
            Catch ex As Exception
                ' Any failure, such as text that is not JSON or JSON that is not an object, lands
                ' here and blanks the same fields as the Nothing case, overwriting anything partly
                ' assigned before the exception.
                txbCloudSharepointURI.Text = ""
                txbCloudSharepointUseremail.Text = ""
                txbCloudSharepointUserpassword.Text = ""
                txbCloudSharePointTenantID.Text = ""
                ddlCloudSharepointBaseFolder.Text = ""
                chbCloudSharepointOverwriteIfExists.Checked = False
                chbCloudSharepointRenameIfExists.Checked = False
                txbCloudSharepointFoldername.Text = ""
                txbCloudSharepointFilename.Text = ""
            End Try


            chbCloudDropboxEnabled.Checked = c.Dropbox_enabled
            txbCloudDropboxFoldername.Text = c.Dropbox_foldername
            txbCloudDropboxFilename.Text = c.Dropbox_filename
            chbCloudDropboxOverwriteIfExists.Checked = c.Dropbox_OverwriteIfExists
            chbCloudDropboxRenameIfExist.Checked = c.Dropbox_NewVersionIfExists

            Try

                ' The token is stored Base64-encoded and AES-encrypted. The key is the SHA-256
                ' hash of the UTF-8 bytes of a fixed passphrase, giving 32 bytes, and the
                ' decrypted bytes are read back as UTF-8. Bad Base64 raises a FormatException and
                ' the catch blanks the box; an empty value shows an empty box.
                If c.Dropbox_AccessToken <> "" Then
                    Dim xBytes As Byte() = Convert.FromBase64String(c.Dropbox_AccessToken)
                    Dim enc_2 As Byte()
                    Dim aesenc_2 As Byte()
                    enc_2 = Encoding.UTF8.GetBytes("<CLOUD_KEY_PASSPHRASE>")
                    enc_2 = SHA256.Create.ComputeHash(enc_2)
                    aesenc_2 = pelvozo.encryption.encryption.AES_Decrypt(xBytes, enc_2)
                    txbCloudDropboxAccessToken.Text = System.Text.Encoding.UTF8.GetString(aesenc_2)
                Else
                    txbCloudDropboxAccessToken.Text = ""
                End If
            Catch ex As Exception
                txbCloudDropboxAccessToken.Text = ""
            End Try

            chbAttachMetadataFileToPDF.Checked = c.AttachMetadataFileToPDF

            chbCloudFtpActiv.Checked = c.Ftp_enabled
            txbCloudFtpServerAddress.Text = c.Ftp_ServerAddress

            ' The saved base folder is added as a list item before it is set as Text, so the combo
            ' can show it as an entry; an empty value leaves the combo untouched.
            If c.Ftp_Basefolder <> "" Then
                ddlCloudFtpBasefolder.Items.Add(c.Ftp_Basefolder)
                ddlCloudFtpBasefolder.Text = c.Ftp_Basefolder
            End If

            txbCloudFtpFoldername.Text = c.Ftp_foldername
            txbCloudFtpFilename.Text = c.Ftp_filename
            chbCloudFtpOverwriteIfExists.Checked = c.Ftp_OverwriteIfExists
            chbCloudFtpRenameIfExist.Checked = c.Ftp_NewVersionIfExists
            txbCloudFtpUsername.Text = c.Ftp_username

            Try
                ' Same decoding and passphrase as the access token; any failure blanks the
                ' password box.
                If c.Ftp_userpass <> "" Then
                    Dim xBytes As Byte() = Convert.FromBase64String(c.Ftp_userpass)
                    Dim enc_2 As Byte()
                    Dim aesenc_2 As Byte()
                    enc_2 = Encoding.UTF8.GetBytes("<CLOUD_KEY_PASSPHRASE>")
                    enc_2 = SHA256.Create.ComputeHash(enc_2)
                    aesenc_2 = pelvozo.encryption.encryption.AES_Decrypt(xBytes, enc_2)
                    txbCloudFtpPassword.Text = System.Text.Encoding.UTF8.GetString(aesenc_2)
                Else
                    txbCloudFtpPassword.Text = ""
                End If
            Catch ex As Exception
                txbCloudFtpPassword.Text = ""
            End Try

            chbCloudDeleteFileAfterProcess.Checked = c.CloudDeleteFileAfterProcess

            chbBlankPageSplitting.Checked = c.BlankPageSplitting

            chbDeletePagesWithSpecificText.Checked = c.DeletePagesWithSpecificText
            txbDeletePagesWithSpecificTextRegEx1.Text = c.DeletePagesWithSpecificTextRegEx1
            txbDeletePagesWithSpecificTextRegEx2.Text = c.DeletePagesWithSpecificTextRegEx2
            txbDeletePagesWithSpecificTextRegEx3.Text = c.DeletePagesWithSpecificTextRegEx3
            txbDeletePagesWithSpecificTextRegEx1G.Text = c.DeletePagesWithSpecificTextRegEx1G
            txbDeletePagesWithSpecificTextRegEx2G.Text = c.DeletePagesWithSpecificTextRegEx2G
            txbDeletePagesWithSpecificTextRegEx3G.Text = c.DeletePagesWithSpecificTextRegEx3G

            chbPicFXEdgeEnhance.Checked = c.PicFXEdgeEnhance
            chbPDFUseMRCCompression.Checked = c.mrcCompression
            chbGetAlsoBodyOfEmail.Checked = c.GetAlsoBodyOfEmail
            ddlLoggedInUserFromVar.Text = c.LoggedInUserFromVar

            chbIpaDesktopClient_activ.Checked = c.oneQ_active
            txbIpaDesktopClient_ProcessName.Text = c.oneQ_ProcessName

            chbEmailSaveAttachmentsInSeperateFolder.Checked = c.EmailSaveAttachmentsInSeperateFolder
            txbEmailSaveAttachmentsInSeperateFolderName.Text = c.EmailSaveAttachmentsInSeperateFolderName

            chbInputMoveFileAfterProcess.Checked = c.InputMoveFileAfterProcess
            txbInputMoveFileAfterProcessFoldername.Text = c.InputMoveFileAfterProcessName

            txbFileFormatNotConvertableEmail.Text = c.FileFormatNotConvertableEmail
            txbFileFormatNotConvertableFolder.Text = c.FileFormatNotConvertableFolder
            chbFileFormatNotConvertableAlwaysMail.Checked = c.FileFormatNotConvertableAlwaysMail
            chbAttachMailbodyToFile.Checked = c.AttachMailbodyToFile
            chbChangeFolderOwner.Checked = c.ChangeFolderOwner

            chbBC7IsJobSplitter.Checked = c.BC7IsJobSplitter
            txbBC7IsJobSplitterValue.Text = c.BC7IsJobSplitterValue

            txbEmailImapMoveToFolder.Text = c.EmailImapMoveToFolder

            chbXeroxEmbActive.Checked = c.XeroxEmbActive
            txbXeroxEmbProcessname.Text = c.XeroxEmbProcessname
            txbXeroxEmbDescription.Text = c.XeroxEmbDescription
            ddlXeroxEmbAuflösung.Text = c.XeroxEmbAuflösung
            ddlXeroxEmbAusgabefarbe.Text = c.XeroxEmbAusgabefarbe
            ddlXeroxEmbOutputformat.Text = c.XeroxEmbAusgabeformat
            ddlXeroxEmbVorlagenaufdruck.Text = c.XeroxEmbVorlagenaufdruck
            ddlXeroxEmbVorlagenformat.Text = c.XeroxEmbVorlagenformat
            ddlXeroxEmbXst.Text = c.XeroxEmbXst

            chbDAenabled.Checked = c.DAenabled
            Try

                ' With the document store disabled, its dropdowns and metadata panel are emptied,
                ' yet the DATags parsing below still runs and can refill them.
                If chbDAenabled.Checked = False Then
                    ddlDocStoreDoctype.Items.Clear()
                    ddlDocStoreRoom.Items.Clear()
                    ddlDocStoreBox.Items.Clear()
                    pnlIpaMetadata.Controls.Clear()

                End If

                ' DATags may carry a metadata tail after "|||", escaped in the pattern because |
                ' is a regex operator. "12~3~7|||Project^X1~Amount^12~" gives test(0) = "12~3~7"
                ' and test(1) = "Project^X1~Amount^12~", and test(0) split on "~" becomes
                ' {"12","3","7"}.
                Dim test() As String = Regex.Split(c.DATags, "\|\|\|")
                ' Without "|||" the single part is split on "~" when it contains "^~", or on ","
                ' when it contains "~" but not "^~"; any other text leaves _var Nothing.
                If test.Count = 1 Then
                    If c.DATags.Contains("^~") Then
                        _var = c.DATags.Split("~")
                    ElseIf c.DATags.Contains("~") AndAlso Not c.DATags.Contains("^~") Then
                        _var = c.DATags.Split(",")
                    End If
                Else
                    _var = test(0).Split("~")
                End If

                ' Only exactly three parts, read as doc type, room and box, continue; any other
                ' count skips the whole lookup and leaves the dropdowns as they were.
                If Not IsNothing(_var) AndAlso _var.Length = 3 Then

                    ' When no username is filled in yet, username and password are asked for by
                    ' InputBox before the API is contacted.
                    If txbDocstoreUsername.Text = "" Then
                        txbDocstoreUsername.Text = InputBox("IPA-Username")
                        txbDocstorePassword.Text = InputBox("Password")

                    End If

                    ' A failed login only shows a message; the lookups below still run, and if one
                    ' throws, the surrounding catch ends this section.
                    If Not _ipaApi.Authenticate(txbDocstoreUsername.Text, txbDocstorePassword.Text) Then
                        MsgBox("Anmeldung nicht erfolgreich")
                    End If

                    Dim _docTypeId As Integer = -1

                    ' A part containing "id" or "doctypeID" is added and shown as written.
                    ' Otherwise every doc type name is listed, the one whose ID equals the part is
                    ' selected and its ID kept in _docTypeId for the metadata lookup; with no
                    ' match it stays -1.
                    If _var(0).Contains("id") Or _var(0).Contains("doctypeID") Then
                        ddlDocStoreDoctype.Items.Add(_var(0))
                        ddlDocStoreDoctype.Text = _var(0)
                    Else
                        Dim _docTypeList As List(Of DocTypeObject) = _ipaApi.GetDocTypes()
                        For Each doc In _docTypeList
                            ddlDocStoreDoctype.Items.Add(doc.Name)
                            If doc.ID = _var(0) Then
                                ddlDocStoreDoctype.Text = doc.Name
                                _docTypeId = doc.ID
                            End If
                        Next
                    End If

                    ' Rooms work the same way, except one GetRoomInfo call is made per room ID to
                    ' get its name, and the loop continues after a match so every room is listed.
                    If _var(1).Contains("id") Or _var(1).Contains("roomID") Then
                        ddlDocStoreRoom.Items.Add(_var(1))
                        ddlDocStoreRoom.Text = _var(1)
                    Else
                        Dim _roomlist As List(Of Integer) = _ipaApi.GetAllRoomsOfAccount()
                        For Each Room In _roomlist
                            Dim _roomObject As RoomObject = _ipaApi.GetRoomInfo(Room)
                            ddlDocStoreRoom.Items.Add(_roomObject.roomname)
                            If _roomObject.ID = _var(1) Then
                                ddlDocStoreRoom.Text = _roomObject.roomname

                            End If
                        Next
                    End If

                    ' Boxes are fetched like rooms, but the loop exits on the first match, so
                    ' names after the matching box are not added. A box part of -1 clears the
                    ' selection and stops after the first box.
                    If _var(2).Contains("id") Or _var(2).Contains("boxID") Then
                        ddlDocStoreBox.Items.Add(_var(2))
                        ddlDocStoreBox.Text = _var(2)
                    Else
                        Dim _boxList As List(Of Integer) = _ipaApi.GetAllBoxesOfAccount()
                        For Each bo In _boxList
                            Dim _box As BoxObject = _ipaApi.GetBoxInfo(bo)
                            ddlDocStoreBox.Items.Add(_box.boxname)
                            If _var(2) = -1 Then
                                ddlDocStoreBox.Text = ""
                                Exit For
                            ElseIf _box.ID = _var(2) Then
                                ddlDocStoreBox.Text = _box.boxname
                                Exit For
                            End If
                        Next
                    End If
                    ' The panel is rebuilt from scratch on each load; AutoScroll lets a long
                    ' metadata text box scroll.
                    pnlIpaMetadata.Controls.Clear()
                    pnlIpaMetadata.AutoScroll = True
                    ' When the doc type part is "Auto-Indexing", no metadata box is added and the
                    ' panel stays empty.
                    If _var(0).ToString <> "Auto-Indexing" Then
                        If test.Count > 1 Then
                            If Not String.IsNullOrEmpty(test(1)) Then
                                Dim _textBox As New TextBox
                                _textBox.Dock = DockStyle.Fill
                                _textBox.Multiline = True
                                ' The last character, the trailing "~", is dropped before
                                ' splitting, so "Project^X1~Amount^12~" yields the pairs
                                ' "Project^X1" and "Amount^12".
                                test(1) = test(1).Substring(0, test(1).Length - 1)
                                Dim metaDateStrings() As String = test(1).Split("~")
                                ' Anzeigesprache "GER" picks the German heading; every other value
                                ' gets the English one.
                                Select Case Anzeigesprache
                                    Case Is = "GER"
                                        _textBox.Text &= "Verarbeitung der HP Barcodesheets" & vbCrLf
                                    Case Is <> "GER"
                                        _textBox.Text &= "HP Barcodesheet Processing" & vbCrLf
                                End Select

                                ' Each pair is "name^value" and is written as "name: value" only
                                ' when the name equals a metadata field of the selected doc type;
                                ' unmatched names are dropped, and a pair without "^" gives "name:
                                ' " with no value. The metadata list is requested again for every
                                ' pair.
                                For Each varString As String In metaDateStrings
                                    If Not String.IsNullOrEmpty(varString) Then
                                        Dim metaDateStringPair As String() = varString.Split("^")
                                        ' _docTypeId is still -1 when the doc type came as written
                                        ' text or had no match, and the lookup is then made with
                                        ' -1.
                                        For Each item In _ipaApi.GetAllMetadataFromDoctype(_docTypeId).ResultObjectList
                                            If item.name = metaDateStringPair(0) Then
                                                If metaDateStringPair.Count > 1 Then
                                                    _textBox.Text += item.name & ": " & metaDateStringPair(1) & vbCrLf
                                                Else
                                                    _textBox.Text += item.name & ": " & vbCrLf

                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                                pnlIpaMetadata.Controls.Add(_textBox)
                            End If
                        Else
                            pnlIpaMetadata.Controls.Clear()
                        End If
                    End If
                End If

            Catch ex As Exception
            End Try

            chbScaleImageEnabled.Checked = c.ScaleImageEnabled
            txbScaleImageWidthThreshold.Text = c.ScaleImageWidthThreshold
            txbScaleImageHeightThreshold.Text = c.ScaleImageHeightThreshold

            txbScaleImageWidthTarget.Text = c.ScaleImageWidthTarget
            txbScaleImageHeightTarget.Text = c.ScaleImageHeightTarget

            ddlScaleImageInterpolation.Text = c.ScaleImageInterpolation
            txbScaleImageResolution.Text = c.ScaleImageResolution
            ' These two controls were already filled from oneQ_active and oneQ_ProcessName; these
            ' later assignments replace those values, so the template-manager properties are what
            ' the form shows.
            chbIpaDesktopClient_activ.Checked = c.TemplateManagerNutzen
            txbIpaDesktopClient_ProcessName.Text = c.TemplateManagerTemplateDB
            chbJustMoveInputfileToOutputfolder.Checked = c.JustMoveInputfileToOutputfolder
            chbPdfAdvancedImageCompressionColorDetection.Checked = c.PdfAdvancedImageCompressionColorDetection

            chbCloudWebdavEnabled.Checked = c.Webdav_enabled
            txbCloudWebdavUrl.Text = c.Webdav_Url
            txbCloudWebdavPort.Text = c.Webdav_Port
            txbCloudWebdavUsername.Text = c.Webdav_username
            Try
                ' Decoded like the cloud secrets but with the other passphrase; on failure the
                ' empty catch leaves the box unchanged rather than blank.
                If c.Webdav_password <> "" Then
                    Dim xBytes As Byte() = Convert.FromBase64String(c.Webdav_password)
                    Dim enc_2 As Byte()
                    Dim aesenc_2 As Byte()
                    enc_2 = Encoding.UTF8.GetBytes("<METADATA_KEY_PASSPHRASE>")
                    enc_2 = SHA256.Create.ComputeHash(enc_2)
                    aesenc_2 = pelvozo.encryption.encryption.AES_Decrypt(xBytes, enc_2)
                    txbCloudWebdavPassword.Text = System.Text.Encoding.UTF8.GetString(aesenc_2)
                Else
                    txbCloudWebdavPassword.Text = ""
                End If
            Catch ex As Exception

            End Try

            chbPdfEncryptionEnabled.Checked = c.PdfEncryptionEnabled
            Try
                ' Both fields are reset first so a value that fails to decrypt shows as empty.
                ' Since both decryptions share one Try, a failure on the user password also skips
                ' the owner password, while a failure on the owner password keeps the user
                ' password already decrypted.
                PdfEncryptionUserpass = ""
                PdfEncryptionOwnerPass = ""

                If c.PdfEncryptionUserpass <> "" Then
                    Dim xBytes As Byte() = Convert.FromBase64String(c.PdfEncryptionUserpass)
                    Dim enc_2 As Byte()
                    Dim aesenc_2 As Byte()
                    enc_2 = Encoding.UTF8.GetBytes("<METADATA_KEY_PASSPHRASE>")
                    enc_2 = SHA256.Create.ComputeHash(enc_2)
                    aesenc_2 = pelvozo.encryption.encryption.AES_Decrypt(xBytes, enc_2)
                    PdfEncryptionUserpass = System.Text.Encoding.UTF8.GetString(aesenc_2)
                End If

                ' The owner password is decrypted with the cloud passphrase, while the user
                ' password above uses the metadata one.
                If c.PdfEncryptionOwnerPass <> "" Then
                    Dim xBytes As Byte() = Convert.FromBase64String(c.PdfEncryptionOwnerPass)
                    Dim enc_2 As Byte()
                    Dim aesenc_2 As Byte()
                    enc_2 = Encoding.UTF8.GetBytes("<CLOUD_KEY_PASSPHRASE>")
                    enc_2 = SHA256.Create.ComputeHash(enc_2)
                    aesenc_2 = pelvozo.encryption.encryption.AES_Decrypt(xBytes, enc_2)
                    PdfEncryptionOwnerPass = System.Text.Encoding.UTF8.GetString(aesenc_2)
                End If

            Catch ex As Exception

            End Try
            txbPdfEncryptionUserPass.Text = PdfEncryptionUserpass
            txbPdfEncryptionOwnerPass.Text = PdfEncryptionOwnerPass
            chbPdfEncryptionCanPrint.Checked = c.PdfEncryptionCanPrint
            chbPdfEncryptionCanCopy.Checked = c.PdfEncryptionCanCopy
            chbPdfEncryptionCanModify.Checked = c.PdfEncryptionCanModify
            chbPdfEncryptionCanAddNotes.Checked = c.PdfEncryptionCanAddNotes
            chbPdfEncryptionCanFillFields.Checked = c.PdfEncryptionCanFillFields
            chbPdfEncryptionCanCopyAccess.Checked = c.PdfEncryptionCanCopyAccess
            chbPdfEncryptionCanAssemble.Checked = c.PdfEncryptionCanAssemble
            chbPdfEncryptionCanPrintFull.Checked = c.PdfEncryptionCanPrintFull
            ddlTifCompression.Text = c.tifCompression

            'Versionsupdate fur die Mailattachments 22.09.23
            chbAddMetafileToEmailAsAttachment.Checked = c.AddMetafileToEmailAsAttachment
            'Versionsupdate für die Mailtexte 05.10.2023
            If c.MetafileText.Contains(Chr(92) & "r") AndAlso Not c.MetafileText.Contains(Chr(92) & "n") Then
                ' Chr(92) is a backslash, so this tests for the two literal characters "\r". Text
                ' with "\r" markers and no "\n" markers has each marker turned into a real line
                ' break, e.g. "Dear\rThanks" shows on two lines; text with "\n" markers, or with
                ' none, is shown as stored.
                txbMetafileText.Text = c.MetafileText.Replace(Chr(92) & "r", vbCrLf)
            Else
                txbMetafileText.Text = c.MetafileText
            End If
            'Versionsupdate für die Mailtexte 05.10.2023
            If c.EmailBody.Contains(Chr(92) & "r") AndAlso Not c.EmailBody.Contains(Chr(92) & "n") Then
                ' The email body follows the same marker rule as the metafile text.
                txbEmailBody.Text = c.EmailBody.Replace(Chr(92) & "r", vbCrLf)
            Else
                txbEmailBody.Text = c.EmailBody
            End If

            'Versionsupdate 7.1
            txbEmailSaveAttachmentsInSeperateFolderName.Text = c._folder
            txbUser.Text = c._username
            ' The mail password goes through an AES_Decrypt that takes a string key, not the
            ' SHA-256 byte-key routine used for the cloud secrets.
            txbPass.Text = AES_Decrypt(c._password, "<MAIL_PASSWORD_KEY>")
            chbSSL.Checked = c._ssl
            txbMailServer.Text = c._server
            ddlServertyp.SelectedItem = c._emailtyp
            txbCheckMailEveryXSeconds.Text = c._waittime
            ' An empty polling interval falls back to "10" so the box is never left blank.
            If String.IsNullOrEmpty(txbCheckMailEveryXSeconds.Text) Then
                txbCheckMailEveryXSeconds.Text = "10"
            End If
            chbDeleteMailAfterProcess.Checked = c._deletemail
            ' This overwrites the value just taken from _folder, so
            ' EmailSaveAttachmentsInSeperateFolderName decides the folder name shown.
            txbEmailSaveAttachmentsInSeperateFolderName.Text = c.EmailSaveAttachmentsInSeperateFolderName

            ' Not wrapped in its own Try: if this call fails, the outer catch ends the load and
            ' every later section, including the OMR variables and the data exchanger list, keeps
            ' the previous configuration's values.
            Dim allAdditionalEmaisls As List(Of Email_AltObject) = _ipaApi.GetAllEmailByConfID(c.ID)

            If allAdditionalEmaisls.Count > 0 Then
                ' Only the first returned record's Config is used; it is untyped JSON read key by
                ' key.
                Dim obj2 As Object = JsonConvert.DeserializeObject(allAdditionalEmaisls(0).Config)
                If Not IsNothing(obj2) Then
                    chbEmailExtFilter_activ.Checked = obj2("extFilter")
                    txbEmailExtFilter_AllowedFormats.Text = obj2("allowedFormats")
                    txbEmailExtFilter_WhitelistFormats.Text = obj2("whitelistFormats")
                    chbEmailExtFilter_SendRefusedBackToSender.Checked = obj2("sendRefusedBack")
                    txbEmailExtFilter_ListOfProblematicSenders.Text = obj2("problematicSender")
                    txbEmailExtFilter_SendBackInCaseProblematicSender.Text = obj2("sendBackCausesenderIsProblematic")
                    txbEmailExtFilter_AddEmailsForRefused.Text = obj2("addRefusedEmails")
                    txbEmailExtFilter_RefusedSubject.Text = obj2("refusedSubject")
                    txbEmailExtFilter_RefusedBody.Text = obj2("refusedBody")
                    txbEmailExtFilter_MinNoAttachments.Text = obj2("minNoAttachments")
                    txbEmailExtFilter_MaxNoAttachments.Text = obj2("maxNoAttachments")
                    txbGetEmailsInProcessO365OAuthClientId.Text = obj2("msOAuthClientId")
                    txbGetEmailsInProcessO365OAuthToken.Text = obj2("msOAuthToken")
                    chbEmailDownloadEmlMsg.Checked = obj2("DownloadAsEml")
                    Try
                        ' The IMAP folder is added as a list item before being selected, inside
                        ' its own Try so a failure here skips nothing else.
                        ddlGetEmailsInProcessSelectedImapFolder.Items.Add(obj2("SelectedImapFolder"))
                        ddlGetEmailsInProcessSelectedImapFolder.Text = obj2("SelectedImapFolder")
                    Catch ex As Exception

                    End Try

                End If
            Else
                ' Without any email record the extended-filter controls are reset to empty
                ' defaults instead of keeping the previous configuration's values.
                chbEmailExtFilter_activ.Checked = False
                txbEmailExtFilter_AllowedFormats.Text = ""
                txbEmailExtFilter_WhitelistFormats.Text = ""
                chbEmailExtFilter_SendRefusedBackToSender.Checked = False
                txbEmailExtFilter_ListOfProblematicSenders.Text = ""
                txbEmailExtFilter_SendBackInCaseProblematicSender.Text = ""
                txbEmailExtFilter_AddEmailsForRefused.Text = ""
                txbEmailExtFilter_RefusedSubject.Text = ""
                txbEmailExtFilter_RefusedBody.Text = ""
                txbEmailExtFilter_MinNoAttachments.Text = ""
                txbEmailExtFilter_MaxNoAttachments.Text = ""
                txbGetEmailsInProcessO365OAuthClientId.Text = ""
                txbGetEmailsInProcessO365OAuthToken.Text = ""
                chbEmailDownloadEmlMsg.Checked = False
                Try
                    ddlGetEmailsInProcessSelectedImapFolder.Items.Clear()
                    ddlGetEmailsInProcessSelectedImapFolder.Text = String.Empty
                Catch ex As Exception

                End Try

            End If

            chbSAPExportfileANSI.Checked = c.SAPExportfileANSI
            chbReadDatamatrixOnLastPage.Checked = c.ReadDatamatrixOnLastPage

            chbWriteMetaDateToPDF.Checked = c.WriteMetaDateToPDF
            txbLDAPHomeDirExchange.Text = c.LDAPHomeDirExchange

            chbTheTextInEmailBody.Checked = c.TheTextInEmailBody

            txbHelperBCConvert1bppTreshold.Text = c.HelperBCConvert1bppTreshold 'BC Konvert 1bpp Treshold

            chbDeleteOrgFilepathAfterProcess.Checked = c.DeleteOrgFilepathAfterProcess

            chbBC6IsJobSplitter.Checked = c.BC6IsJobSplitter
            txbBC6IsJobSplitterValue.Text = c.BC6IsJobSplitterValue

            chbBC5IsJobSplitter.Checked = c.BC5IsJobSplitter
            txbBC5IsJobSplitterValue.Text = c.BC5IsJobSplitterValue

            chbBC4IsJobSplitter.Checked = c.BC4IsJobSplitter
            txbBC4IsJobSplitterValue.Text = c.BC4IsJobSplitterValue

            chbBC3IsJobSplitter.Checked = c.BC3IsJobSplitter
            txbBC3IsJobSplitterValue.Text = c.BC3IsJobSplitterValue

            chbBC2IsJobSplitter.Checked = c.BC2IsJobSplitter
            txbBC2IsJobSplitterValue.Text = c.BC2IsJobSplitterValue

            chbBC1IsJobSplitter.Checked = c.BC1IsJobSplitter
            txbBC1IsJobSplitterValue.Text = c.BC1IsJobSplitterValue

            chbWriteXmlCopy.Checked = c.WriteXmlCopy
            chbNoSecondMetafileIfScanToExistingPDF.Checked = c.NoSecondMetafileIfScanToExistingPDF
            chbConvertXmlToPDF.Checked = c.ConvertXmlToPDF
            chbConvertXmlToPDFDeleteXml.Checked = c.ConvertXmlToPDFDeleteXml

            chbEmbeddFileInPdf.Checked = c.EmbeddFileInPdf
            txbEmbeddFileExtension.Text = c.EmbeddFileExtension
            chbEmbeddFileDeleteAfter.Checked = c.EmbeddFileDeleteAfter
            txbEmbeddFileEmbeddedFilename.Text = c.EmbeddFileEmbeddedFilename

            chbZUGFeRD.Checked = c.ZUGFeRD
            txbZUGFeRD_Profil.Text = c.ZUGFeRD_Profil
            If txbZUGFeRD_Profil.Text = "" Then
                c.ZUGFeRD_Profil = "Extended"
            End If

            ' toccoURL packs a flag and an address as "flag|address"; "True|server" ticks the box
            ' and puts "server" in the URL field. An empty first part clears all related fields, a
            ' first part that is neither "True" nor "False" (case-insensitive) makes
            ' Convert.ToBoolean throw into the outer catch, and with no "|" only the checkbox
            ' changes.
            Dim toccoUrlParts() As String = c.toccoURL.Split("|")
            If String.IsNullOrEmpty(toccoUrlParts(0)) Then
                chbToccoStoreInTocco.Checked = False
                txbToccoUrl.Text = ""
                txbToccoUser.Text = ""
                txbToccoApiKey.Text = ""
                txbToccoXBusinessHeader.Text = ""
                txbToccoInfoMail.Text = ""
                txbToccoResourcePk.Text = ""
            Else
                chbToccoStoreInTocco.Checked = Convert.ToBoolean(toccoUrlParts(0))
                If toccoUrlParts.Count > 1 Then
                    txbToccoUrl.Text = toccoUrlParts(1)
                    txbToccoUser.Text = c.toccoUser
                    txbToccoApiKey.Text = c.toccoAPIKey
                    txbToccoXBusinessHeader.Text = c.toccoXBusinessHeader
                    txbToccoInfoMail.Text = c.processInformationEmail
                    txbToccoResourcePk.Text = c.toccoResourcePK
                End If

            End If

            ' vitecUrl uses the same "flag|address" layout and the same rules.
            Dim vitecUrlParts() As String = c.vitecUrl.Split("|")
            If String.IsNullOrEmpty(vitecUrlParts(0)) Then
                chbVitecStoreInVitec.Checked = False
                txbVitecUrl.Text = ""
                txbVitecUser.Text = ""
                txbVitecPass.Text = ""
                chbVitecAdvertise.Checked = False
                txbVitecInfoMail.Text = ""
            Else
                chbVitecStoreInVitec.Checked = Convert.ToBoolean(vitecUrlParts(0))
                If vitecUrlParts.Count > 1 Then
                    txbVitecUrl.Text = vitecUrlParts(1)
                    txbVitecUser.Text = c.vitecUser
                    txbVitecPass.Text = c.vitecPassword
                    chbVitecAdvertise.Checked = c.vitecAdvertise
                    txbVitecInfoMail.Text = c.processInformationEmail
                End If
            End If

            ' The OMR definition is kept as JSON in FaxNumber and copied to OmrKonfig for the
            ' parsing below.
            OmrKonfig = c.FaxNumber

            Try
                ' varsOmr is rebuilt from scratch, and OMR entries are removed from all 23
                ' variable combos before new ones are added, so entries of the previous
                ' configuration never pile up.
                varsOmr.Clear()
                Dim allOmrCheckboxes As New List(Of ComboBox)
                allOmrCheckboxes.Add(ddlAddBarcodeStampVar)
                allOmrCheckboxes.Add(ddlESMVariables)
                allOmrCheckboxes.Add(ddlFileNameVariables)
                allOmrCheckboxes.Add(ddlMetaFileStoreVariables)
                allOmrCheckboxes.Add(ddlMetaFileTextVariables)
                allOmrCheckboxes.Add(ddlNewDataExchangerVariable)
                allOmrCheckboxes.Add(ddlPDFStichwoerterVariables)
                allOmrCheckboxes.Add(ddlPDFThemaVariables)
                allOmrCheckboxes.Add(ddlPDFTitelVariables)
                allOmrCheckboxes.Add(ddlPDFVerfasserVariables)
                allOmrCheckboxes.Add(ddlScanlogVariables)
                allOmrCheckboxes.Add(ddlStampVariables)
                allOmrCheckboxes.Add(ddlStorePathVariables)
                allOmrCheckboxes.Add(ddlVariablesEmailAn)
                allOmrCheckboxes.Add(ddlVariablesEmailBCC)
                allOmrCheckboxes.Add(ddlVariablesEmailBetreff)
                allOmrCheckboxes.Add(ddlVariablesEmailBody)
                allOmrCheckboxes.Add(ddlVariablesEmailCC)
                allOmrCheckboxes.Add(ddlVariablesEmailVon)
                allOmrCheckboxes.Add(ddlChangeFileOwner)
                allOmrCheckboxes.Add(ddlDocStoreRoom)
                allOmrCheckboxes.Add(ddlDocStoreDoctype)
                allOmrCheckboxes.Add(ddlDocStoreBox)
                For Each col As ComboBox In allOmrCheckboxes
                    Dim moreOCRvalues As Boolean = True
                    ' Removing an item inside the For would shift the indexes being walked, so
                    ' after each removal Continue Do restarts the scan at index 0; the Do ends
                    ' only when a full scan finds no item starting with "OMR". For
                    ' {"OMRa]","X","OMRb]"} it takes three scans.
                    Do While moreOCRvalues
                        For lineNumberCombobox = 0 To col.Items.Count - 1
                            Dim lineOfCombo As String = col.Items(lineNumberCombobox).ToString
                            If lineOfCombo.StartsWith("OMR") Then
                                col.Items.Remove(lineOfCombo)
                                Continue Do
                            End If
                        Next
                        moreOCRvalues = False
                    Loop
                Next
                ' OmrKonfig is read as a JSON array of objects with a varName key; a varName of
                ' "Total" becomes "OMRTotal]" in varsOmr and in every combo. If parsing fails, the
                ' catch leaves the combos with their old OMR entries already removed.
                Dim jOmrTextAreas = JsonConvert.DeserializeObject(OmrKonfig)
                If Not IsNothing(jOmrTextAreas) Then
                    For Each item In jOmrTextAreas
                        Dim objOmr As String = item("varName")
                        varsOmr.Add("OMR" & objOmr & "]")
                        For Each col As ComboBox In allOmrCheckboxes
                            col.Items.Add("OMR" & objOmr & "]")
                        Next
                    Next
                End If
            Catch ex As Exception

            End Try

            txbOmrCsvFilePath.Text = c.FaxIP

            'OneDrive Konfiguration
            Try
                Dim _oneDriveObject As New oneDriveObject
                If Not IsNothing(c.OneDriveJSON) AndAlso Not String.IsNullOrEmpty(c.OneDriveJSON) Then
                    ' Values are read with Item, which throws for a missing key; the empty catch
                    ' then leaves that field and every later OneDrive field as they were, without
                    ' the blanking the other cloud sections do.
                    Dim _oneDriveDictionary As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.OneDriveJSON)
                    If Not IsNothing(_oneDriveDictionary) Then
                        chbOneDriveActive.Checked = _oneDriveDictionary.Item("oneDriveActive")
                        txbOneDriveClientID.Text = _oneDriveDictionary.Item("oneDriveClientID")
                        txbOneDriveSecretValue.Text = _oneDriveDictionary.Item("oneDriveSecretValue")
                        txbOneDriveMsGraphAzureAdJson.Text = _oneDriveDictionary.Item("oneDriveMsGraphAzureAdJson")
                        ' An empty Azure AD JSON, or one still holding the "XXXXXXXX" marker,
                        ' turns the box red; any other content turns it green. Back and fore
                        ' colour are set alike.
                        If String.IsNullOrEmpty(txbOneDriveMsGraphAzureAdJson.Text) Or txbOneDriveMsGraphAzureAdJson.Text.Contains("XXXXXXXX") Then
                            txbOneDriveMsGraphAzureAdJson.BackColor = Color.Red
                            txbOneDriveMsGraphAzureAdJson.ForeColor = Color.Red
                        Else
                            txbOneDriveMsGraphAzureAdJson.BackColor = Color.Green
                            txbOneDriveMsGraphAzureAdJson.ForeColor = Color.Green
                        End If
                        txbOneDrivePath.Text = _oneDriveDictionary.Item("oneDrivePath")

                    End If
                Else
                    chbOneDriveActive.Checked = False
                    txbOneDriveClientID.Text = ""
                    txbOneDriveSecretValue.Text = ""
                    txbOneDriveMsGraphAzureAdJson.Text = ""
                    txbOneDriveMsGraphAzureAdJson.BackColor = Color.Red
                    txbOneDriveMsGraphAzureAdJson.ForeColor = Color.Red
                    txbOneDrivePath.Text = ""

                End If

            Catch ex As Exception

            End Try

            'e.Gecko
            Try
                Dim _eGeckoObject As New eGeckoObject
                ' eGeckoConfig is a JSON object read key by key; a missing key or invalid JSON
                ' jumps to the catch, which blanks the whole section.
                If Not IsNothing(c.eGeckoConfig) AndAlso Not String.IsNullOrEmpty(c.eGeckoConfig) Then
                    Dim _eGeckoDictionary As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.eGeckoConfig)
                    If Not IsNothing(_eGeckoDictionary) Then
                        chbEGeckoStoreInEGecko.Checked = _eGeckoDictionary.Item("eGeckoActiv")
                        txbEGeckoUri.Text = _eGeckoDictionary.Item("eGeckoUri")
                        txbEGeckoUsername.Text = _eGeckoDictionary.Item("eGeckoUsername")
                        txbEGeckoPassword.Text = _eGeckoDictionary.Item("eGeckoPassword")
                        txbEGeckoOrganisationunit.Text = _eGeckoDictionary.Item("eGeckoOrganisationunit")
                    End If
                Else
                    chbEGeckoStoreInEGecko.Checked = False
                    txbEGeckoUri.Text = ""
                    txbEGeckoUsername.Text = ""
                    txbEGeckoPassword.Text = ""
                    txbEGeckoOrganisationunit.Text = ""
                End If
            Catch ex As Exception
                chbEGeckoStoreInEGecko.Checked = False
                txbEGeckoUri.Text = ""
                txbEGeckoUsername.Text = ""
                txbEGeckoPassword.Text = ""
                txbEGeckoOrganisationunit.Text = ""
            End Try

            'Efalia
            Try
                Dim eFalia As New EfaliaObject
                ' Same pattern as the section above; the API key goes into efaliaApiKey rather
                ' than a visible control and is blanked together with the other fields.
                If Not IsNothing(c.EfaliaConfig) AndAlso Not String.IsNullOrEmpty(c.EfaliaConfig) Then
                    Dim _efaliaDictionary As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.EfaliaConfig)
                    If Not IsNothing(_efaliaDictionary) Then
                        chbEfaliaActive.Checked = _efaliaDictionary.Item("efaliaActiv")
                        txbEfaliaUri.Text = _efaliaDictionary.Item("efaliaUri")
                        txbEfaliaUser.Text = _efaliaDictionary.Item("efaliaUser")
                        txbEfaliaPass.Text = _efaliaDictionary.Item("efaliaPass")
                        txbEfaliaBanetteId.Text = _efaliaDictionary.Item("efaliaBanetteId")
                        txbEfaliaGabaritId.Text = _efaliaDictionary.Item("efaliaGabaritId")
                        efaliaApiKey = _efaliaDictionary.Item("efaliaApiKey")
                    End If
                Else
                    chbEfaliaActive.Checked = False
                    txbEfaliaUri.Text = ""
                    txbEfaliaUser.Text = ""
                    txbEfaliaPass.Text = ""
                    txbEfaliaBanetteId.Text = ""
                    txbEfaliaGabaritId.Text = ""
                    efaliaApiKey = ""
                End If
            Catch ex As Exception
                chbEfaliaActive.Checked = False
                txbEfaliaUri.Text = ""
                txbEfaliaUser.Text = ""
                txbEfaliaPass.Text = ""
                txbEfaliaBanetteId.Text = ""
                txbEfaliaGabaritId.Text = ""
                efaliaApiKey = ""
            End Try

            Try
                If Not IsNothing(c.chatGPT_prompt) AndAlso Not String.IsNullOrEmpty(c.chatGPT_prompt) Then
                    ' The prompt is stored Base64-encoded; after decoding, ExtractChatGptVariables
                    ' refills chatGptVars from it. Having any prompt ticks the privacy box and
                    ' enables the prompt and temperature fields.
                    txbChatGptPrompt.Text = ConvertFromBase64(c.chatGPT_prompt)
                    If Not String.IsNullOrEmpty(txbChatGptPrompt.Text) Then
                        chatGptVars = ExtractChatGptVariables(txbChatGptPrompt.Text)
                    End If
                    chbChatGptAcceptPrivacy.Checked = True
                    txbChatGptPrompt.Enabled = True
                    txbChatGptTemperature.Enabled = True

                    ' An empty temperature defaults to "1.0".
                    If String.IsNullOrEmpty(c.chatGPT_temperature) Then
                        txbChatGptTemperature.Text = "1.0"
                    Else
                        txbChatGptTemperature.Text = c.chatGPT_temperature
                    End If

                    ' chatGPT_WordLimit selects the task: above 0 is a summary with that limit,
                    ' exactly -1 is an instruction task with the "Dall-E2" model, and 0 or any
                    ' other negative value is a summary with an empty limit field. For 250 the
                    ' limit shows "250", the task "Zusammenfassung" and the model comes from
                    ' chatGPT_KiModell.
                    If c.chatGPT_WordLimit > 0 Then
                        txbChatGptWordLimit.Text = c.chatGPT_WordLimit
                        ddlChatGptKIAufgabe.SelectedItem = "Zusammenfassung"
                        ddlChatGptKiModell.Text = c.chatGPT_KiModell
                    ElseIf c.chatGPT_WordLimit = -1 Then
                        ddlChatGptKIAufgabe.SelectedItem = "Anweisung"
                        ddlChatGptKiModell.SelectedItem = "Dall-E2"
                    Else
                        txbChatGptWordLimit.Text = ""
                        ddlChatGptKIAufgabe.SelectedItem = "Zusammenfassung"
                        ddlChatGptKiModell.Text = c.chatGPT_KiModell
                    End If

                Else
                    ' Without a prompt the AI section is reset to its defaults and its inputs are
                    ' disabled.
                    txbChatGptPrompt.Text = ""
                    chbChatGptAcceptPrivacy.Checked = False
                    txbChatGptPrompt.Enabled = False
                    txbChatGptTemperature.Enabled = False
                    txbChatGptTemperature.Text = "1.0"
                    txbChatGptWordLimit.Text = ""
                    ddlChatGptKiModell.Text = "Text-Davinci-003"
                    ddlChatGptKIAufgabe.SelectedItem = "Zusammenfassung"


                End If

            Catch ex As Exception
                ' A failure, e.g. while decoding, resets only the prompt, model and task; the
                ' privacy box, enabled state and temperature keep whatever was set before the
                ' exception.
                txbChatGptPrompt.Text = ""
                ddlChatGptKiModell.Text = "Text-Davinci-003"
                ddlChatGptKIAufgabe.SelectedItem = "Zusammenfassung"
            End Try

            'ChatGPT AI Batch start
            Try
                Dim chatGptBatchObject As New ChatGptBatchObject
                ' chatGptBatchJSON is read key by key; a missing key or bad JSON blanks the batch
                ' section in the catch.
                If Not IsNothing(c.chatGptBatchJSON) AndAlso Not String.IsNullOrEmpty(c.chatGptBatchJSON) Then
                    Dim _docBatchDictionary As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(c.chatGptBatchJSON)
                    If Not IsNothing(_docBatchDictionary) Then
                        chbAiBatchEnabled.Checked = _docBatchDictionary.Item("BatchEnabled")
                        chbAiBatchSplit.Checked = _docBatchDictionary.Item("BatchSplitDocuments")
                        txbAiBatchStoreFolder.Text = _docBatchDictionary.Item("BatchStoreFolder")
                        txbAiBatchHoldVariables.Text = _docBatchDictionary.Item("BatchHoldVariables")
                        txbAiBatchAdditionalInfo.Text = _docBatchDictionary.Item("BatchAdditionalInfo")
                    End If
                Else
                    chbAiBatchEnabled.Checked = False
                    chbAiBatchSplit.Checked = False
                    txbAiBatchStoreFolder.Text = ""
                    txbAiBatchHoldVariables.Text = ""
                    txbAiBatchAdditionalInfo.Text = ""
                End If
            Catch ex As Exception
                chbAiBatchEnabled.Checked = False
                chbAiBatchSplit.Checked = False
                txbAiBatchStoreFolder.Text = ""
                txbAiBatchHoldVariables.Text = ""
                txbAiBatchAdditionalInfo.Text = ""
            End Try
            'ChatGPT AI Batch end

            chbFillAllBarcodesInDocument.Checked = c.GetAllBarcodes

            ' The ESM script uses the same "\r" marker rule as the mail texts.
            If c.ESMFile.Contains(Chr(92) & "r") AndAlso Not c.ESMFile.Contains(Chr(92) & "n") Then
                txbESMScript.Text = c.ESMFile.Replace(Chr(92) & "r", vbCrLf)
            Else
                txbESMScript.Text = c.ESMFile
            End If


            ' BeginUpdate suspends redrawing while the list is refilled; EndUpdate then redraws
            ' once and AutoResizeColumns fits the columns to the new content.
            lstDataExchanger.BeginUpdate()
            lstDataExchanger.Items.Clear()
            ' DataExchanger holds one entry per line with four ";"-separated columns; in
            ' "A;B;x\ny;D" the literal "\n" in the third column becomes a line-feed character.
            ' Empty lines are skipped, and a line with fewer than four columns throws into the
            ' outer catch and ends the load.
            If c.DataExchanger.Contains(Chr(92) & "r") AndAlso Not c.DataExchanger.Contains(Chr(92) & "n") Then
                Dim dataExchangerExtern() As String = Split(c.DataExchanger.Replace(Chr(92) & "r", vbCrLf), Environment.NewLine)
                For Each ZeileExchanger In dataExchangerExtern
                    If ZeileExchanger <> "" Then
                        Dim exchangerCol() As String = ZeileExchanger.Split(";")
                        AddListViewItem(exchangerCol(0), exchangerCol(1), exchangerCol(2).Replace(Chr(92) & "n", Chr(10)), exchangerCol(3))
                    End If
                Next
            Else
                ' Otherwise the stored text is split on Environment.NewLine as it stands.
                Dim dataExchangerExtern() As String = Split(c.DataExchanger, Environment.NewLine)
                For Each ZeileExchanger In dataExchangerExtern
                    If ZeileExchanger <> "" Then
                        Dim exchangerCol() As String = ZeileExchanger.Split(";")
                        AddListViewItem(exchangerCol(0), exchangerCol(1), exchangerCol(2).Replace(Chr(92) & "n", Chr(10)), exchangerCol(3))
                    End If
                Next
            End If
            lstDataExchanger.EndUpdate()
            lstDataExchanger.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

            DataGridView1.Rows.Clear()
            ' Each line of tm becomes one grid row split on tab characters, so "a<TAB>b" adds a
            ' row with cells "a" and "b"; lines equal to a lone "\r" marker are skipped. Rows are
            ' cleared first, so an empty tm leaves an empty grid.
            If c.tm <> "" Then
                If c.tm.Contains(Chr(92) & "r") AndAlso Not c.tm.Contains(Chr(92) & "n") Then
                    Dim tmLines() As String = c.tm.Replace(Chr(92) & "r", vbCrLf).Split(Environment.NewLine)

                    For x = 0 To tmLines.Count - 1
                        If tmLines(x) <> Chr(92) & "r" Then
                            Dim values = tmLines(x).Split(Chr(9))

                            DataGridView1.Rows.Add(values)
                        End If

                    Next
                Else
                    Dim tmLines() As String = c.tm.Split(Environment.NewLine)

                    For x = 0 To tmLines.Count - 1
                        If tmLines(x) <> Chr(92) & "r" Then
                            Dim values = tmLines(x).Split(Chr(9))

                            DataGridView1.Rows.Add(values)
                        End If

                    Next

                End If
            End If

            ' The label shows selectedConfiguration.ID rather than c.ID.
            txbLastFoundConfigFile.Text = "Letzte gefundene Konfig: " & selectedConfiguration.ID



            ' In this edition the loaded barcode settings are overridden last: splitting is
            ' switched on with value "RANr:", and both the splitter type and the BC1 type are
            ' chosen by FindString, which matches the start of an item case-insensitively and
            ' returns -1, clearing the selection, when "128UCCEAN" is not listed.
            If IsSelvoLioEdition Then
                chbBarcodeSplit.Checked = True
                lblBarcodesplit1.Visible = True
                txbBarcodeSplitValue.Text = "RANr:"
                txbBarcodeSplitValue.Visible = True
                ddlBarcodetypTrennen.SelectedIndex = ddlBarcodetypTrennen.FindString("128UCCEAN")
                chbBC1.Checked = True
                ddlBC1Typ.SelectedIndex = ddlBC1Typ.FindString("128UCCEAN")
            End If

        Catch ex As Exception

        End Try

    End Sub

End Class
