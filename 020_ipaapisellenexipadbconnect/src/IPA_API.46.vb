' The code does two jobs: it normalises configuration objects, and it writes a single metadata
' value onto one stored document for the EVVOZO routines. ConvertKonfigObject sends a long list of
' fields of a C2PDF_Konfig_AltObject through ConvertKonfigValue, one field at a time. The two
' update functions share one three-step flow. First they find one document from two metadata
' values with a hand-built SQL query run by SelectMultipleValuesFromDB. Then they find a metadata
' template by name among the doctype's templates from GetAllMetadataFromDoctype, and finally they
' write the new value with EditWertForMetadataAndDoc. Each step runs only if the one before it
' succeeded, and the outcome comes back in an OperationalResult(Of String).
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging

Partial Public Class IPA_API

    ''' <summary>
    ''' Each listed field is read, passed to ConvertKonfigValue and written back to the same field,
    ''' so the method works by reassignment rather than by building a new object. Each call reads
    ''' and writes only its own field, so no field's result depends on another. A field that is
    ''' added to C2PDF_Konfig_AltObject but not listed here keeps its raw value, so new
    ''' configuration fields have to be appended to this list.
    ''' </summary>
    Private Function ConvertKonfigObject(i As C2PDF_Konfig_AltObject) As C2PDF_Konfig_AltObject
        i.FolderToWatch = ConvertKonfigValue(i.FolderToWatch)
        i.loglevel = ConvertKonfigValue(i.loglevel)
        i.fileFilterOCR = ConvertKonfigValue(i.fileFilterOCR)
        i.FilterFilename = ConvertKonfigValue(i.FilterFilename)
        i.FilterPath = ConvertKonfigValue(i.FilterPath)
        i.ocrlanguage = ConvertKonfigValue(i.ocrlanguage)
        i.pdfRotationDegree = ConvertKonfigValue(i.pdfRotationDegree)
        i.TextFieldName = ConvertKonfigValue(i.TextFieldName)
        i.TextfieldText = ConvertKonfigValue(i.TextfieldText)
        i.Fontcolor = ConvertKonfigValue(i.Fontcolor)
        i.Bordercolor = ConvertKonfigValue(i.Bordercolor)
        i.Backgroundcolor = ConvertKonfigValue(i.Backgroundcolor)
        i.CircleLinecolor = ConvertKonfigValue(i.CircleLinecolor)
        i.BC1typ = ConvertKonfigValue(i.BC1typ)
        i.BC1filter = ConvertKonfigValue(i.BC1filter)
        i.BC2typ = ConvertKonfigValue(i.BC2typ)
        i.BC2filter = ConvertKonfigValue(i.BC2filter)
        i.BC3typ = ConvertKonfigValue(i.BC3typ)
        i.BC3filter = ConvertKonfigValue(i.BC3filter)
        i.BC4typ = ConvertKonfigValue(i.BC4typ)
        i.BC4filter = ConvertKonfigValue(i.BC4filter)
        i.BC5typ = ConvertKonfigValue(i.BC5typ)
        i.BC5filter = ConvertKonfigValue(i.BC5filter)
        i.BC6typ = ConvertKonfigValue(i.BC6typ)
        i.BC6filter = ConvertKonfigValue(i.BC6filter)
        i.BC7typ = ConvertKonfigValue(i.BC7typ)
        i.BC7filter = ConvertKonfigValue(i.BC7filter)
        i.BarcodeValue = ConvertKonfigValue(i.BarcodeValue)
        i.BarcodetypForSplitting = ConvertKonfigValue(i.BarcodetypForSplitting)
        i.BarcodereadSensitivity = ConvertKonfigValue(i.BarcodereadSensitivity)
        i.FinalStorePath = ConvertKonfigValue(i.FinalStorePath)
        i.FinalFileName = ConvertKonfigValue(i.FinalFileName)
        i.MetafileText = ConvertKonfigValue(i.MetafileText)
        i.MetafileExtension = ConvertKonfigValue(i.MetafileExtension)
        i.MetafileStorepath = ConvertKonfigValue(i.MetafileStorepath)
        i.OutputFormat = ConvertKonfigValue(i.OutputFormat)
        i.ReadXSTPattern = ConvertKonfigValue(i.ReadXSTPattern)
        i.LDAProot = ConvertKonfigValue(i.LDAProot)
        i.LDAPserver = ConvertKonfigValue(i.LDAPserver)
        i.LDAProot2 = ConvertKonfigValue(i.LDAProot2)
        i.LDAPserver2 = ConvertKonfigValue(i.LDAPserver2)
        i.LDAProot3 = ConvertKonfigValue(i.LDAProot3)
        i.LDAPserver3 = ConvertKonfigValue(i.LDAPserver3)
        i.LDAProot4 = ConvertKonfigValue(i.LDAProot4)
        i.LDAPserver4 = ConvertKonfigValue(i.LDAPserver4)
        i.LDAProot5 = ConvertKonfigValue(i.LDAProot5)
        i.LDAPserver5 = ConvertKonfigValue(i.LDAPserver5)
        i.LDAPsearchFilter = ConvertKonfigValue(i.LDAPsearchFilter)
        i.AddBarcodeType = ConvertKonfigValue(i.AddBarcodeType)
        i.AddBarcodeFactorWidth = ConvertKonfigValue(i.AddBarcodeFactorWidth)
        i.AddBarcodeData = ConvertKonfigValue(i.AddBarcodeData)
        i.ScanlogData = ConvertKonfigValue(i.ScanlogData)
        i.ScanlogPath = ConvertKonfigValue(i.ScanlogPath)
        i.BackupPath = ConvertKonfigValue(i.BackupPath)
        i.folderCounterDigits = ConvertKonfigValue(i.folderCounterDigits)
        i.mainCounterDigits = ConvertKonfigValue(i.mainCounterDigits)
        i.totalpageCounterDigits = ConvertKonfigValue(i.totalpageCounterDigits)
        i.PDFTitle = ConvertKonfigValue(i.PDFTitle)
        i.PDFAuthor = ConvertKonfigValue(i.PDFAuthor)
        i.PDFSubject = ConvertKonfigValue(i.PDFSubject)
        i.PDFKeywords = ConvertKonfigValue(i.PDFKeywords)
        i.FolderPriority = ConvertKonfigValue(i.FolderPriority)
        i.EmailFrom = ConvertKonfigValue(i.EmailFrom)
        i.EmailTo = ConvertKonfigValue(i.EmailTo)
        i.EmailCC = ConvertKonfigValue(i.EmailCC)
        i.EmailBCC = ConvertKonfigValue(i.EmailBCC)
        i.EmailSubject = ConvertKonfigValue(i.EmailSubject)
        i.EmailBody = ConvertKonfigValue(i.EmailBody)
        i.PrintPrinter = ConvertKonfigValue(i.PrintPrinter)
        i.PrintPrinter2 = ConvertKonfigValue(i.PrintPrinter2)
        i.PrintPrinter3 = ConvertKonfigValue(i.PrintPrinter3)
        i.PrintPrinter4 = ConvertKonfigValue(i.PrintPrinter4)
        i.PrintPrinter5 = ConvertKonfigValue(i.PrintPrinter5)
        i.PrintCopies = ConvertKonfigValue(i.PrintCopies)
        i.PrintDuplexOrientation = ConvertKonfigValue(i.PrintDuplexOrientation)
        i.Regex1Pattern = ConvertKonfigValue(i.Regex1Pattern)
        i.Regex2Pattern = ConvertKonfigValue(i.Regex2Pattern)
        i.Regex3Pattern = ConvertKonfigValue(i.Regex3Pattern)
        i.Regex4Pattern = ConvertKonfigValue(i.Regex4Pattern)
        i.Regex5Pattern = ConvertKonfigValue(i.Regex5Pattern)
        i.Regex6Pattern = ConvertKonfigValue(i.Regex6Pattern)
        i.Regex7Pattern = ConvertKonfigValue(i.Regex7Pattern)
        i.Regex1Group = ConvertKonfigValue(i.Regex1Group)
        i.Regex2Group = ConvertKonfigValue(i.Regex2Group)
        i.Regex3Group = ConvertKonfigValue(i.Regex3Group)
        i.Regex4Group = ConvertKonfigValue(i.Regex4Group)
        i.Regex5Group = ConvertKonfigValue(i.Regex5Group)
        i.Regex6Group = ConvertKonfigValue(i.Regex6Group)
        i.Regex7Group = ConvertKonfigValue(i.Regex7Group)
        i.StoreFileSecondLocation = ConvertKonfigValue(i.StoreFileSecondLocation)
        i._folder = ConvertKonfigValue(i._folder)
        i._username = ConvertKonfigValue(i._username)
        ' Credential fields such as _password, SharePoint_userpass, Ftp_userpass, Webdav_password
        ' and the PDF encryption passwords pass through ConvertKonfigValue like every other entry,
        ' so whatever that conversion does also applies to them.
        i._password = ConvertKonfigValue(i._password)
        i._port = ConvertKonfigValue(i._port)
        i._server = ConvertKonfigValue(i._server)
        i._emailtyp = ConvertKonfigValue(i._emailtyp)
        i._waittime = ConvertKonfigValue(i._waittime)
        i.pageNumberingPre = ConvertKonfigValue(i.pageNumberingPre)
        i.pageNumberingPost = ConvertKonfigValue(i.pageNumberingPost)
        i.ImageStampFile = ConvertKonfigValue(i.ImageStampFile)
        i.ReadASCIIRegEx = ConvertKonfigValue(i.ReadASCIIRegEx)
        i.OCRZone1Coordinates = ConvertKonfigValue(i.OCRZone1Coordinates)
        i.OCRZone1Language = ConvertKonfigValue(i.OCRZone1Language)
        i.OCRZone1RegEx = ConvertKonfigValue(i.OCRZone1RegEx)
        i.OCRZone1RegExGroup = ConvertKonfigValue(i.OCRZone1RegExGroup)
        i.OCRZone1CharWhitelist = ConvertKonfigValue(i.OCRZone1CharWhitelist)
        i.OCRZone2Coordinates = ConvertKonfigValue(i.OCRZone2Coordinates)
        i.OCRZone2Language = ConvertKonfigValue(i.OCRZone2Language)
        i.OCRZone2RegEx = ConvertKonfigValue(i.OCRZone2RegEx)
        i.OCRZone2RegExGroup = ConvertKonfigValue(i.OCRZone2RegExGroup)
        i.OCRZone2CharWhitelist = ConvertKonfigValue(i.OCRZone2CharWhitelist)
        i.OCRZone3Coordinates = ConvertKonfigValue(i.OCRZone3Coordinates)
        i.OCRZone3Language = ConvertKonfigValue(i.OCRZone3Language)
        i.OCRZone3RegEx = ConvertKonfigValue(i.OCRZone3RegEx)
        i.OCRZone3RegExGroup = ConvertKonfigValue(i.OCRZone3RegExGroup)
        i.OCRZone3CharWhitelist = ConvertKonfigValue(i.OCRZone3CharWhitelist)
        i.OCRZone4Coordinates = ConvertKonfigValue(i.OCRZone4Coordinates)
        i.OCRZone4Language = ConvertKonfigValue(i.OCRZone4Language)
        i.OCRZone4RegEx = ConvertKonfigValue(i.OCRZone4RegEx)
        i.OCRZone4RegExGroup = ConvertKonfigValue(i.OCRZone4RegExGroup)
        i.OCRZone4CharWhitelist = ConvertKonfigValue(i.OCRZone4CharWhitelist)
        i.OCRZone5Coordinates = ConvertKonfigValue(i.OCRZone5Coordinates)
        i.OCRZone5Language = ConvertKonfigValue(i.OCRZone5Language)
        i.OCRZone5RegEx = ConvertKonfigValue(i.OCRZone5RegEx)
        i.OCRZone5RegExGroup = ConvertKonfigValue(i.OCRZone5RegExGroup)
        i.OCRZone5CharWhitelist = ConvertKonfigValue(i.OCRZone5CharWhitelist)
        i.OCRZone6Coordinates = ConvertKonfigValue(i.OCRZone6Coordinates)
        i.OCRZone6Language = ConvertKonfigValue(i.OCRZone6Language)
        i.OCRZone6RegEx = ConvertKonfigValue(i.OCRZone6RegEx)
        i.OCRZone6RegExGroup = ConvertKonfigValue(i.OCRZone6RegExGroup)
        i.OCRZone6CharWhitelist = ConvertKonfigValue(i.OCRZone6CharWhitelist)
        i.OCRZone7Coordinates = ConvertKonfigValue(i.OCRZone7Coordinates)
        i.OCRZone7Language = ConvertKonfigValue(i.OCRZone7Language)
        i.OCRZone7RegEx = ConvertKonfigValue(i.OCRZone7RegEx)
        i.OCRZone7RegExGroup = ConvertKonfigValue(i.OCRZone7RegExGroup)
        i.OCRZone7CharWhitelist = ConvertKonfigValue(i.OCRZone7CharWhitelist)
        i.FaxNumber = ConvertKonfigValue(i.FaxNumber)
        i.FaxIP = ConvertKonfigValue(i.FaxIP)
        i.FaxMailaddress = ConvertKonfigValue(i.FaxMailaddress)
        i.MainOCRWithWhitelist = ConvertKonfigValue(i.MainOCRWithWhitelist)
        i.ESMExecuteTime = ConvertKonfigValue(i.ESMExecuteTime)
        i.ESMScriptFile = ConvertKonfigValue(i.ESMScriptFile)
        i.ExtractTextAsMetafilePageSeperator = ConvertKonfigValue(i.ExtractTextAsMetafilePageSeperator)
        i.DPIConvert2TIF = ConvertKonfigValue(i.DPIConvert2TIF)
        i.PickLogPath = ConvertKonfigValue(i.PickLogPath)
        i.MasterServerIP = ConvertKonfigValue(i.MasterServerIP)
        i.ChangeFileOwnerValue = ConvertKonfigValue(i.ChangeFileOwnerValue)
        i.ReadSTRINGRegEx = ConvertKonfigValue(i.ReadSTRINGRegEx)
        i.ReadSTRINGFileExtension = ConvertKonfigValue(i.ReadSTRINGFileExtension)
        i.AddBarcodeStampValue = ConvertKonfigValue(i.AddBarcodeStampValue)
        i.AddBarcodeStampFaktor = ConvertKonfigValue(i.AddBarcodeStampFaktor)
        i.OCRZone1CharacterReplace = ConvertKonfigValue(i.OCRZone1CharacterReplace)
        i.OCRZone2CharacterReplace = ConvertKonfigValue(i.OCRZone2CharacterReplace)
        i.OCRZone3CharacterReplace = ConvertKonfigValue(i.OCRZone3CharacterReplace)
        i.OCRZone4CharacterReplace = ConvertKonfigValue(i.OCRZone4CharacterReplace)
        i.OCRZone5CharacterReplace = ConvertKonfigValue(i.OCRZone5CharacterReplace)
        i.OCRZone6CharacterReplace = ConvertKonfigValue(i.OCRZone6CharacterReplace)
        i.OCRZone7CharacterReplace = ConvertKonfigValue(i.OCRZone7CharacterReplace)
        i.PDF_A_Standard = ConvertKonfigValue(i.PDF_A_Standard)
        i.BlankSpaceDetectorValue = ConvertKonfigValue(i.BlankSpaceDetectorValue)
        i.GDrive_Basefolder = ConvertKonfigValue(i.GDrive_Basefolder)
        i.GDrive_Foldername = ConvertKonfigValue(i.GDrive_Foldername)
        i.GDrive_Filename = ConvertKonfigValue(i.GDrive_Filename)
        i.SharePoint_uri = ConvertKonfigValue(i.SharePoint_uri)
        i.SharePoint_Folder = ConvertKonfigValue(i.SharePoint_Folder)
        i.SharePoint_useremail = ConvertKonfigValue(i.SharePoint_useremail)
        i.SharePoint_userpass = ConvertKonfigValue(i.SharePoint_userpass)
        i.SharePoint_UserEncrypted = ConvertKonfigValue(i.SharePoint_UserEncrypted)
        i.SharePoint_filename = ConvertKonfigValue(i.SharePoint_filename)
        i.SharePoint_foldername = ConvertKonfigValue(i.SharePoint_foldername)
        i.Dropbox_AccessToken = ConvertKonfigValue(i.Dropbox_AccessToken)
        i.Dropbox_filename = ConvertKonfigValue(i.Dropbox_filename)
        i.Dropbox_foldername = ConvertKonfigValue(i.Dropbox_foldername)
        i.Ftp_ServerAddress = ConvertKonfigValue(i.Ftp_ServerAddress)
        i.Ftp_Basefolder = ConvertKonfigValue(i.Ftp_Basefolder)
        i.Ftp_username = ConvertKonfigValue(i.Ftp_username)
        i.Ftp_userpass = ConvertKonfigValue(i.Ftp_userpass)
        i.Ftp_UserpassEncrypted = ConvertKonfigValue(i.Ftp_UserpassEncrypted)
        i.Ftp_filename = ConvertKonfigValue(i.Ftp_filename)
        i.Ftp_foldername = ConvertKonfigValue(i.Ftp_foldername)
        i.DeletePagesWithSpecificTextRegEx1 = ConvertKonfigValue(i.DeletePagesWithSpecificTextRegEx1)
        i.DeletePagesWithSpecificTextRegEx2 = ConvertKonfigValue(i.DeletePagesWithSpecificTextRegEx2)
        i.DeletePagesWithSpecificTextRegEx3 = ConvertKonfigValue(i.DeletePagesWithSpecificTextRegEx3)
        i.DeletePagesWithSpecificTextRegEx1G = ConvertKonfigValue(i.DeletePagesWithSpecificTextRegEx1G)
        i.DeletePagesWithSpecificTextRegEx2G = ConvertKonfigValue(i.DeletePagesWithSpecificTextRegEx2G)
        i.DeletePagesWithSpecificTextRegEx3G = ConvertKonfigValue(i.DeletePagesWithSpecificTextRegEx3G)
        i.LoggedInUserFromVar = ConvertKonfigValue(i.LoggedInUserFromVar)
        i.oneQ_ProcessName = ConvertKonfigValue(i.oneQ_ProcessName)
        i.EmailSaveAttachmentsInSeperateFolderName = ConvertKonfigValue(i.EmailSaveAttachmentsInSeperateFolderName)
        i.InputMoveFileAfterProcessName = ConvertKonfigValue(i.InputMoveFileAfterProcessName)
        i.FileFormatNotConvertableFolder = ConvertKonfigValue(i.FileFormatNotConvertableFolder)
        i.FileFormatNotConvertableEmail = ConvertKonfigValue(i.FileFormatNotConvertableEmail)
        i.BC7IsJobSplitterValue = ConvertKonfigValue(i.BC7IsJobSplitterValue)
        i.EmailImapMoveToFolder = ConvertKonfigValue(i.EmailImapMoveToFolder)
        i.XeroxEmbProcessname = ConvertKonfigValue(i.XeroxEmbProcessname)
        i.XeroxEmbDescription = ConvertKonfigValue(i.XeroxEmbDescription)
        i.XeroxEmbVorlagenaufdruck = ConvertKonfigValue(i.XeroxEmbVorlagenaufdruck)
        i.XeroxEmbAusgabefarbe = ConvertKonfigValue(i.XeroxEmbAusgabefarbe)
        i.XeroxEmbAuflösung = ConvertKonfigValue(i.XeroxEmbAuflösung)
        i.XeroxEmbVorlagenformat = ConvertKonfigValue(i.XeroxEmbVorlagenformat)
        i.XeroxEmbXst = ConvertKonfigValue(i.XeroxEmbXst)
        i.XeroxEmbAusgabeformat = ConvertKonfigValue(i.XeroxEmbAusgabeformat)
        i.Webdav_Url = ConvertKonfigValue(i.Webdav_Url)
        i.Webdav_Port = ConvertKonfigValue(i.Webdav_Port)
        i.Webdav_username = ConvertKonfigValue(i.Webdav_username)
        i.Webdav_password = ConvertKonfigValue(i.Webdav_password)
        i.DAPathToDbFolder = ConvertKonfigValue(i.DAPathToDbFolder)
        i.DATags = ConvertKonfigValue(i.DATags)
        i.ScaleImageInterpolation = ConvertKonfigValue(i.ScaleImageInterpolation)
        i.TemplateManagerTemplateDB = ConvertKonfigValue(i.TemplateManagerTemplateDB)
        i.TemplateManagerDoctypeDB = ConvertKonfigValue(i.TemplateManagerDoctypeDB)
        i.TemplateManagerImageDB = ConvertKonfigValue(i.TemplateManagerImageDB)
        i.TemplateManagerTrainingspfad = ConvertKonfigValue(i.TemplateManagerTrainingspfad)
        i.TemplateManagerEmail = ConvertKonfigValue(i.TemplateManagerEmail)
        i.PdfEncryptionUserpass = ConvertKonfigValue(i.PdfEncryptionUserpass)
        i.PdfEncryptionOwnerPass = ConvertKonfigValue(i.PdfEncryptionOwnerPass)
        i.tifCompression = ConvertKonfigValue(i.tifCompression)
        i.ESMScriptFileTempStorePath = ConvertKonfigValue(i.ESMScriptFileTempStorePath)
        i.tm = ConvertKonfigValue(i.tm)
        i.DataExchanger = ConvertKonfigValue(i.DataExchanger)
        i.ESMFile = ConvertKonfigValue(i.ESMFile)
        i.LDAPHomeDirExchange = ConvertKonfigValue(i.LDAPHomeDirExchange)
        i.BC6IsJobSplitterValue = ConvertKonfigValue(i.BC6IsJobSplitterValue)
        i.BC5IsJobSplitterValue = ConvertKonfigValue(i.BC5IsJobSplitterValue)
        i.BC4IsJobSplitterValue = ConvertKonfigValue(i.BC4IsJobSplitterValue)
        i.BC3IsJobSplitterValue = ConvertKonfigValue(i.BC3IsJobSplitterValue)
        i.BC2IsJobSplitterValue = ConvertKonfigValue(i.BC2IsJobSplitterValue)
        i.BC1IsJobSplitterValue = ConvertKonfigValue(i.BC1IsJobSplitterValue)
        i.EmbeddFileExtension = ConvertKonfigValue(i.EmbeddFileExtension)
        i.EmbeddFileEmbeddedFilename = ConvertKonfigValue(i.EmbeddFileEmbeddedFilename)
        i.ZUGFeRD_Profil = ConvertKonfigValue(i.ZUGFeRD_Profil)
        ' Returns the parameter after all reassignments, so a caller can use the call directly in
        ' an assignment.
        Return i

    End Function

    'EVVOZO-Changes-START
    Public Function EVVOZO_UpdateDocumentStatus(doctypeID As Integer, IPASuiteID As String, MICLAS_Vorgangsnummer As String, ByRef newStatus As String) As OperationalResult(Of String)

        ' The result is filled in on each exit path below. Every branch returns explicitly, so the
        ' function never falls through to its end.
        Dim result As New OperationalResult(Of String)

        'get document id
        Dim tmpDocID As Integer = -1
        ' Doubles each single quote so the value stays inside the quoted SQL literal built below,
        ' e.g. O'Neil becomes O''Neil. Percent and underscore are left as they are, so they keep
        ' their LIKE wildcard meaning.
        Dim safeIPASuiteID As String = Replace(IPASuiteID, "'", "''")
        Dim safeVorgangsnummer As String = Replace(MICLAS_Vorgangsnummer, "'", "''")
        ' Keeps metadata rows whose value matches IPASuiteID and whose template belongs to a
        ' metadata group that also has a set holding a value matching the Vorgangsnummer. It then
        ' groups those rows by documentid, giving one group per matching document. No wildcards
        ' are added around the inputs, so an input without % or _ must match the stored value as a
        ' whole.
        Dim searchClause As String = "Select id, count(*) from metadata where value LIKE " & Chr(39) & safeIPASuiteID & Chr(39) & " and metadatatemplateid in (Select metadatatemplate.id from metadatatemplate, metadataset, metadata where metadataset.metadatageroupid = metadatatemplate.metadatageroupid and metadata.metadatasetid = metadataset.id and metadata.value LIKE " & Chr(39) & safeVorgangsnummer & Chr(39) & ") and value LIKE " & Chr(39) & safeIPASuiteID & Chr(39) & " and metadatatemplateid in (Select metadatatemplate.id from metadatatemplate, metadataset, metadata where metadataset.metadatageroupid = metadatatemplate.metadatageroupid and metadata.metadatasetid = metadataset.id and metadata.value LIKE " & Chr(39) & safeVorgangsnummer & Chr(39) & ") group by documentid"
        Dim opr0 As OperationalResult(Of String) = SelectMultipleValuesFromDB(searchClause, 1)
        ' Only a result holding exactly one entry is accepted. No match takes the Else branch, and
        ' so do several entries, for example two documents that both carry the same pair of
        ' values. In both cases the method fails before anything is written.
        If opr0.ResultList.Count = 1 Then
            ' CInt throws on a non-numeric entry instead of producing a failed result, so this
            ' conversion sits outside the OperationalResult error path.
            tmpDocID = CInt(opr0.ResultList(0))
        Else

            ' The text "DocumentID not found" is reused on every failure path in this method,
            ' including paths that have nothing to do with the document search. Callers can
            ' therefore only rely on Success to tell the cases apart.
            result.Success = False
            result.Result = "DocumentID not found"
            Return result

        End If

        'get metadatatemplateID of Dokumentstatus
        Dim tmpMetadatatemplateID As Integer = -1
        ' The template lookup runs only after the document has been resolved. If
        ' GetAllMetadataFromDoctype reports failure, the loop is skipped and the id stays -1,
        ' which the > 0 check below turns into a failure.
        Dim metadataResult As OperationalResult(Of String) = GetAllMetadataFromDoctype(doctypeID)
        If metadataResult.Success Then
            ' Items are typed as Object, so metadataName and metadataid are resolved by late
            ' binding at run time. An item without those members throws instead of being skipped.
            For Each metadataTemplate As Object In metadataResult.ResultObjectList
                ' The name must equal "Dokumentstatus" as a whole string. The first match wins and
                ' Exit For ends the scan, so a later template with the same name is never used.
                If metadataTemplate.metadataName = "Dokumentstatus" Then
                    ' The template id must come out greater than zero for the write to happen, so
                    ' a template stored with id 0 is treated the same as a missing one.
                    tmpMetadatatemplateID = CInt(metadataTemplate.metadataid)
                    Exit For
                End If
            Next
        End If

        'set new status
        If tmpMetadatatemplateID > 0 Then

            ' The template id is derived from doctypeID, while the document id comes from the
            ' metadata search, and the two are obtained independently. The caller must therefore
            ' pass the doctype that document actually uses, or the write targets a template
            ' outside that document's own set.
            Dim tmpOpR As OperationalResult(Of String) = EditWertForMetadataAndDoc(tmpMetadatatemplateID, tmpDocID, newStatus)

            If tmpOpR.Success = True Then

                result.Success = True
                ' On success Result carries the document id as text, e.g. 1523 becomes "1523", not
                ' the status value that was written.
                result.Result = CStr(tmpDocID)
                Return result

            Else

                ' A failed edit is reported with the same text as a missing document.
                result.Success = False
                result.Result = "DocumentID not found"
                Return result

            End If

        Else

            ' Reached when the doctype has no template named "Dokumentstatus" or when the doctype
            ' metadata lookup failed.
            result.Success = False
            result.Result = "DocumentID not found"
            Return result

        End If

    End Function

    ''' <summary>
    ''' Follows the same flow as EVVOZO_UpdateDocumentStatus, but targets the template named "Daten
    ''' Zeitraum Zeitraum bis 2" and writes newDate. newDate is passed on as a plain string with no
    ''' parsing or format check, so the caller decides the stored date format.
    ''' </summary>
    Public Function EVVOZO_UpdateFibuDatum2(doctypeID As Integer, IPASuiteID As String, MICLAS_Vorgangsnummer As String, ByRef newDate As String) As OperationalResult(Of String)

        ' As in the status update, every branch below fills this result and returns it.
        Dim result As New OperationalResult(Of String)

        'get document id
        Dim tmpDocID As Integer = -1
        ' Same quote doubling as in the status update: it keeps each value inside its SQL literal,
        ' while % and _ still act as LIKE wildcards.
        Dim safeIPASuiteID As String = Replace(IPASuiteID, "'", "''")
        Dim safeVorgangsnummer As String = Replace(MICLAS_Vorgangsnummer, "'", "''")
        ' The search text is identical to the one in EVVOZO_UpdateDocumentStatus, so for the same
        ' pair of inputs both methods resolve the same document or fail in the same way.
        Dim searchClause As String = "Select id, count(*) from metadata where value LIKE " & Chr(39) & safeIPASuiteID & Chr(39) & " and metadatatemplateid in (Select metadatatemplate.id from metadatatemplate, metadataset, metadata where metadataset.metadatageroupid = metadatatemplate.metadatageroupid and metadata.metadatasetid = metadataset.id and metadata.value LIKE " & Chr(39) & safeVorgangsnummer & Chr(39) & ") and value LIKE " & Chr(39) & safeIPASuiteID & Chr(39) & " and metadatatemplateid in (Select metadatatemplate.id from metadatatemplate, metadataset, metadata where metadataset.metadatageroupid = metadatatemplate.metadatageroupid and metadata.metadatasetid = metadataset.id and metadata.value LIKE " & Chr(39) & safeVorgangsnummer & Chr(39) & ") group by documentid"
        Dim opr0 As OperationalResult(Of String) = SelectMultipleValuesFromDB(searchClause, 1)
        ' Exactly one entry is required. Zero entries or several matching documents end here with
        ' a failure and no write.
        If opr0.ResultList.Count = 1 Then
            ' A non-numeric entry makes CInt throw rather than return a failed result.
            tmpDocID = CInt(opr0.ResultList(0))
        Else

            ' This fixed text also appears on the two later failure paths, so it does not by
            ' itself mean the document search failed.
            result.Success = False
            result.Result = "DocumentID not found"
            Return result

        End If

        'get metadatatemplateID of the date field
        Dim tmpMetadatatemplateID As Integer = -1
        ' doctypeID is used only to find the date template. If the lookup fails, the id stays -1
        ' and the method returns a failure.
        Dim metadataResult As OperationalResult(Of String) = GetAllMetadataFromDoctype(doctypeID)
        If metadataResult.Success Then
            For Each metadataTemplate As Object In metadataResult.ResultObjectList
                ' Whole-string comparison that includes the inner spaces and the trailing 2. If
                ' the field is renamed in the doctype, every call fails with the
                ' document-not-found text.
                If metadataTemplate.metadataName = "Daten Zeitraum Zeitraum bis 2" Then
                    ' Exit For keeps the first template with this name, so only that template's
                    ' value is ever changed.
                    tmpMetadatatemplateID = CInt(metadataTemplate.metadataid)
                    Exit For
                End If
            Next
        End If

        'set new date
        If tmpMetadatatemplateID > 0 Then

            ' Writes newDate into the value of the found template on the resolved document. The
            ' template and the document are paired only through the doctypeID the caller passed.
            Dim tmpOpR As OperationalResult(Of String) = EditWertForMetadataAndDoc(tmpMetadatatemplateID, tmpDocID, newDate)

            If tmpOpR.Success = True Then

                ' On success Result holds the document id as text, not the date that was written.
                result.Success = True
                result.Result = CStr(tmpDocID)
                Return result

            Else

                ' An unsuccessful edit is reported with the same text as a missing document, so
                ' callers cannot tell the two apart from Result.
                result.Success = False
                result.Result = "DocumentID not found"
                Return result

            End If

        Else

            ' Reached when the doctype has no date template with that exact name or when its
            ' metadata lookup failed.
            result.Success = False
            result.Result = "DocumentID not found"
            Return result

        End If

    End Function
    'EVVOZO-Changes-END

End Class
