' Copies the program's current settings, held in form-level fields, into the admin form's controls
' so the stored configuration can be viewed and edited. The whole routine is a single one-way pass
' from fields to controls and writes nothing back. The root-folder controls and folder tree are
' only refreshed when the caller asks for it, so other settings can be reloaded without resetting
' the tree. A few controls are not plain copies: radio-button choices, paths split into parts, a
' size scaled for display and a combined "read nothing" state. Any exception is logged and ends
' the pass early.
Imports System.IO
Imports ipa_api.AfwAPI
Imports System.Security.Cryptography
Imports iniFileClass

Imports System.Net.Http

Imports System.ServiceProcess
Imports Mail
Imports pelvozo.VBode
Imports System.Drawing.Printing
Imports GdPicture14
Imports Newtonsoft.Json
Imports garnodex.DropboxClient
Imports garnodex.SharepointClient
Imports LicenseSpring

Imports System.Net.Mail
Imports zalratecrive
Imports pelvozo.Web
Imports Google.Apis.Drive.v3


Partial Public Class Form1
    Inherits Form



    ''' <summary>
    ''' IncludingRootFolder decides whether the root-folder textbox and the folder tree are rebuilt;
    ''' with False only the other settings are copied and the tree keeps whatever nodes it already
    ''' has.
    ''' </summary>
    Sub WriteSettingsFromMainConfigIni(IncludingRootFolder As Boolean)
        Try
            ' An empty FolderToWatch skips this block, so the root textbox, the subfolder checkbox
            ' visibility and the tree all keep their earlier state rather than being blanked.
            If IncludingRootFolder = True Then
                'Root Folders
                If Not FolderToWatch = "" Then
                    txbRootfolder.Text = FolderToWatch
                    ' The subfolder option is made visible only once a root folder is known.
                    ' Nothing here hides it again when FolderToWatch is empty.
                    chbWatchSubfolder.Visible = True

                    ' The tree is cleared before the root is added, so repeated calls leave
                    ' exactly one top-level node, the watched folder, rather than stacking
                    ' duplicates.
                    tvwFolder.Nodes.Clear()
                    tvwFolder.Nodes.Add(FolderToWatch)

                End If
            End If


            ' Drop-down lists here are set through SelectedItem with the stored value. The value
            ' is expected to match one of the list entries for it to appear as the selection.
            ddlLoglevel.SelectedItem = loglevel
            txbfileFilterOCR.Text = fileFilterOCR
            txbFilterFilename.Text = FilterFilename
            txbFilterPath.Text = FilterPath
            chbDeleteSource.Checked = DeleteSource
            chbBackup.Checked = CreateBackup
            txbBackup.Text = BackupPath
            chbOcrActive.Checked = ocrActive
            txbCharWhitelist.Text = MainOCRWithWhitelist
            chbWatchSubfolder.Checked = subfolders


            ' Numeric settings such as JPEG qualities and the scale factor are assigned straight
            ' to Text properties, which relies on Visual Basic's implicit conversion of the value
            ' to its string form.
            chbPackPDF.Checked = PackPDF
            chbQualAllBW.Checked = CONVERT_1BPP
            chbQualAllGray.Checked = CONVERT_8BPP
            txbQualColor.Text = JPEG_QUALITY_COLOUR
            txbQualGray.Text = JPEG_QUALITY_GRAY
            txbScaleFactor.Text = SCALE_FACTOR
            chbMakePDFA.Checked = MakePDFA
            chbPdfRotation.Checked = AutoRotate
            chbFixedPageRotation.Checked = pdfRotation
            ddlRotationDegrees.SelectedItem = pdfRotationDegree
            chbAddTextfield.Checked = AddTextfield
            txbTextfieldName.Text = TextFieldName
            txbTextfieldText.Text = TextfieldText
            txbTextfieldFontsize.Text = Fontsize
            txbTextfieldFontColor.Text = Fontcolor
            txbTextfieldBorderColor.Text = Bordercolor
            txbTextfieldBackgroundColor.Text = Backgroundcolor
            txbTextfieldDistanceLeft.Text = DistanceFromBottomLeftMM
            txbTextfieldDistanceBottom.Text = DistanceFromBottomTopMM
            txbTextfieldWidth.Text = TextFieldWidth
            txbTextfieldHigh.Text = TextFieldHigh
            chbAddTextfieldEveryPage.Checked = AddTextfieldEveryPage
            ' The circle settings (fill, line colour, position in millimetres, radius) feed the
            ' controls named Identstempel. The two distances are measured from the left and from
            ' the bottom.
            chbAddIdenstempel.Checked = AddCircle
            chbFillIdentstempel.Checked = CircleFill
            txbIdentstempelLineColor.Text = CircleLinecolor
            txbIdentstempelDistanceLeft.Text = CircleFromLeftMM
            txbIdentstempelDistnaceBottom.Text = CircleFromBottomMM
            txbIdentstempelRadius.Text = CircleRadius
            ' Each of the seven barcode slots is loaded as the same four-part group: enabled flag,
            ' barcode type, filter value and hold flag.
            chbBC1.Checked = BC1
            ddlBC1Typ.SelectedItem = BC1typ
            txbBC1Value.Text = BC1filter
            chbBC1Hold.Checked = BC1Hold
            chbBC2.Checked = BC2
            ddlBC2Typ.SelectedItem = BC2typ
            txbBC2Value.Text = BC2filter
            chbBC2Hold.Checked = BC2Hold
            chbBC3.Checked = BC3
            ddlBC3Typ.SelectedItem = BC3typ
            txbBC3Value.Text = BC3filter
            chbBC3Hold.Checked = BC3Hold
            chbBC4.Checked = BC4
            ddlBC4Typ.SelectedItem = BC4typ
            txbBC4Value.Text = BC4filter
            chbBC4Hold.Checked = BC4Hold
            chbBC5.Checked = BC5
            ddlBC5Typ.SelectedItem = BC5typ
            txbBC5Value.Text = BC5filter
            chbBC5Hold.Checked = BC5Hold
            chbBC6.Checked = BC6
            ddlBC6Typ.SelectedItem = BC6typ
            txbBC6Value.Text = BC6filter
            chbBC6Hold.Checked = BC6Hold
            chbBC7.Checked = BC7
            ddlBC7Typ.SelectedItem = BC7typ
            txbBC7Value.Text = BC7filter
            chbBC7Hold.Checked = BC7Hold
            chbBCOrdering.Checked = BCOrdering
            chbBarcodeSplit.Checked = BarcodeSplitting
            txbBarcodeSplitValue.Text = BarcodeValue
            ddlBarcodetypTrennen.SelectedItem = BarcodetypForSplitting
            chbDeleteBarcodepage.Checked = DeleteBarcodePage
            ddlBarcodereadSensitivity.SelectedItem = BarcodereadSensitivity
            ' Each of the four file-exists radio buttons ends up equal to its own flag. If the
            ' buttons share a container, WinForms unchecks siblings when one is set to True, so
            ' with several flags True the last of these four lines decides which stays checked.
            If OverwriteExisting = True Then rdbFileExistOverwrite.Checked = OverwriteExisting Else rdbFileExistOverwrite.Checked = False
            If CreateNewFile = True Then rdbFileExistCreateNewFile.Checked = CreateNewFile Else rdbFileExistCreateNewFile.Checked = False
            If InsertBeforeFirst = True Then rdbFileExistInsertBeforeFirst.Checked = InsertBeforeFirst Else rdbFileExistInsertBeforeFirst.Checked = False
            If InsertAfterLast = True Then rdbFileExistInsertAfterLast.Checked = InsertAfterLast Else rdbFileExistInsertAfterLast.Checked = False
            txbFinalStorePath.Text = FinalStorePath
            txbFinalFileName.Text = FinalFileName

            chbCreateMetafile.Checked = CreateMetafile
            txbMetafileText.Text = MetafileText
            txbMetafileNameExtension.Text = MetafileExtension
            ' An empty MetafileStorepath is taken to mean the metafile is stored next to the
            ' output file, so the "like file" checkbox is ticked. Any non-empty path clears it,
            ' and the path is shown in the textbox below either way.
            If MetafileStorepath = "" Then chbMetafileStorePathLikeFile.Checked = True Else chbMetafileStorePathLikeFile.Checked = False
            txbMetafileStorePath.Text = MetafileStorepath
            chbPageCountFinalPDF.Checked = PageCountFinalPDF
            chbDeleteBlankPages.Checked = DeleteBlankPages
            txbBlankPageConfidence.Text = BlankPageConfidence
            chbDeleteEmptyPageIf1Page.Checked = DeleteEmptyPageIf1Page
            chbConvertToBW.Checked = ConvertToBW
            ddlOutputFormat.SelectedItem = OutputFormat
            chbFixedPageSplitting.Checked = FixedPageSplitting
            txbFixedPageSplittingValue.Text = FixedPageSplittingValue
            rbtReadXeroxXst.Checked = ReadXST
            ' In this single-line If, every colon-separated statement after Then belongs to the
            ' Then branch. A non-empty ASCII regex selects the other-XML option and shows the
            ' regex. Otherwise the Kyo-XML option simply mirrors ReadASCII and the regex textbox
            ' is left as it was.
            If Not ReadASCIIRegEx = "" Then rbtReadOtherXml.Checked = True : txbReadASCIIRegEx.Text = ReadASCIIRegEx Else rbtReadKyoXml.Checked = ReadASCII
            ' A non-empty string regex selects the string-reading option and fills both the regex
            ' and the file-extension textboxes. With an empty regex there is no Else, so these
            ' three controls keep their previous values.
            If Not ReadSTRINGRegEx = "" Then rbtReadString.Checked = True : txbReadStringRegEx.Text = ReadSTRINGRegEx : txbReadStringFileExtension.Text = ReadSTRINGFileExtension

            ' The "read nothing" option is checked only when ReadASCII, ReadXST and ReadString are
            ' all False. If any of them is True, this line leaves the option untouched.
            If (ReadASCII = False Or ReadASCII = False) And (ReadXST = False Or ReadXST = False) And (ReadString = False Or ReadString = False) Then
                rbtReadNothing.Checked = True
            End If


            ' The LDAP block copies the active and extended flags, five root and five server
            ' slots, and a single shared search filter.
            chbLDAPActiv.Checked = readLDAP
            chbErweiterteLDAPEinstellungen.Checked = ExtendedLDAP

            txbLDAProot.Text = LDAProot
            txbLDAProot2.Text = LDAProot2
            txbLDAProot3.Text = LDAProot3
            txbLDAProot4.Text = LDAProot4
            txbLDAProot5.Text = LDAProot5

            txbLDAPserver.Text = LDAPserver
            txbLDAPserver2.Text = LDAPserver2
            txbLDAPserver3.Text = LDAPserver3
            txbLDAPserver4.Text = LDAPserver4
            txbLDAPserver5.Text = LDAPserver5

            txbLDAPSearchvalue.Text = LDAPsearchFilter
            chbAddBarcode.Checked = AddBarcode
            ddlAddBarcodeBarcodeType.SelectedItem = AddBarcodeType
            ' The added-barcode placement is loaded as a width factor and two distances, one from
            ' the left and one from the top.
            txbAddBarcodeFaktor.Text = AddBarcodeFactorWidth
            txbAddBarcodeValue.Text = AddBarcodeData
            txbAddBarcodeTopLeft.Text = AddBarcodeDistanceLeft
            txbAddBarcodeTop.Text = AddBarcodeDistanceTop
            chbSAPExport.Checked = SAPExportfile
            chbScanlog.Checked = WriteScanlog
            txbScanlogVariables.Text = ScanlogData
            ' ScanlogPath holds a full file path that is split for display. For example
            ' "C:\logs\scan.csv" gives the folder "C:\logs" and the name "scan"; the extension is
            ' dropped. With an empty path both textboxes stay unchanged.
            If Not ScanlogPath = "" Then txbScanlogPfad.Text = Path.GetDirectoryName(ScanlogPath)
            If Not ScanlogPath = "" Then txbScanlogFilename.Text = Path.GetFileNameWithoutExtension(ScanlogPath)

            ''''''''folderCounterDigits
            txbFolderCounterDigits.Text = folderCounterDigits
            ' Counter digit counts for the main counter and the total page counter are shown as
            ' text, next to the folder counter above.
            txbMainCounterDigits.Text = mainCounterDigits
            txbTotalpageCounterDigits.Text = totalpageCounterDigits


            ' The PDF document properties (title, author, subject and keywords) are copied one to
            ' one into their textboxes.
            txbPDFTitel.Text = PDFTitle
            txbPDFVerfasser.Text = PDFAuthor
            txbPDFThema.Text = PDFSubject
            txbPDFStichwoerter.Text = PDFKeywords

            txbFolderpriority.Text = FolderPriority

            ' The email fields are mail-out settings: sender, recipients, subject, body, the
            ' attachment flag, and the option to delete the processed file after sending.
            txbEmailVon.Text = EmailFrom
            txbEmailAn.Text = EmailTo
            txbEmailCC.Text = EmailCC
            txbEmailBCC.Text = EmailBCC
            txbEmailBetreff.Text = EmailSubject
            txbEmailBody.Text = EmailBody
            chbEmailAttachment.Checked = EmailAttachment
            chbDeleteProcessedFileAfterMail.Checked = DeleteProcessedFileAfterMail

            ' The attachment size check has a flag and a maximum value; the value is shown as
            ' stored, unlike the minimum size further down.
            chbEmailCheckAttachmentSize.Checked = EmailCheckAttachmentSize
            txbEmailMaxAttachmentSize.Text = EmailMaxAttachmentSize

            ' Printing supports a main printer plus four more drop-downs; the extra ones are
            ' loaded whether or not MorePrinters is set.
            chbPrint.Checked = PrintFile
            ddlPrinter.SelectedItem = PrintPrinter
            chbMorePrinters.Checked = MorePrinters
            ddlPrinter2.SelectedItem = PrintPrinter2
            ddlPrinter3.SelectedItem = PrintPrinter3
            ddlPrinter4.SelectedItem = PrintPrinter4
            ddlPrinter5.SelectedItem = PrintPrinter5

            ' Print options cover copies, colour, duplex with its orientation, and a page range.
            ' From and to pages are shown even when PrintAllPages is ticked.
            txbPrintCopies.Text = PrintCopies
            chbPrintColor.Checked = PrintColor
            chbPrintDuplex.Checked = PrintDuplex
            ddlPrintDuplexAusrichtung.SelectedItem = PrintDuplexOrientation
            chbPrintAllPages.Checked = PrintAllPages
            txbPrintFromPage.Text = PrintFromPage
            txbPrintToPage.Text = PrintToPage
            chbPrintAutorotate.Checked = PrintAutorotate
            chbDeleteProcessedFileAfterPrint.Checked = DeleteProcessedFileAfterPrint
            ' Seven regex slots are loaded in the same pattern: enabled flag, pattern text, and
            ' the group to take from the match.
            chbRegex1.Checked = Regex1
            txbRegexPattern1.Text = Regex1Pattern
            txbRegexGroup1.Text = Regex1Group
            chbRegex2.Checked = Regex2
            txbRegexPattern2.Text = Regex2Pattern
            txbRegexGroup2.Text = Regex2Group
            chbRegex3.Checked = Regex3
            txbRegexPattern3.Text = Regex3Pattern
            txbRegexGroup3.Text = Regex3Group
            chbRegex4.Checked = Regex4
            txbRegexPattern4.Text = Regex4Pattern
            txbRegexGroup4.Text = Regex4Group
            chbRegex5.Checked = Regex5
            txbRegexPattern5.Text = Regex5Pattern
            txbRegexGroup5.Text = Regex5Group
            chbRegex6.Checked = Regex6
            txbRegexPattern6.Text = Regex6Pattern
            txbRegexGroup6.Text = Regex6Group
            chbRegex7.Checked = Regex7
            txbRegexPattern7.Text = Regex7Pattern
            txbRegexGroup7.Text = Regex7Group

            ' This conditional reduces to copying upfrontToPDF into the checkbox: True checks it
            ' and any other value clears it.
            If upfrontToPDF = True Then chbUpfrontToPDF.Checked = upfrontToPDF Else chbUpfrontToPDF.Checked = False
            txbStoreFileSecondLocation.Text = StoreFileSecondLocation

            ' The underscore-prefixed fields describe the incoming mailbox: server, server type,
            ' SSL, credentials, polling interval in seconds, and whether mail is deleted once
            ' processed.
            txbMailServer.Text = _server
            ddlServertyp.SelectedItem = _emailtyp
            chbSSL.Checked = _ssl
            txbUser.Text = _username
            ' The password field is placed in the textbox exactly as held in memory; no decoding
            ' happens in this routine.
            txbPass.Text = _password

            txbCheckMailEveryXSeconds.Text = _waittime
            chbDeleteMailAfterProcess.Checked = _deletemail


            ' Page numbering is loaded as prefix and suffix text, a flag for showing the maximum
            ' page number, a font size, and distances from the left and bottom.
            chbPageNumbering.Checked = pageNumbering
            txbPageNumberingPre.Text = pageNumberingPre
            txbPageNumberingPost.Text = pageNumberingPost
            chbPageNumberingMax.Checked = pageNumberingMax
            txbPageNumberingSize.Text = pageNumberingSize
            txbPageNumberingDistanceLeft.Text = pageNumberingDistanceLeft
            txbPageNumberingDistanceBottom.Text = pageNumberingDistanceBottom

            ' The image stamp is loaded as a file, a scale factor, distances from the left and
            ' bottom, and an every-page flag.
            chbImageStamp.Checked = ImageStamp
            txbImageStampFile.Text = ImageStampFile
            txbImageStampFaktor.Text = ImageStampFaktor
            txbImageStampDistanceLeft.Text = ImageStampDistanceLeft
            txbImageStampDistanceBottom.Text = ImageStampDistanceBottom
            chbAddImageStampEveryPage.Checked = AddImageStampEveryPage
            ' Thread settings use the combo's Text rather than SelectedItem, so the stored number
            ' is matched or shown as a string. ThreadingForMorePages is the page count from which
            ' multithreading is used.
            ddlMaxThreads.Text = MaxThreadsToUse
            txbMultiThreadsStartPages.Text = ThreadingForMorePages
            ' The stored minimum attachment size is divided by 1024 before display. For example
            ' 51200 is shown as 50. Because / is floating-point division in Visual Basic, 1500 is
            ' shown as 1.46484375 rather than being rounded.
            txbEmailAttachmentMinimumSize.Text = EmailAttachmentMinimumSize / 1024
            chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted.Checked = Email_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted

            ' Each of the seven OCR zones is loaded with six values: enabled flag, coordinates,
            ' language, regex, regex group, and character whitelist. The per-zone blank and
            ' replacement options are loaded further down.
            chbOCRZone1.Checked = OCRZone1
            txbOCRZone1Coordinates.Text = OCRZone1Coordinates
            ddlOCRZone1Language.Text = OCRZone1Language
            txbOCRZone1RegEx.Text = OCRZone1RegEx
            txbOCRZone1RegExGroup.Text = OCRZone1RegExGroup
            txbOCRZone1CharWhitelist.Text = OCRZone1CharWhitelist

            chbOCRZone2.Checked = OCRZone2
            txbOCRZone2Coordinates.Text = OCRZone2Coordinates
            ddlOCRZone2Language.Text = OCRZone2Language
            txbOCRZone2RegEx.Text = OCRZone2RegEx
            txbOCRZone2RegExGroup.Text = OCRZone2RegExGroup
            txbOCRZone2CharWhitelist.Text = OCRZone2CharWhitelist

            chbOCRZone3.Checked = OCRZone3
            txbOCRZone3Coordinates.Text = OCRZone3Coordinates
            ddlOCRZone3Language.Text = OCRZone3Language
            txbOCRZone3RegEx.Text = OCRZone3RegEx
            txbOCRZone3RegExGroup.Text = OCRZone3RegExGroup
            txbOCRZone3CharWhitelist.Text = OCRZone3CharWhitelist

            chbOCRZone4.Checked = OCRZone4
            txbOCRZone4Coordinates.Text = OCRZone4Coordinates
            ddlOCRZone4Language.Text = OCRZone4Language
            txbOCRZone4RegEx.Text = OCRZone4RegEx
            txbOCRZone4RegExGroup.Text = OCRZone4RegExGroup
            txbOCRZone4CharWhitelist.Text = OCRZone4CharWhitelist

            chbOCRZone5.Checked = OCRZone5
            txbOCRZone5Coordinates.Text = OCRZone5Coordinates
            ddlOCRZone5Language.Text = OCRZone5Language
            txbOCRZone5RegEx.Text = OCRZone5RegEx
            txbOCRZone5RegExGroup.Text = OCRZone5RegExGroup
            txbOCRZone5CharWhitelist.Text = OCRZone5CharWhitelist

            chbOCRZone6.Checked = OCRZone6
            txbOCRZone6Coordinates.Text = OCRZone6Coordinates
            ddlOCRZone6Language.Text = OCRZone6Language
            txbOCRZone6RegEx.Text = OCRZone6RegEx
            txbOCRZone6RegExGroup.Text = OCRZone6RegExGroup
            txbOCRZone6CharWhitelist.Text = OCRZone6CharWhitelist

            chbOCRZone7.Checked = OCRZone7
            txbOCRZone7Coordinates.Text = OCRZone7Coordinates
            ddlOCRZone7Language.Text = OCRZone7Language
            txbOCRZone7RegEx.Text = OCRZone7RegEx
            txbOCRZone7RegExGroup.Text = OCRZone7RegExGroup
            txbOCRZone7CharWhitelist.Text = OCRZone7CharWhitelist

            ' The fax flags and address drive controls whose names differ: FaxDocument sets the
            ' overwrite-metadata checkbox, FaxEmailAfterFax sets the extend-metadata checkbox, and
            ' FaxMailaddress goes into the change-subject textbox.
            chbOverwriteMetadataFileIfExists.Checked = FaxDocument
            chbFaxDeleteProcessedFileAfterFax.Checked = FaxDeleteProcessedFileAfterFax
            chbExtendMetadataFileIfExists.Checked = FaxEmailAfterFax
            txbChangeEmailSubjectTo.Text = FaxMailaddress

            chbTMActive.Checked = TemplateManagementActive

            chbEnableESM.Checked = ESMEnabled
            ddlESMSciptFile.Text = ESMScriptFile
            ' ESMExecuteTime is compared with three constants decoded at run time, and the first
            ' match selects its radio button. A value matching none of them clears all three,
            ' leaving no execution time selected.
            If ESMExecuteTime = EmbeddedTextLoader.DecodeText("ÂÏ×•", 61935) Then
                rbtESMStart.Checked = True
            ElseIf ESMExecuteTime = EmbeddedTextLoader.DecodeText("ÉÓÏ±", 59108) Then
                rbtESMBeforeStore.Checked = True
            ElseIf ESMExecuteTime = EmbeddedTextLoader.DecodeText("ÊÉ¹þ", 59900) Then
                rbtESMEnd.Checked = True
            Else
                rbtESMStart.Checked = False
                rbtESMBeforeStore.Checked = False
                rbtESMEnd.Checked = False
            End If


            ' The picture-enhancement block is a master flag plus individual filter flags and one
            ' bitonal threshold value. They are copied without checking whether the master flag is
            ' on.
            chbPictureEnhancement.Checked = PictureEnhancement
            chbPicConvertTo8BppGrayScaleAdv.Checked = PicConvertTo8BppGrayScaleAdv
            chbPicRemoveRedComponent.Checked = PicRemoveRedComponent
            chbPicRemoveGreenComponent.Checked = PicRemoveGreenComponent
            chbPicRemoveBlueComponent.Checked = PicRemoveBlueComponent
            chbPicDelate4Directions.Checked = PicDelate4Directions
            chbPicDelate8Directions.Checked = PicDelate8Directions
            chbPicFxBitonalErode8.Checked = PicFxBitonalErode8
            chbPicDespeckle.Checked = PicDespeckle
            chbPicDespeckleMore.Checked = PicDespeckleMore
            chbPicBitonalRemoveIsolatedDots2x2.Checked = PicBitonalRemoveIsolatedDots2x2
            chbPicAutoDeskew.Checked = PicAutoDeskew
            chbPicRemoveHolePunch.Checked = PicRemoveHolePunch
            chbPicRemoveLinesHorizontal.Checked = PicRemoveLinesHorizontal
            chbPicRemoveLinesVertical.Checked = PicRemoveLinesVertical
            txbPicBitonalTreshhold.Text = PicBitonalTreshhold


            ' These lines load text extraction as a metafile with its page separator, the TIF
            ' conversion DPI, the pick log, the folder response delay, digital signing, and the
            ' file-owner change with its value.
            chbExtractTextAsMetafile.Checked = ExtractTextAsMetafile
            txbExtractTextAsMetafilePageSeperator.Text = ExtractTextAsMetafilePageSeperator
            ddlDPIConvert2TIF.Text = DPIConvert2TIF
            chbPickLog.Checked = PickLog
            txbFolderResponseDelay.Text = FolderResponseDelay
            chbdsDigitalSign.Checked = dsDigitalSign
            chbChangeFileOwner.Checked = ChangeFileOwner
            txbChangeFileOwner.Text = ChangeFileOwnerValue

            ' The barcode stamp is loaded as a value, a left and top distance, a scale factor, and
            ' an every-page flag.
            chbAddBarcodeStamp.Checked = AddBarcodeStamp
            txbAddBarcodeStampValue.Text = AddBarcodeStampValue
            txbAddBarcodeStampDistLeft.Text = AddBarcodeStampDistLeft
            txbAddBarcodeStampDistTop.Text = AddBarcodeStampDistTop
            txbAddBarcodeStampFaktor.Text = AddBarcodeStampFaktor
            chbAddBarcodeStampEveryPage.Checked = AddBarcodeStampEveryPage
            ' The seven zone pairs give, for each OCR zone, whether blanks are deleted from the
            ' result and which characters are replaced.
            chbDeleteBlanksZone1.Checked = OCRZone1DeleteBlanks
            txbReplaceCharacterZone1.Text = OCRZone1CharacterReplace
            chbDeleteBlanksZone2.Checked = OCRZone2DeleteBlanks
            txbReplaceCharacterZone2.Text = OCRZone2CharacterReplace
            chbDeleteBlanksZone3.Checked = OCRZone3DeleteBlanks
            txbReplaceCharacterZone3.Text = OCRZone3CharacterReplace
            chbDeleteBlanksZone4.Checked = OCRZone4DeleteBlanks
            txbReplaceCharacterZone4.Text = OCRZone4CharacterReplace
            chbDeleteBlanksZone5.Checked = OCRZone5DeleteBlanks
            txbReplaceCharacterZone5.Text = OCRZone5CharacterReplace
            chbDeleteBlanksZone6.Checked = OCRZone6DeleteBlanks
            txbReplaceCharacterZone6.Text = OCRZone6CharacterReplace
            chbDeleteBlanksZone7.Checked = OCRZone7DeleteBlanks
            txbReplaceCharacterZone7.Text = OCRZone7CharacterReplace

            ddlPDF_A_Standard.Text = PDF_A_Standard

            txbBlankSpaceDetectorValue.Text = BlankSpaceDetectorValue

            ' SharePoint settings cover the URI, base folder, user email and password, overwrite
            ' and new-version flags, the target folder and file names, and the online flag.
            chbCloudSharepointActive.Checked = SharePoint_enabled
            txbCloudSharepointURI.Text = SharePoint_uri
            ddlCloudSharepointBaseFolder.Text = SharePoint_Folder
            txbCloudSharepointUseremail.Text = SharePoint_useremail
            txbCloudSharepointUserpassword.Text = SharePoint_userpass
            chbCloudSharepointOverwriteIfExists.Checked = SharePoint_OverwriteIfExists
            chbCloudSharepointRenameIfExists.Checked = SharePoint_NewVersionIfExists
            txbCloudSharepointFoldername.Text = SharePoint_foldername
            txbCloudSharepointFilename.Text = SharePoint_filename
            chbCloudSharepointOnline.Checked = SharePoint_Online

            ' The Dropbox settings are an access token, a folder name, a file name, and the
            ' overwrite and rename-if-exists flags.
            chbCloudDropboxEnabled.Checked = Dropbox_enabled
            txbCloudDropboxAccessToken.Text = Dropbox_AccessToken
            txbCloudDropboxFoldername.Text = Dropbox_foldername
            txbCloudSharepointFilename.Text = Dropbox_filename
            chbCloudDropboxOverwriteIfExists.Checked = Dropbox_OverwriteIfExists
            chbCloudDropboxRenameIfExist.Checked = Dropbox_NewVersionIfExists

            ' Google Drive is set through a base-folder combo text plus a file name, a folder
            ' name, and a rename flag. The attach-metadata flag that follows applies to the PDF
            ' rather than to the drive.
            chbCloudGoogleDriveActive.Checked = GDrive_enabled
            ddlCloudGdriveFolderBrowser.Text = GDrive_Basefolder
            txbCloudGDriveFilename.Text = GDrive_Filename
            txbCloudGDriveFolder.Text = GDrive_Foldername
            chbCloudGDriveRenameFileIfExist.Checked = GDrive_RenameFileIfExists
            chbAttachMetadataFileToPDF.Checked = AttachMetadataFileToPDF


            chbCloudFtpActiv.Checked = Ftp_enabled
            txbCloudFtpServerAddress.Text = Ftp_ServerAddress
            txbCloudFtpUsername.Text = Ftp_username
            ' The FTP password textbox receives the field named as encrypted exactly as stored;
            ' nothing here decrypts it.
            txbCloudFtpPassword.Text = Ftp_UserpassEncrypted
            ' The stored base folder is added to the combo's items before Text is set, so it
            ' appears in the list as well as in the edit box.
            ddlCloudFtpBasefolder.Items.Add(Ftp_Basefolder)
            ddlCloudFtpBasefolder.Text = Ftp_Basefolder
            chbCloudFtpOverwriteIfExists.Checked = Ftp_OverwriteIfExists
            chbCloudFtpRenameIfExist.Checked = Ftp_NewVersionIfExists
            txbCloudFtpFoldername.Text = Ftp_foldername
            txbCloudFtpFilename.Text = Ftp_filename
            chbCloudDeleteFileAfterProcess.Checked = CloudDeleteFileAfterProcess


            ' Page deletion by text uses three regex patterns, each with a matching group textbox;
            ' the G suffix marks the group.
            chbDeletePagesWithSpecificText.Checked = DeletePagesWithSpecificText
            txbDeletePagesWithSpecificTextRegEx1.Text = DeletePagesWithSpecificTextRegEx1
            txbDeletePagesWithSpecificTextRegEx2.Text = DeletePagesWithSpecificTextRegEx2
            txbDeletePagesWithSpecificTextRegEx3.Text = DeletePagesWithSpecificTextRegEx3
            txbDeletePagesWithSpecificTextRegEx1G.Text = DeletePagesWithSpecificTextRegEx1G
            txbDeletePagesWithSpecificTextRegEx2G.Text = DeletePagesWithSpecificTextRegEx2G
            txbDeletePagesWithSpecificTextRegEx3G.Text = DeletePagesWithSpecificTextRegEx3G
            chbBlankPageSplitting.Checked = BlankPageSplitting
            chbPicFXEdgeEnhance.Checked = PicFXEdgeEnhance
            chbPDFUseMRCCompression.Checked = mrcCompression

            chbGetAlsoBodyOfEmail.Checked = GetAlsoBodyOfEmail
            ddlLoggedInUserFromVar.Text = LoggedInUserFromVar

            ' The desktop-client controls are driven by the oneQ fields: an active flag and a
            ' process name.
            chbIpaDesktopClient_activ.Checked = oneQ_active
            txbIpaDesktopClient_ProcessName.Text = oneQ_ProcessName

            chbEmailSaveAttachmentsInSeperateFolder.Checked = EmailSaveAttachmentsInSeperateFolder
            txbEmailSaveAttachmentsInSeperateFolderName.Text = EmailSaveAttachmentsInSeperateFolderName
            chbInputMoveFileAfterProcess.Checked = InputMoveFileAfterProcess
            txbInputMoveFileAfterProcessFoldername.Text = InputMoveFileAfterProcessName
            txbFileFormatNotConvertableFolder.Text = FileFormatNotConvertableFolder
            txbFileFormatNotConvertableEmail.Text = FileFormatNotConvertableEmail
            chbFileFormatNotConvertableAlwaysMail.Checked = FileFormatNotConvertableAlwaysMail
            chbAttachMailbodyToFile.Checked = AttachMailbodyToFile
            chbChangeFolderOwner.Checked = ChangeFolderOwner
            ' The job-splitter controls on the seventh barcode slot take their values from the ZE7
            ' fields.
            chbBC7IsJobSplitter.Checked = ZE7IsJobSplitter
            txbBC7IsJobSplitterValue.Text = ZE7IsJobSplitterValue
            txbEmailImapMoveToFolder.Text = EmailImapMoveToFolder


            ' The embedded Xerox settings are copied as combo Text values, so each shows the
            ' stored string whether or not it matches a list entry.
            chbXeroxEmbActive.Checked = XeroxEmbActive
            txbXeroxEmbProcessname.Text = XeroxEmbProcessname
            txbXeroxEmbDescription.Text = XeroxEmbDescription
            ddlXeroxEmbAuflösung.Text = XeroxEmbAuflösung
            ddlXeroxEmbAusgabefarbe.Text = XeroxEmbAusgabefarbe
            ddlXeroxEmbOutputformat.Text = XeroxEmbAusgabeformat
            ddlXeroxEmbVorlagenaufdruck.Text = XeroxEmbVorlagenaufdruck
            ddlXeroxEmbVorlagenformat.Text = XeroxEmbVorlagenformat
            ddlXeroxEmbXst.Text = XeroxEmbXst

            ' WebDAV settings cover URL, port, username and password, followed by the move-only
            ' and DA flags.
            chbCloudWebdavEnabled.Checked = Webdav_enabled
            txbCloudWebdavUrl.Text = Webdav_Url
            txbCloudWebdavPort.Text = Webdav_Port
            txbCloudWebdavUsername.Text = Webdav_username
            txbCloudWebdavPassword.Text = Webdav_password
            chbJustMoveInputfileToOutputfolder.Checked = JustMoveInputfileToOutputfolder
            chbDAenabled.Checked = DAenabled

            ' Image scaling is loaded as width and height thresholds, width and height targets,
            ' the interpolation mode, and the resolution.
            chbScaleImageEnabled.Checked = ScaleImageEnabled
            txbScaleImageWidthThreshold.Text = ScaleImageWidthThreshold
            txbScaleImageHeightThreshold.Text = ScaleImageHeightThreshold
            txbScaleImageWidthTarget.Text = ScaleImageWidthTarget
            txbScaleImageHeightTarget.Text = ScaleImageHeightTarget
            ddlScaleImageInterpolation.Text = ScaleImageInterpolation
            txbScaleImageResolution.Text = ScaleImageResolution

            ' Template manager settings are paths to three databases, a minimum confidence, a
            ' training path, and a notification email.
            chbTemplateManagerNutzen.Checked = TemplateManagerNutzen
            txbTemplateManagerTemplateDB.Text = TemplateManagerTemplateDB
            txbTemplateManagerDoctypeDB.Text = TemplateManagerDoctypeDB
            txbTemplateManagerImageDB.Text = TemplateManagerImageDB
            txbTemplateManagerMinimumConfidence.Text = TemplateManagerMinimumConfidence
            txbTemplateManagerTrainingspfad.Text = TemplateManagerTrainingspfad
            txbTemplateManagerEmail.Text = TemplateManagerEmail

            'pdf encryption (protection)
            chbPdfEncryptionEnabled.Checked = PdfEncryptionEnabled
            ' Both PDF passwords are shown as held, followed by the eight permission flags granted
            ' to the encrypted document.
            txbPdfEncryptionUserPass.Text = PdfEncryptionUserpass
            txbPdfEncryptionOwnerPass.Text = PdfEncryptionOwnerPass
            chbPdfEncryptionCanPrint.Checked = PdfEncryptionCanPrint
            chbPdfEncryptionCanCopy.Checked = PdfEncryptionCanCopy
            chbPdfEncryptionCanModify.Checked = PdfEncryptionCanModify
            chbPdfEncryptionCanAddNotes.Checked = PdfEncryptionCanAddNotes
            chbPdfEncryptionCanFillFields.Checked = PdfEncryptionCanFillFields
            chbPdfEncryptionCanCopyAccess.Checked = PdfEncryptionCanCopyAccess
            chbPdfEncryptionCanAssemble.Checked = PdfEncryptionCanAssemble
            chbPdfEncryptionCanPrintFull.Checked = PdfEncryptionCanPrintFull

            ' The TIF compression combo, the metafile-as-email-attachment flag and the
            ' colour-detection flag below are the last values copied in this pass.
            ddlTifCompression.Text = tifCompression

            chbAddMetafileToEmailAsAttachment.Checked = AddMetafileToEmailAsAttachment


            chbPdfAdvancedImageCompressionColorDetection.Checked = PdfAdvancedImageCompressionColorDetection

        Catch ex As Exception
            ' Any exception stops the remaining assignments, so controls after the failing line
            ' keep their earlier values. The error is logged with a decoded message prefix plus
            ' ex.Message, a decoded level text, and this method's name obtained through
            ' reflection.
            Logging(EmbeddedTextLoader.DecodeText("ÈÏÙÊ÷»Ó»±ÕÞÂ–ØÒÓÚÂÛØÓÚÊØŠÓÚÚÚÊØ", 63086) + ex.Message, EmbeddedTextLoader.DecodeText("ÄÉßÊ·¸", 63105), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

End Class
