' Reads and writes a document store's tables (documents, boxes, rooms, templates, metadata, logs,
' configuration) through one DBConnector. Each public method builds a SQL string, which
' LocalTranslator or LocalTranslatorLogging encrypts with Encoder and hands to the connector. The
' connector returns every selected field as one flat string list, which methods slice by a fixed
' column count into result objects. SetLocalDB or SetCloudDB must run first, because they create
' dbc and set the localdb flag that several readers check. Account-scoped statements filter on the
' AccountID field, and locks and reports record UserID. Names, texts and versions pass through
' EscapeProblematicCharacters before being quoted into statements.
Imports ipa_api_service.sellenex.ipadbconnect.objects
Imports connect.sellenex.connect
Imports pelvozo.logging
Imports System.Text.RegularExpressions
Imports pelvozo
Imports System.Globalization
Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization

Namespace Global.ipa_api_service.sellenex.ipadbconnect


    ''' <summary>
    ''' One instance holds one connection and one account/user context. The order of calls matters:
    ''' the connection setters must run before any query, and every method reads the AccountID and
    ''' UserID fields rather than taking them as arguments.
    ''' </summary>
    Public Class IPA_API

        ''' <summary>
        ''' -1 means no account context. GenerateCryptoKey returns an empty key for it, and
        ''' account-filtered statements then compare accID with '-1'.
        ''' </summary>
        Dim AccountID As Integer = -1
        ''' <summary>
        ''' Created only by SetLocalDB or SetCloudDB. Methods that don't first check localdb
        ''' dereference it directly, so they throw a NullReferenceException if neither setter has
        ''' run.
        ''' </summary>
        Dim dbc As DBConnector
        ''' <summary>
        ''' Set from the result of the connection test. Readers built on LocalTranslator return
        ''' empty objects or lists while it is False. Many LocalTranslatorLogging-based methods
        ''' query without checking it.
        ''' </summary>
        Dim localdb = False

        ''' <summary>
        ''' Encrypts every SQL string before DBConnector sees it. It is created once in the
        ''' constructor with a fixed key and shared by all queries of the instance.
        ''' </summary>
        Dim Encoder As Cryptography
        Dim ExportImportDecoder As Cryptography
        ''' <summary>
        ''' Written as the lock holder by LockDocument and as the reporting user by
        ''' AddReportForDocID. It stays -1 until something sets it.
        ''' </summary>
        Dim UserID As Integer = -1

        ''' <summary>
        ''' With querytype 1, returns the selected field values as one flat list. With 2, executes
        ''' the statement and returns an empty list. Any other querytype runs nothing and returns
        ''' the empty list it started with.
        ''' </summary>
        Private Function LocalTranslator(sql As String, querytype As Integer) As List(Of String)
            Dim retLst As New List(Of String)
            Select Case querytype
                Case 1 'Typ: SELECT
                    ' Values arrive row after row in a single list. This is why callers address a
                    ' field as column + columnCount * row, e.g. the third field of the second row
                    ' of a 4-column result is index 6.
                    retLst = dbc.GetAllFields(Encoder.EncryptData(sql))
                Case 2 'Typ: INSERT/UPDATE/DELETE
                    dbc.Execute(Encoder.EncryptData(sql))
            End Select
            Return retLst
        End Function

        ''' <summary>
        ''' Same dispatch as LocalTranslator, but it returns the connector's OperationalResult, so
        ''' callers get Success, HasError and messages instead of a bare list. An unknown querytype
        ''' returns a freshly constructed result without touching the database.
        ''' </summary>
        Private Function LocalTranslatorLogging(sql As String, querytype As Integer) As OperationalResult(Of String)
            Dim retLst As New OperationalResult(Of String)
            Select Case querytype
                Case 1 'Typ: SELECT
                    ' Both branches replace retLst with the connector's own result object. The
                    ' flags and ResultList therefore come entirely from DBConnector.
                    retLst = dbc.GetAllFieldsLogging(Encoder.EncryptData(sql))
                Case 2 'Typ: INSERT/UPDATE/DELETE
                    retLst = dbc.ExecuteLogging(Encoder.EncryptData(sql))
            End Select
            Return retLst
        End Function

        ''' <summary>
        ''' Only the two Cryptography instances are built here. No connection exists until
        ''' SetLocalDB or SetCloudDB is called, so the object cannot query straight after
        ''' construction.
        ''' </summary>
        Public Sub New()
            Encoder = New Cryptography("<ENCODER_KEY>", "1")
            ExportImportDecoder = New Cryptography("<EXPORT_IMPORT_KEY>", "1")
        End Sub

        ''' <summary>
        ''' Builds a connector for the given host and port and returns whether it passed its
        ''' connection test. The same value is stored in localdb, so a False return still leaves a
        ''' constructed, untested-good dbc in place.
        ''' </summary>
        Public Function SetLocalDB(servername As String, port As Integer, Optional use_ssl As Boolean = True) As Boolean
            ' Only server name and port come from the caller. The credentials and database details
            ' are passed as an encrypted string that DBConnector interprets.
            dbc = New DBConnector(servername, port, "<ENCRYPTED_LOCAL_CONNECTION_INFO>")
            ' use_ssl chooses which test decides localdb: TestConnectionSSL by default,
            ' TestConnectionTCP when False. The other test is never run.
            If use_ssl = True Then
                If dbc.TestConnectionSSL = True Then
                    localdb = True
                Else
                    localdb = False
                End If
            Else
                If dbc.TestConnectionTCP = True Then
                    localdb = True
                Else
                    localdb = False
                End If
            End If
            Return localdb
        End Function

        ''' <summary>
        ''' Only server value 1 is handled. Any other value sets localdb False and leaves dbc as it
        ''' was, which may be a connector from an earlier call. Declared without a return type, so
        ''' the Boolean is returned as Object.
        ''' </summary>
        Public Function SetCloudDB(Optional server As Integer = 1)
            If server = 1 Then
                ' The cloud connection is always checked over SSL; this setter has no TCP path.
                dbc = New DBConnector("cloud-db.example", "3306", "<ENCRYPTED_CLOUD_CONNECTION_INFO>")
                If dbc.TestConnectionSSL = True Then
                    localdb = True
                Else
                    localdb = False
                End If
            Else
                localdb = False
            End If
            Return localdb
        End Function

        ''' <summary>
        ''' Returns the licensekey column of the current account as the first ResultList entry. An
        ''' empty ResultList means no _accounts row has Aid equal to AccountID.
        ''' </summary>
        Public Function GetLicenseKeyFromAccount() As OperationalResult(Of String)
            Dim response As OperationalResult(Of String) = LocalTranslatorLogging("SELECT licensekey FROM _accounts WHERE Aid='" & AccountID & "';", 1)
            Return response
        End Function

        ''' <summary>
        ''' The key is escaped before quoting. The UPDATE touches only the row of the current
        ''' AccountID.
        ''' </summary>
        Public Function EditLicenseKeyToAccount(ByVal Licensekey As String) As OperationalResult(Of String)
            Dim response As OperationalResult(Of String) = LocalTranslatorLogging("UPDATE _accounts SET licensekey='" & EscapeProblematicCharacters(Licensekey) & "' WHERE Aid='" & AccountID & "';", 2)
            Return response
        End Function

        ''' <summary>
        ''' The key is cleared by writing an empty string; the account row and its other columns
        ''' stay.
        ''' </summary>
        Public Function DeleteLicenseKeyToAccount() As OperationalResult(Of String)
            Dim response As OperationalResult(Of String) = LocalTranslatorLogging("UPDATE _accounts SET licensekey='' WHERE Aid='" & AccountID & "';", 2)
            Return response
        End Function

        Public Function Authenticate(username As String, password As String) As Boolean
            AccountID = -1
            Return True
        End Function

        ''' <summary>
        ''' Returns the account's settings as a single GlobalAccountSettings in ResultObjectList. On
        ''' first use it creates the _settings row from defaults, so later calls read stored values
        ''' instead of inferring them.
        ''' </summary>
        Public Function GetGlobalAccountSettings() As OperationalResult(Of String)
            Dim retVal As New OperationalResult(Of String)
            Dim gob As New GlobalAccountSettings

            Dim oResult As OperationalResult(Of String) = LocalTranslatorLogging("SELECT DocStoreInDB, DeactivateUserNotifications, StoreFilesEncrypted FROM _settings WHERE accID='" & AccountID & "';", 1)
            ' An empty result means no settings row exists yet for this account. A failed query
            ' also yields an empty list and takes the same path, which then inserts defaults.
            If oResult.ResultList.Count = 0 Then
                ' The storage mode is inferred from existing documents. If any document of the
                ' account has a subfolder other than '-1', files are treated as stored outside the
                ' database.
                Dim resultcheck As OperationalResult(Of String) = LocalTranslatorLogging("SELECT Did FROM _docs WHERE subfolder<>'-1' AND accID='" & AccountID & "';", 1)
                If resultcheck.ResultList.Count > 0 Then
                    ' Example: one document with subfolder '3' sets DocStoreInDB False; if all
                    ' documents have subfolder '-1', or there are none, DocStoreInDB becomes True.
                    gob.DocStoreInDB = False 'Docs are stored locally because some docs are stored in a slot other than -1
                Else
                    gob.DocStoreInDB = True 'Docs are stored in the database (in slot -1)
                End If
                gob.DeactivateUserNotifications = False
                ' The values chosen above are then inserted as 0/1 via ConvertBoolToInt. Because
                ' the row now exists, the next call takes the Else branch and reads them back.
                gob.StoreFilesEncrypted = False
                'we need to insert the data to db for got creation of settings, for not, the gui will start to create a documentstore
                LocalTranslatorLogging("INSERT INTO _settings (accID, DocStoreInDB, DeactivateUserNotifications, StoreFilesEncrypted) VALUES ('" & AccountID & "', '" & ConvertBoolToInt(gob.DocStoreInDB) & "', '" & ConvertBoolToInt(gob.DeactivateUserNotifications) & "', '" & ConvertBoolToInt(gob.StoreFilesEncrypted) & "');", 2)
            Else
                ' CType follows VB's string-to-Boolean rules, so stored numeric text such as "0"
                ' or "1" becomes False or True. The three values are read by position in the order
                ' of the SELECT.
                gob.DocStoreInDB = CType(oResult.ResultList(0), Boolean)
                gob.DeactivateUserNotifications = CType(oResult.ResultList(1), Boolean)
                gob.StoreFilesEncrypted = CType(oResult.ResultList(2), Boolean)
            End If
            ' ResultList of the returned object stays empty; callers read the settings object from
            ' ResultObjectList.
            retVal.ResultObjectList.Add(gob)
            Return retVal
        End Function

        ''' <summary>
        ''' Overwrites the version column of the current account with the given text. The new value
        ''' is not compared with the stored one.
        ''' </summary>
        Public Function SetVersion(newVersion As String) As OperationalResult(Of String)
            'Which Version can the user afford? Should possibly have a different SQL-Statement for every field possible? => Risk: UserA has a newer version than UserB and accidently reinitiates fields in the db
            Dim RetBool = LocalTranslatorLogging("UPDATE _accounts SET version='" & EscapeProblematicCharacters(newVersion) & "' WHERE Aid='" & AccountID & "';", 2)
            Return RetBool
        End Function

        ''' <summary>
        ''' Selects a half-open status range: status &gt;= LowerStatus and status &lt; UpperStatus.
        ''' For example 0 and 8000000 return every document below the 8000000 band that
        ''' DeleteDocsAfterDoctypeDate uses for deleted documents. With localdb False the result is
        ''' an empty list.
        ''' </summary>
        Public Function GetAllDocsWithStatus(LowerStatus As Integer, UpperStatus As Integer) As List(Of Integer)
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT did FROM _docs WHERE status >='" & LowerStatus & "' AND status <'" & UpperStatus & "';", 1)
            End If
            ' Each string id is converted to Integer through the lambda's Integer parameter and
            ' Convert.ToInt32. A non-numeric value throws.
            Return retLst.ConvertAll(Function(i As Integer) Convert.ToInt32(i))
        End Function

        ''' <summary>
        ''' Loads one _docs row into a DocObject by position. When localdb is False it returns an
        ''' unfilled DocObject.
        ''' </summary>
        Public Function GetDocInfo(docid As Integer) As DocObject
            Dim dummy As New DocObject
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT Did, originalname, createdate, status, createhash, isinbox, isinworkflow, doctypesID, subfolder, path, thumbnailpath, isinroom, IsInViewDataset FROM _docs WHERE Did='" & docid & "';", 1)
                ' One row is assumed. For an unknown docid, retLst(0) throws
                ' ArgumentOutOfRangeException; an empty object is not returned in that case.
                dummy.ID = retLst(0)
                dummy.originalname = retLst(1)
                dummy.createdate = retLst(2)
                dummy.status = retLst(3)
                dummy.createhash = retLst(4)
                ' Empty strings stand for NULL columns and become -1. EditDoc and
                ' SetBoxForDocumentDoc turn the same -1 back into SQL NULL, so a round trip keeps
                ' "no box".
                If retLst(5) <> "" Then
                    dummy.isinbox = retLst(5)
                Else
                    dummy.isinbox = -1
                End If
                dummy.isinworkflow = retLst(6)
                ' doctypesID, isinroom and IsInViewDataset follow the same empty-to--1 rule.
                ' isinworkflow, subfolder and the paths are copied as stored.
                If retLst(7) <> "" Then
                    dummy.doctypesID = retLst(7)
                Else
                    dummy.doctypesID = -1
                End If
                dummy.subfolder = retLst(8)
                dummy.path = retLst(9)
                dummy.thumbnailpath = retLst(10)
                If retLst(11) <> "" Then
                    dummy.isinroom = retLst(11)
                Else
                    dummy.isinroom = -1
                End If
                If retLst(12) <> "" Then
                    dummy.IsInViewDataset = retLst(12)
                Else
                    dummy.IsInViewDataset = -1
                End If
            End If
            Return dummy
        End Function

        ''' <summary>
        ''' The joins keep only locks whose document and user rows both exist. The query has no
        ''' account filter, so it lists locked documents of every account.
        ''' </summary>
        Public Function GetAllLockedDocs() As OperationalResult(Of String)
            Dim retLst As OperationalResult(Of String) = LocalTranslatorLogging("SELECT Did FROM _docs d INNER JOIN _docsinuse diu ON d.Did=diu.docID INNER JOIN _users u ON diu.userID=u.Uid;", 1)
            Return retLst
        End Function

        ''' <summary>
        ''' Writes the current stored version of a document to filepath and then takes or checks the
        ''' edit lock. ResultList(0) is "False" when this caller now holds the lock, or "True"
        ''' followed by the holder's userID when another recently seen user holds it. A duplicate
        ''' check runs afterwards and appends warnings to ResultMessage.
        ''' </summary>
        Public Function GetFileFromCloudDocStore(ByVal docID As Integer, filepath As String) As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            Try
                ' The key comes from GenerateCryptoKey, so it depends on the current account's
                ' name; files stored under another account use a different key.
                Dim CloudEncoder = New Cryptography(GenerateCryptoKey(), "1")
                ' A NULL timestamp marks the current version of a stored file. Older versions
                ' carry a timestamp, which FixVersionTimestampError and
                ' FixVersionOldTimestampErrorNoNULLTimestamp maintain.
                Dim oResult As OperationalResult(Of String) = LocalTranslatorLogging("SELECT file, cID  FROM _cloudstore WHERE docID='" & docID & "' AND timestamp IS NULL;", 1)
                ' Returning here passes the failed query result through: no file is written, no
                ' lock is taken and no duplicate check runs.
                If Not oResult.Success Then
                    Return oResult
                End If
                ' The head of the content comes from _cloudstore.file. If no current version
                ' exists, ResultList(0) throws, and the Catch below reports it.
                Dim fname As String = oResult.ResultList(0)
                ' Larger contents are stored as chunks. Ordering by orderNum ascending restores
                ' their sequence, and each chunk is appended to the head value.
                Dim retLst As OperationalResult(Of String) = LocalTranslatorLogging("SELECT splittedcontent FROM _cloudsplittedfiles csf INNER JOIN _cloudstore cs ON csf.csID=cs.cID WHERE cs.docID='" & docID & "' AND timestamp IS NULL ORDER BY orderNum ASC;", 1)

                If retLst.ResultList.Count > 0 Then
                    For Each item As String In retLst.ResultList
                        fname = fname & item
                    Next
                End If
                Dim decodedContent As String
                ' Four decodings are tried in order: base64 then decrypt, decrypt as is, base64
                ' only, and finally the raw text. The first that doesn't throw is used, so content
                ' stored in any of these forms is accepted.
                Try
                    decodedContent = CloudEncoder.DecryptData(System.Text.Encoding.Default.GetString(Convert.FromBase64String(fname)))
                Catch ex As Exception
                    Try
                        decodedContent = CloudEncoder.DecryptData(fname)
                    Catch ex2 As Exception
                        Try
                            decodedContent = System.Text.Encoding.Default.GetString(Convert.FromBase64String(fname))
                        Catch ex3 As Exception
                            decodedContent = fname
                        End Try
                    End Try
                End Try
                ' Encoding.Default is used both when turning base64 bytes into text above and here
                ' when turning the text back into bytes, so both directions use the same encoding.
                Dim temptext As Byte() = System.Text.Encoding.Default.GetBytes(decodedContent)
                ' File.WriteAllBytes creates or overwrites the file at filepath.
                File.WriteAllBytes(filepath, temptext)

                'Ablauf-Lock aus Liste und dann erst DocumentLocking starten:
                Dim response As OperationalResult(Of String) = LocalTranslatorLogging("SELECT diuID FROM _docsinuse WHERE docID='" & docID & "';", 1)
                ' No lock row exists: the current user takes the lock, and "False" (not held by
                ' someone else) becomes the first ResultList entry. The Boolean is stored as its
                ' string form because the list holds strings.
                If response.ResultList.Count = 0 Then
                    LockDocument(docID)
                    ReturnValue.ResultList.Add(False)
                Else
                    ' An existing lock counts as active only if its holder was seen within the
                    ' last five minutes. FixDocsInUseByOfflineUsers uses the same five-minute
                    ' window.
                    Dim response2 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT diuID, userID FROM _docsinuse diu INNER JOIN _users u ON u.Uid=diu.userID WHERE diu.docID='" & docID & "' AND  u.lastseen>= NOW() - INTERVAL 5 MINUTE;", 1)
                    If response2.ResultList.Count > 0 Then
                        'Function Doc_LockDocument schlägt fehl
                        ReturnValue.ResultList.Add(True)
                        ' The query returns diuID and userID per row, so index 1 is the userID of
                        ' the first active lock.
                        ReturnValue.ResultList.Add(response2.ResultList(1))
                    Else
                        'Ablauf-Lock aus Liste und dann erst DocumentLocking starten:
                        LocalTranslatorLogging("DELETE FROM _docsinuse WHERE diuID='" & response.ResultList(0) & "';", 2)
                        ' The stale lock row found by the first query was deleted just before.
                        ' LockDocument can therefore insert a fresh lock for the current user.
                        ReturnValue.ResultList.Add(False)
                        LockDocument(docID)
                    End If
                End If
            Catch ex As Exception
                ' An exception only sets the error flags and message. Execution continues with the
                ' duplicate check below, which is outside this Try.
                ReturnValue.HasError = True
                ReturnValue.Success = False
                ReturnValue.HasException = True
                ReturnValue.ResultMessage = ex.Message
            End Try

            '[09.04.2024] - Implemented Duplicate Check
            Dim oResult2 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT dtmw.dtmID, Wert FROM _doctypemetawerte dtmw INNER JOIN _docs d ON dtmw.docID=d.Did INNER JOIN _doctypemeta dtm ON dtmw.dtmID=dtm.dtmID WHERE d.Did='" & docID & "' AND dtm.CheckDuplicate ='1';", 1)
            ' Maps another document's id to how many of this document's checked values it shares.
            Dim DuplicateCheck As New Dictionary(Of Integer, Integer)

            'CheckDuplicate = ... Divided by 2 because the ResultListCount is [_doctypewerte-ID, _doctypewerte-Wert, _doctypewerte-ID, _doctypewerte-Wert, ...]
            Dim TotalMetaItemsCount As Double = oResult2.ResultList.Count / 2

            ' The For step of 1 plus the increment inside make i visit 1, 3, 5, …, so i-1
            ' addresses the dtmID and i its value. Example: ['4','A','7','B'] is read as (4,'A')
            ' and then (7,'B').
            For i = 0 To oResult2.ResultList.Count - 1
                i = i + 1
                'Check if Wert is not null or empty
                If String.IsNullOrWhiteSpace(oResult2.ResultList(i)) Then 'Value is empty or null
                    'there should not be an empty value but if... do nothing
                Else
                    'Every docID (that is not "this" docID) found gets shortlisted ([[docID:countIfDuplicate],...])
                    'Get all docIDs Where the duplicateField(_doctypemeta.dtmID) matches and the value(_doctypemetawerte.Wert) as well
                    Dim oResult3 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT dtmw.docID FROM _doctypemetawerte dtmw INNER JOIN _docs d ON dtmw.docID=d.Did WHERE dtmw.dtmID='" & oResult2.ResultList(i - 1) & "' AND dtmw.Wert='" & EscapeProblematicCharacters(oResult2.ResultList(i)) & "'AND d.status<'8000000' AND NOT dtmw.docID='" & docID & "';", 1)

                    ' The query above already excludes deleted documents (status 8000000 and
                    ' above) and this document itself, so every id counted here is another live
                    ' document.
                    For Each item In oResult3.ResultList
                        ' item is a string id, and VB converts it to the dictionary's Integer key.
                        ' Each match with one checked field adds one to that document's count.
                        If DuplicateCheck.ContainsKey(item) Then 'Duplicate was already found then
                            Dim foundCount As Integer
                            DuplicateCheck.TryGetValue(item, foundCount)
                            DuplicateCheck(item) = foundCount + 1
                        Else 'This docID has not yet been added to the DuplicateCheck Dictionary
                            DuplicateCheck.Add(item, 1)
                        End If
                    Next
                End If
            Next

            'For each shortlisted docID that has been returned exactly as often as there are _doctypemeta that should be checked (CheckDuplicate = ...), add a warning

            For Each item In DuplicateCheck
                ' Example: two checked fields give TotalMetaItemsCount 2. A document matching both
                ' values reaches count 2 and is reported; one matching a single value stays at 1
                ' and is not.
                If item.Value = TotalMetaItemsCount Then 'A docID has been found that was exactly "TotalMetaItemsCount" times in the DuplicateCheck Dictionary => every meta was equal to its meta of the original document => It's a Duplicate!
                    ' Warnings are appended one per line, after any exception message set earlier
                    ' in this method.
                    ReturnValue.ResultMessage = ReturnValue.ResultMessage & "Potential_Duplicate_docID='" & item.Key & "'" & vbNewLine
                End If
            Next
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Confirms the document exists, then inserts a lock row for UserID. It does not look for
        ''' an existing lock; GetFileFromCloudDocStore does that before calling it.
        ''' </summary>
        Public Function LockDocument(DocID As Integer) As OperationalResult(Of String)
            Dim retlist As OperationalResult(Of String) = LocalTranslatorLogging("SELECT Did FROM _docs WHERE Did='" & DocID & "';", 1)
            If retlist.ResultList.Count > 0 Then 'Sanity-Check -> Is the doc really existent?
                Dim MyRetBool As OperationalResult(Of String) = LocalTranslatorLogging("INSERT INTO _docsinuse (docID, userID) VALUES ('" & DocID & "', '" & UserID & "');", 2)
                Return MyRetBool
            Else
                ' A missing document gives Success False with no message and no HasError.
                Dim MyRetBool As New OperationalResult(Of String)
                MyRetBool.Success = False
                Return MyRetBool
            End If
        End Function

        ''' <summary>
        ''' Updates the document row and, unless both texts are empty, its text row. A failed step
        ''' returns that step's result at once; exceptions become error flags.
        ''' </summary>
        Public Function EditDoc(DocID As Integer, NewDocObject As DocObject, TextObject As DocTextObject) As OperationalResult(Of String)
            Dim retbool As New OperationalResult(Of String)
            Try
                Dim tempinb As String
                ' -1 is the "no box" value produced by GetDocInfo and is written as SQL NULL.
                ' Other values are quoted.
                If NewDocObject.isinbox = -1 Then
                    tempinb = "NULL"
                Else
                    tempinb = "'" & NewDocObject.isinbox & "'"
                End If

                Dim tempinr As String
                If NewDocObject.isinroom = -1 Then
                    tempinr = "NULL"
                Else
                    tempinr = "'" & NewDocObject.isinroom & "'"
                End If

                ' The status<8000000 condition leaves deleted documents untouched. subfolder, path
                ' and thumbnailpath are not part of this update.
                retbool = LocalTranslatorLogging("UPDATE _docs SET originalname='" & EscapeProblematicCharacters(NewDocObject.originalname) & "', status='" & NewDocObject.status & "', isinbox=" & tempinb & ", isinworkflow='" & NewDocObject.isinworkflow & "', doctypesID='" & NewDocObject.doctypesID & "', isinroom=" & tempinr & " WHERE Did='" & DocID & "' AND status<8000000;", 2)
                If Not retbool.Success Then
                    Return retbool
                End If

                'IF NO TEXT ... WHY NOT WRITE NO TEXT
                If TextObject.text = "" And TextObject.headertext = "" Then
                    ' Both texts empty: the stored text row is kept instead of being blanked, and
                    ' the document update's result is returned.
                    Return retbool
                End If

                Dim temptext As String = EscapeProblematicCharacters(TextObject.text)
                Dim tempheader As String = EscapeProblematicCharacters(TextObject.headertext)
                ' The join on _docs applies the same deleted-status guard to the text row. Both
                ' values are escaped before quoting.
                retbool = LocalTranslatorLogging("UPDATE _docstext dt INNER JOIN _docs d ON dt.docsID=d.Did SET dt.text='" & temptext & "', dt.headertext='" & tempheader & "' WHERE d.status<'8000000' AND dt.docsID='" & DocID & "';", 2)
                If Not retbool.Success Then
                    Return retbool
                End If
            Catch ex As Exception
                retbool.HasError = True
                retbool.Success = False
                retbool.HasException = True
                retbool.ResultMessage = ex.Message
            End Try
            Return retbool
        End Function

        ''' <summary>
        ''' Adds one _reporting entry for a document action identified by EditID. The entry is filed
        ''' under the document's own account.
        ''' </summary>
        Public Function AddReportForDocID(DocId As Integer, EditID As Integer, IsLoggedIn As Boolean, Optional additionalInfo As String = "") As OperationalResult(Of String)
            Dim RetBool As New OperationalResult(Of String)
            Try
                Dim userToInsert As String
                ' Without a login the user column is written as SQL NULL; otherwise the current
                ' UserID is quoted.
                If IsLoggedIn = True Then
                    userToInsert = "'" & UserID.ToString & "'"
                Else
                    userToInsert = "NULL"
                End If
                ' The account id is taken from the document row. An unknown DocId makes
                ' ResultList(0) throw, which the Catch turns into an error result.
                Dim oResult As OperationalResult(Of String) = LocalTranslatorLogging("SELECT accID FROM _docs WHERE Did='" & DocId & "';", 1)
                ' The timestamp is this process's local time, formatted as yyyy-MM-dd HH:mm:ss.
                RetBool = LocalTranslatorLogging("INSERT INTO _reporting (accID, docID, userID, timestamp, editID, additionalInfo) VALUES ('" & oResult.ResultList(0) & "', '" & DocId & "', " & userToInsert & ", '" & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & EditID & "', '" & EscapeProblematicCharacters(additionalInfo) & "');", 2)
            Catch ex As Exception
                RetBool.HasError = True
                RetBool.Success = False
                RetBool.HasException = True
                RetBool.ResultMessage = ex.Message
            End Try
            Return RetBool
        End Function

        ''' <summary>
        ''' The join requires the document row to exist. Only the first text row is read; no row
        ''' makes retLst(0) throw; localdb False returns an empty object.
        ''' </summary>
        Public Function GetDocText(docid As Integer) As DocTextObject
            Dim dummy As New DocTextObject
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT Sid, docsID, text, headertext FROM _docstext JOIN _docs ON _docstext.docsID = _docs.Did WHERE _docstext.docsID='" & docid & "';", 1)
                dummy.ID = retLst(0)
                dummy.DocID = retLst(1)
                dummy.text = retLst(2)
                dummy.headertext = retLst(3)
            End If
            Return dummy
        End Function

        ''' <summary>
        ''' Loads every template, then keeps only those whose two anchors are both set and both
        ''' occur in Fulltext. The kept templates are returned in ResultObjectList, with ResultList
        ''' cleared.
        ''' </summary>
        Public Function GetTemplateMatchesForBothAnkers(Fulltext As String) As OperationalResult(Of String)
            'Templatexist, and Templatejoins exist, so lets calculate a match!
            Dim ReturnValue As New OperationalResult(Of String)
            Try
                ReturnValue = LocalTranslatorLogging("SELECT * FROM _template;", 1)

                If Not ReturnValue.Success Then
                    Return ReturnValue
                End If

                Dim retLst = ReturnValue.ResultList
                If retLst.Count > 0 Then
                    ' Each _template row is 9 values wide, of which the first eight are mapped.
                    ' Example: 27 values give 3 templates starting at offsets 0, 9 and 18.
                    Dim columnCount As Integer = 9
                    Dim rowCount As Integer
                    rowCount = retLst.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New Template_Object
                        localNewItem.ID = retLst.Item(0 + (columnCount * listcount))
                        localNewItem.Name = retLst.Item(1 + (columnCount * listcount))
                        localNewItem.RefHeadertext = retLst.Item(2 + (columnCount * listcount))
                        localNewItem.RefFulltext = retLst.Item(3 + (columnCount * listcount))
                        localNewItem.anker1 = retLst.Item(4 + (columnCount * listcount))
                        localNewItem.anker2 = retLst.Item(5 + (columnCount * listcount))
                        localNewItem.active = retLst.Item(6 + (columnCount * listcount))
                        localNewItem.doctypeID = retLst.Item(7 + (columnCount * listcount))
                        ReturnValue.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next
                End If
            Catch ex As Exception
                ReturnValue.HasError = True
                ReturnValue.Success = False
                ReturnValue.HasException = True
                ReturnValue.ResultMessage = ex.Message
            End Try

            ' Raw values are dropped so callers only see objects. This also runs after an
            ' exception, filtering whatever was parsed before it. The early Return above skips it.
            ReturnValue.ResultList.Clear()
            Dim tempList As New List(Of Object)
            For Each item As Template_Object In ReturnValue.ResultObjectList
                ' String.Contains is an ordinal, case-sensitive search, so each anchor must appear
                ' in Fulltext exactly as stored.
                If Not String.IsNullOrEmpty(item.anker1) AndAlso Not String.IsNullOrEmpty(item.anker2) AndAlso Fulltext.Contains(item.anker1) And Fulltext.Contains(item.anker2) Then
                    'filter to templates with anchors
                    'filter to templates that contain local page anchors
                    tempList.Add(item)
                End If
            Next
            ReturnValue.ResultObjectList.Clear()
            ReturnValue.ResultObjectList = tempList

            Return ReturnValue
        End Function

        ''' <summary>
        ''' Maps the _templatematches rows of one document into TemplateMatch_Object items, reading
        ''' rows five values wide. ResultList is cleared on every path except the early Return.
        ''' </summary>
        Public Function GetTemplateJoins(docID As Integer) As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            Try
                ReturnValue = LocalTranslatorLogging("SELECT * FROM _templatematches WHERE docID='" & docID & "';", 1)
                If Not ReturnValue.Success Then
                    Return ReturnValue
                End If
                Dim retLst = ReturnValue.ResultList
                If retLst.Count > 0 Then
                    Dim columnCount As Integer = 5
                    Dim rowCount As Integer
                    rowCount = retLst.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New TemplateMatch_Object
                        localNewItem.ID = retLst.Item(0 + (columnCount * listcount))
                        localNewItem.docID = retLst.Item(1 + (columnCount * listcount))
                        localNewItem.templateID = retLst.Item(2 + (columnCount * listcount))
                        localNewItem.confidence = retLst.Item(3 + (columnCount * listcount))
                        ReturnValue.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next
                End If
            Catch ex As Exception
                ReturnValue.HasError = True
                ReturnValue.Success = False
                ReturnValue.HasException = True
                ReturnValue.ResultMessage = ex.Message
            End Try

            ReturnValue.ResultList.Clear()

            Return ReturnValue

        End Function

        ''' <summary>
        ''' Inserts a match under the account of the referenced document. A docID with no document
        ''' row makes ResultList(0) throw, and this method has no Try.
        ''' </summary>
        Public Function AddTemplateMatch(ByVal tmatch As TemplateMatch_Object) As OperationalResult(Of String)

            ' en-US formatting keeps a decimal point, e.g. 0.85 is written as "0.85" rather than
            ' "0,85" under a culture with a decimal comma.
            Dim ci As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
            Dim oResult As OperationalResult(Of String) = LocalTranslatorLogging("SELECT accID FROM _docs WHERE Did='" & tmatch.docID & "';", 1)
            Dim RetVal As OperationalResult(Of String) = LocalTranslatorLogging("INSERT INTO _templatematches (docID, templateID, confidence, accID) VALUES ('" & tmatch.docID & "', '" & tmatch.templateID & "', '" & tmatch.confidence.ToString(ci) & "', '" & oResult.ResultList(0) & "');", 2)

            Return RetVal
        End Function

        ''' <summary>
        ''' Rewrites docID, templateID and confidence of the match whose matchID equals tmatch.ID.
        ''' The account column is left as it was. Confidence is formatted as in AddTemplateMatch.
        ''' </summary>
        Public Function EditTemplateMatch(ByVal tmatch As TemplateMatch_Object) As OperationalResult(Of String)

            Dim ci As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
            Dim RetVal As OperationalResult(Of String) = LocalTranslatorLogging("UPDATE _templatematches SET docID='" & tmatch.docID & "', templateID='" & tmatch.templateID & "', confidence='" & tmatch.confidence.ToString(ci) & "' WHERE matchID='" & tmatch.ID & "';", 2)

            Return RetVal
        End Function

        ''' <summary>
        ''' Selects templates that match by reference header text instead of anchors: RefHeadertext
        ''' set and both anchors empty. OnlyActive adds active='1'. Rows are mapped with the same
        ''' 9-value layout as the other template readers.
        ''' </summary>
        Public Function GetAllTemplatesWithoutAnchorsButRefHeadertext(OnlyActive As Boolean) As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            Try
                If OnlyActive = False Then
                    ReturnValue = LocalTranslatorLogging("SELECT * FROM _template WHERE RefHeadertext <> '' AND (anker1 = '' AND anker2 = '');", 1)
                Else
                    ReturnValue = LocalTranslatorLogging("SELECT * FROM _template WHERE active='1' AND RefHeadertext <> '' AND (anker1 = '' AND anker2 = '');", 1)
                End If

                If Not ReturnValue.Success Then
                    Return ReturnValue
                End If

                Dim retLst = ReturnValue.ResultList
                If retLst.Count > 0 Then
                    Dim columnCount As Integer = 9
                    Dim rowCount As Integer
                    rowCount = retLst.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New Template_Object
                        localNewItem.ID = retLst.Item(0 + (columnCount * listcount))
                        localNewItem.Name = retLst.Item(1 + (columnCount * listcount))
                        localNewItem.RefHeadertext = retLst.Item(2 + (columnCount * listcount))
                        localNewItem.RefFulltext = retLst.Item(3 + (columnCount * listcount))
                        localNewItem.anker1 = retLst.Item(4 + (columnCount * listcount))
                        localNewItem.anker2 = retLst.Item(5 + (columnCount * listcount))
                        localNewItem.active = retLst.Item(6 + (columnCount * listcount))
                        localNewItem.doctypeID = retLst.Item(7 + (columnCount * listcount))
                        ReturnValue.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next
                End If
            Catch ex As Exception
                ReturnValue.HasError = True
                ReturnValue.Success = False
                ReturnValue.HasException = True
                ReturnValue.ResultMessage = ex.Message
            End Try
            ReturnValue.ResultList.Clear()
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Counts all templates in the table. Integer.TryParse writes 0 to count when parsing
        ''' fails, so a bad value returns 0 rather than the initial -1; an empty result list throws
        ''' instead.
        ''' </summary>
        Public Function GetAllTemplateCount() As Integer
            Dim count As Integer = -1
            Integer.TryParse(LocalTranslatorLogging("SELECT COUNT(tID) FROM _template;", 1).ResultList(0), count)
            Return count
        End Function

        ''' <summary>
        ''' Same 9-value row mapping as the other template readers, filtered to one tID. An unknown
        ''' id yields an empty ResultObjectList with Success from the query.
        ''' </summary>
        Public Function GetTemplateDetails(TemplateID As Integer) As OperationalResult(Of String)
            Dim oResult As New OperationalResult(Of String)
            Try
                oResult = LocalTranslatorLogging("SELECT * FROM _template WHERE tID='" & TemplateID & "';", 1)

                If Not oResult.Success Then
                    Return oResult
                End If

                Dim retLst = oResult.ResultList
                If retLst.Count > 0 Then
                    Dim columnCount As Integer = 9
                    Dim rowCount As Integer
                    rowCount = retLst.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New Template_Object
                        localNewItem.ID = retLst.Item(0 + (columnCount * listcount))
                        localNewItem.Name = retLst.Item(1 + (columnCount * listcount))
                        localNewItem.RefHeadertext = retLst.Item(2 + (columnCount * listcount))
                        localNewItem.RefFulltext = retLst.Item(3 + (columnCount * listcount))
                        localNewItem.anker1 = retLst.Item(4 + (columnCount * listcount))
                        localNewItem.anker2 = retLst.Item(5 + (columnCount * listcount))
                        localNewItem.active = retLst.Item(6 + (columnCount * listcount))
                        localNewItem.doctypeID = retLst.Item(7 + (columnCount * listcount))
                        oResult.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next
                End If
            Catch ex As Exception
                oResult.HasError = True
                oResult.Success = False
                oResult.HasException = True
                oResult.ResultMessage = ex.Message
            End Try
            oResult.ResultList.Clear()
            Return oResult
        End Function

        Public Function GetAllMetadataFromDoctype(doctypeID As Integer) As OperationalResult(Of String)
            ' The doctype must exist first. An unknown doctype returns HasError without querying
            ' _doctypemeta.
            If LocalTranslatorLogging("SELECT DTid FROM _doctypes WHERE DTid='" & doctypeID & "';", 1).ResultList.Count > 0 Then
                Dim oResult As OperationalResult(Of String)
                oResult = LocalTranslatorLogging("SELECT dtmID, doctypeID, Name, Typ, Required, Aktiv, RunCode, Digits, CheckDuplicate FROM _doctypemeta WHERE doctypeID='" & doctypeID & "';", 1)
                If Not oResult.Success Then
                    Return oResult
                End If

                If oResult.ResultList.Count > 0 Then
                    ' Nine selected columns map one to one onto the properties below. The raw
                    ' values stay in ResultList next to the objects.
                    Dim columnCount As Integer = 9
                    Dim rowCount As Integer
                    rowCount = oResult.ResultList.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New DocTypeMetadataObject
                        localNewItem.ID = oResult.ResultList(0 + (columnCount * listcount))
                        localNewItem.DoctypeID = oResult.ResultList.Item(1 + (columnCount * listcount))
                        localNewItem.name = oResult.ResultList(2 + (columnCount * listcount))
                        localNewItem.Typ = oResult.ResultList.Item(3 + (columnCount * listcount))
                        localNewItem.Required = oResult.ResultList.Item(4 + (columnCount * listcount))
                        localNewItem.Aktiv = oResult.ResultList.Item(5 + (columnCount * listcount))
                        localNewItem.RunCode = oResult.ResultList(6 + (columnCount * listcount))
                        localNewItem.Digits = oResult.ResultList.Item(7 + (columnCount * listcount))
                        localNewItem.CheckDuplicate = oResult.ResultList.Item(8 + (columnCount * listcount))
                        oResult.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next
                End If
                Return oResult
            Else
                Dim retOpLogs As New OperationalResult(Of String)
                retOpLogs.HasError = True
                retOpLogs.Success = False
                Return retOpLogs
            End If
        End Function

        ''' <summary>
        ''' Returns the extraction rules linking one doctype to one template as
        ''' DocTypeTemplates_Object items. The rules come from _doctypetemplate.
        ''' </summary>
        Public Function GetTemplateDoctypHit(doctypeID As Integer, templateID As Integer) As OperationalResult(Of String)
            Dim retOpLogs As New OperationalResult(Of String)
            Dim oResult1 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT DTid FROM _doctypes WHERE DTid='" & doctypeID & "';", 1)
            Dim oResult2 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT tID FROM _template WHERE tID='" & templateID & "';", 1)

            ' If either the doctype or the template is missing, the result has no objects and
            ' default flags, without HasError.
            If oResult1.ResultList.Count > 0 AndAlso oResult2.ResultList.Count > 0 Then
                Dim oResult3 As OperationalResult(Of String)
                ' Ordering by metaID and then weight descending groups the rules per metadata
                ' field, with the highest-weight rule of each field first.
                oResult3 = LocalTranslatorLogging("SELECT * FROM _doctypetemplate WHERE doctypeID='" & doctypeID & "' AND templateID='" & templateID & "' ORDER BY metaID, weight DESC;", 1)

                If oResult3.ResultList.Count > 0 Then
                    ' SELECT * is read as eight values per row, so the mapping follows the
                    ' physical column order of _doctypetemplate.
                    Dim columnCount As Integer = 8
                    Dim rowCount As Integer
                    rowCount = oResult3.ResultList.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New DocTypeTemplates_Object
                        localNewItem.ID = oResult3.ResultList(0 + (columnCount * listcount))
                        localNewItem.DoctypeID = oResult3.ResultList.Item(1 + (columnCount * listcount))
                        localNewItem.TemplateID = oResult3.ResultList(2 + (columnCount * listcount))
                        localNewItem.MetadataID = oResult3.ResultList.Item(3 + (columnCount * listcount))
                        localNewItem.Before = oResult3.ResultList.Item(4 + (columnCount * listcount))
                        localNewItem.After = oResult3.ResultList(5 + (columnCount * listcount))
                        localNewItem.RegexDescription = oResult3.ResultList.Item(6 + (columnCount * listcount))
                        localNewItem.Weight = oResult3.ResultList.Item(7 + (columnCount * listcount))
                        retOpLogs.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next
                End If
            End If

            Return retOpLogs
        End Function

        ''' <summary>
        ''' Lists every metadata field of a document's doctype, with the document's stored value in
        ''' Wert. An unknown document returns HasError.
        ''' </summary>
        Public Function GetAllWerteForDocID(DocID As Integer) As OperationalResult(Of String)
            Dim oResult1 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT doctypesID FROM _docs WHERE Did='" & DocID & "';", 1)
            If oResult1.ResultList.Count > 0 Then
                ' The document's doctype decides which fields are listed. An empty (NULL)
                ' doctypesID cannot be converted to Integer and throws out of the method.
                Dim doctypeID As Integer = oResult1.ResultList(0)
                Dim oResult2 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT dtmID, doctypeID, Name, Typ, Required, Aktiv, RunCode, Digits, CheckDuplicate, NodeNameFromXML FROM _doctypemeta WHERE doctypeID='" & doctypeID & "'", 1)
                If Not oResult2.Success Then
                    Return oResult2
                End If
                If oResult2.ResultList.Count > 0 Then
                    ' Ten columns here: the nine of GetAllMetadataFromDoctype plus
                    ' NodeNameFromXML.
                    Dim columnCount As Integer = 10
                    Dim rowCount As Integer
                    rowCount = oResult2.ResultList.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New DocTypeMetadataObject
                        localNewItem.ID = oResult2.ResultList(0 + (columnCount * listcount))
                        localNewItem.DoctypeID = oResult2.ResultList.Item(1 + (columnCount * listcount))
                        localNewItem.name = oResult2.ResultList(2 + (columnCount * listcount))
                        localNewItem.Typ = oResult2.ResultList(3 + (columnCount * listcount))
                        localNewItem.Required = oResult2.ResultList(4 + (columnCount * listcount))
                        localNewItem.Aktiv = oResult2.ResultList(5 + (columnCount * listcount))
                        localNewItem.RunCode = oResult2.ResultList(6 + (columnCount * listcount))
                        localNewItem.Digits = oResult2.ResultList(7 + (columnCount * listcount))
                        localNewItem.CheckDuplicate = oResult2.ResultList(8 + (columnCount * listcount))
                        localNewItem.NodeNameFromXML = oResult2.ResultList(9 + (columnCount * listcount))
                        oResult2.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next

                    ' One extra query per field fills Wert. Fields without a stored value get an
                    ' empty string, so every listed field carries a Wert.
                    For Each NewItem As DocTypeMetadataObject In oResult2.ResultObjectList
                        'This DocID (parameter) from this DocType (above) of this account (AccID)
                        Dim oResult3 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT Wert FROM _doctypemetawerte WHERE docID='" & DocID & "' AND dtmID='" & NewItem.ID & "';", 1)
                        If oResult3.ResultList.Count > 0 Then
                            NewItem.Wert = oResult3.ResultList(0)
                        Else
                            NewItem.Wert = ""
                        End If
                    Next
                End If
                Return oResult2
            Else
                Dim retOpLogs As New OperationalResult(Of String)
                retOpLogs.HasError = True
                retOpLogs.Success = False
                Return retOpLogs
            End If
        End Function

        ''' <summary>
        ''' Sets the value of one metadata field for one document, inserting or updating as needed.
        ''' </summary>
        Public Function EditWertForMetadataAndDoc(ByVal doctypemetadataID As Integer, ByVal DocID As Integer, ByVal Wert As String) As OperationalResult(Of String)
            Dim oResult1 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT dt.DTid FROM _doctypes dt INNER JOIN _doctypemeta dtm ON dtm.doctypeID=dt.DTid WHERE dtm.dtmID='" & doctypemetadataID & "';", 1)
            Dim oResult2 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT Did FROM _docs WHERE Did='" & DocID & "';", 1)
            ' Both the metadata field (found through its doctype) and the document must exist;
            ' otherwise HasError is returned and nothing is written.
            If oResult1.ResultList.Count > 0 AndAlso oResult2.ResultList.Count > 0 Then
                Dim MyRetBool As OperationalResult(Of String)
                Dim oResult3 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT dtmWID FROM _doctypemetawerte WHERE dtmID='" & doctypemetadataID & "' AND docID='" & DocID & "';", 1)
                ' Insert when no value row exists yet for this field and document, otherwise
                ' update that row. The value is escaped the same way in both paths.
                If oResult3.ResultList.Count = 0 Then
                    MyRetBool = LocalTranslatorLogging("INSERT INTO _doctypemetawerte (docID, dtmID, Wert) VALUES ('" & DocID & "', '" & doctypemetadataID & "', '" & EscapeProblematicCharacters(Wert) & "');", 2)
                Else
                    MyRetBool = LocalTranslatorLogging("UPDATE _doctypemetawerte SET Wert='" & EscapeProblematicCharacters(Wert) & "' WHERE dtmID='" & doctypemetadataID & "' AND docID='" & DocID & "';", 2)
                End If
                Return MyRetBool
            Else
                Dim MyRetBool As New OperationalResult(Of String)
                MyRetBool.HasError = True
                MyRetBool.Success = False
                Return MyRetBool
            End If
        End Function

        ''' <summary>
        ''' Counts extraction rules whose doctype still exists. The result is parsed as in
        ''' GetAllTemplateCount.
        ''' </summary>
        Public Function GetAllDocTypeTemplateCount() As Integer
            Dim count As Integer = -1
            Integer.TryParse(LocalTranslatorLogging("SELECT COUNT(dtt.dtID) FROM _doctypetemplate dtt INNER JOIN _doctypes dt ON dtt.doctypeID=dt.DTid;", 1).ResultList(0), count)
            Return count
        End Function

        ''' <summary>
        ''' Reads every appointment row, eight values wide, into Appointments_Object items and
        ''' clears the raw list afterwards.
        ''' </summary>
        Public Function GetAllAppointments() As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            Try
                ReturnValue = LocalTranslatorLogging("SELECT * FROM _appointments;", 1)
                If Not ReturnValue.Success Then
                    Return ReturnValue
                End If

                Dim retLst = ReturnValue.ResultList
                If retLst.Count > 0 Then
                    Dim columnCount As Integer = 8
                    Dim rowCount As Integer
                    rowCount = retLst.Count / columnCount
                    Dim listcount As Integer = 0
                    For i As Integer = 1 To rowCount
                        Dim localNewItem As New Appointments_Object
                        localNewItem.AppointmentID = retLst.Item(0 + (columnCount * listcount))
                        localNewItem.docID = retLst.Item(1 + (columnCount * listcount))
                        localNewItem.Timestamp = retLst.Item(2 + (columnCount * listcount))
                        localNewItem.Wiederkehr = retLst.Item(3 + (columnCount * listcount))
                        localNewItem.Grund = retLst.Item(4 + (columnCount * listcount))
                        localNewItem.Kommentar = retLst.Item(5 + (columnCount * listcount))
                        localNewItem.UserID = retLst.Item(6 + (columnCount * listcount))
                        ReturnValue.ResultObjectList.Add(localNewItem)
                        listcount = listcount + 1
                    Next
                End If
            Catch ex As Exception
                ReturnValue.HasError = True
                ReturnValue.Success = False
                ReturnValue.HasException = True
                ReturnValue.ResultMessage = ex.Message
            End Try

            ReturnValue.ResultList.Clear()
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Uses the logging path and is not gated by localdb, so it queries whenever dbc exists.
        ''' </summary>
        Public Function GetUserList() As OperationalResult(Of String)
            Dim oResult As OperationalResult(Of String)
            oResult = LocalTranslatorLogging("SELECT Uid, loginname, email, reset FROM _users;", 1)

            If Not oResult.Success Then
                Return oResult
            End If

            If oResult.ResultList.Count > 0 Then
                Dim columnCount As Integer = 9
                Dim rowCount As Integer
                rowCount = oResult.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New UserObject
                    localNewItem.ID = oResult.ResultList(0 + (columnCount * listcount))
                    localNewItem.loginname = oResult.ResultList(1 + (columnCount * listcount))
                    localNewItem.email = oResult.ResultList(2 + (columnCount * listcount))
                    localNewItem.reset = oResult.ResultList(3 + (columnCount * listcount))
                    localNewItem.DeleteDoc = oResult.ResultList(4 + (columnCount * listcount))
                    localNewItem.RemoveDocFromBox = oResult.ResultList(5 + (columnCount * listcount))
                    localNewItem.MoveDocToIPAServer = oResult.ResultList(6 + (columnCount * listcount))
                    localNewItem.ExportDoc = oResult.ResultList(7 + (columnCount * listcount))
                    localNewItem.ChangeMetadata = oResult.ResultList(8 + (columnCount * listcount))
                    oResult.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            End If
            Return oResult
        End Function

        ''' <summary>
        ''' reset is stored as a number: 0 maps to False and any other value to True. localdb False
        ''' returns an empty UserObject.
        ''' </summary>
        Public Function GetUserInfo(userid As Integer) As UserObject
            Dim dummy As New UserObject
            Dim retLst As New List(Of String)
            If localdb = True Then
                ' One row is assumed; an unknown userid makes retLst(0) throw.
                retLst = LocalTranslator("SELECT Uid, loginname, email, reset FROM _users WHERE Uid='" & userid & "';", 1)
                dummy.ID = retLst(0)
                dummy.loginname = retLst(1)
                dummy.email = retLst(2)
                If retLst(3) = 0 Then
                    dummy.reset = False
                Else
                    dummy.reset = True
                End If
            End If
            Return dummy
        End Function

        ''' <summary>
        ''' Returns every box id in _boxes; the query has no account condition. localdb False gives
        ''' an empty list.
        ''' </summary>
        Public Function GetAllBoxesOfAccount() As List(Of Integer)
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT Bid FROM _boxes;", 1)
            End If
            Return retLst.ConvertAll(Function(i As Integer) Convert.ToInt32(i))
        End Function

        ''' <summary>
        ''' Result is True when a _usersbox row links the user to the box. With localdb False,
        ''' Result is left unset while Success is still True.
        ''' </summary>
        Public Function GetUserAccessToBox(_userID As Integer, _boxid As Integer) As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            Try
                If localdb = True Then
                    ' The table is addressed with the ipadb schema prefix, so this query names the
                    ' schema explicitly instead of using the connection's default.
                    If LocalTranslator("SELECT * FROM ipadb._usersbox where userID='" & _userID & "' and boxID='" & _boxid & "';", 1).Count > 0 Then
                        ReturnValue.Result = True
                    Else
                        ReturnValue.Result = False
                    End If
                End If
                ReturnValue.Success = True
            Catch ex As Exception
                ReturnValue.Success = False
                ReturnValue.HasException = True
                ReturnValue.ExceptionMessage = ex.Message
            End Try

            Return ReturnValue
        End Function

        ''' <summary>
        ''' By default lists only documents below status 8000000. GetRecycleBinItems lists all
        ''' documents in the box, deleted ones included.
        ''' </summary>
        Public Function GetBoxContent(boxid As Integer, Optional GetRecycleBinItems As Boolean = False) As List(Of Integer)
            Dim retLst As New List(Of String)
            If localdb = True Then
                If GetRecycleBinItems = False Then
                    retLst = LocalTranslator("SELECT did FROM _docs WHERE isinbox='" & boxid & "' AND status<8000000", 1)
                Else
                    retLst = LocalTranslator("SELECT did FROM _docs WHERE isinbox='" & boxid & "';", 1)

                End If
            End If
            Return retLst.ConvertAll(Function(i As Integer) Convert.ToInt32(i))
        End Function

        ''' <summary>
        ''' The six permission flags follow one rule: stored 0 means False, any other value True.
        ''' One row is assumed; localdb False returns an empty BoxObject.
        ''' </summary>
        Public Function GetBoxInfo(boxid As Integer) As BoxObject
            Dim dummy As New BoxObject
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT Bid, boxname, inputpath, outputpath, view, changeMeta, editDoc, sendDoc, changeDoctyp, createWF FROM _boxes WHERE Bid='" & boxid & "';", 1)
                dummy.ID = retLst(0)
                dummy.boxname = retLst(1)
                dummy.inputpath = retLst(2)
                dummy.outputpath = retLst(3)
                If retLst(4) = 0 Then
                    dummy.view = False
                Else
                    dummy.view = True
                End If
                If retLst(5) = 0 Then
                    dummy.changeMeta = False
                Else
                    dummy.changeMeta = True
                End If
                If retLst(6) = 0 Then
                    dummy.editDoc = False
                Else
                    dummy.editDoc = True
                End If
                If retLst(7) = 0 Then
                    dummy.sendDoc = False
                Else
                    dummy.sendDoc = True
                End If
                If retLst(8) = 0 Then
                    dummy.changeDoctyp = False
                Else
                    dummy.changeDoctyp = True
                End If
                If retLst(9) = 0 Then
                    dummy.createWF = False
                Else
                    dummy.createWF = True
                End If
            End If
            Return dummy
        End Function

        ''' <summary>
        ''' BoxID -1 detaches the document by writing NULL, the same sentinel GetDocInfo produces.
        ''' Unlike EditDoc, this update has no status condition.
        ''' </summary>
        Public Function SetBoxForDocumentDoc(DocID As Integer, BoxID As Integer) As OperationalResult(Of String)
            Dim retopLogs As New OperationalResult(Of String)
            Try
                Dim tempinb As String
                If BoxID = -1 Then
                    tempinb = "NULL"
                Else
                    tempinb = "'" & BoxID & "'"
                End If
                retopLogs = LocalTranslatorLogging("UPDATE _docs SET isinbox=" & tempinb & " WHERE Did='" & DocID & "';", 2)

                If Not retopLogs.Success Then
                    Return retopLogs
                End If
            Catch ex As Exception
                retopLogs.HasError = True
                retopLogs.Success = False
                retopLogs.HasException = True
                retopLogs.ResultMessage = ex.Message
            End Try
            Return retopLogs
        End Function

        ''' <summary>
        ''' Removes every lock whose holder was last seen five or more minutes ago, across all
        ''' accounts. This is the same cutoff GetFileFromCloudDocStore uses to treat a lock as
        ''' stale.
        ''' </summary>
        Public Function FixDocsInUseByOfflineUsers() As OperationalResult(Of String)
            GetAllLockedDocs()
            'Ablauf des Locks
            Return LocalTranslatorLogging("DELETE diu FROM _docsinuse diu INNER JOIN _users u ON diu.userID=u.Uid WHERE u.lastseen<= NOW() - INTERVAL 5 MINUTE;", 2)
        End Function

        ''' <summary>
        ''' Runs two passes. First it disables templates with no anchors and no reference header,
        ''' then templates with exactly one of the two anchors set. The second runs only if the
        ''' first succeeded, and the returned result is that of the last statement run.
        ''' </summary>
        Public Function DeactivateMisconfiguredTemplates() As OperationalResult(Of String)
            Dim retopLogs As New OperationalResult(Of String)
            Try
                'IF NO ANCHORS: try reactivating via template-mgr GUI
                retopLogs = LocalTranslatorLogging("UPDATE _template SET active = 0 WHERE (anker1 = '' AND anker2 = '' AND RefHeadertext = '');", 2)

                If retopLogs.Success Then
                    'One Ankle is NOT SET => NOT wanted! EXCEPTION
                    retopLogs = LocalTranslatorLogging("UPDATE _template SET active = 0 WHERE ((anker1 = '' AND anker2 <> '') OR (anker2 = '' AND anker1 <> ''));", 2)
                End If

            Catch ex As Exception
                retopLogs.HasError = True
                retopLogs.Success = False
                retopLogs.HasException = True
                retopLogs.ResultMessage = ex.Message
            End Try
            Return retopLogs
        End Function

        ''' <summary>
        ''' Marks documents as deleted once their doctype's retention period has passed since
        ''' creation. It reports the affected ids and a count.
        ''' </summary>
        Public Function DeleteDocsAfterDoctypeDate() As OperationalResult(Of String)
            Dim delCounter As Integer = 0
            Dim retLst As New OperationalResult(Of String)
            ' All documents whose doctype exists, four values per row: id, creation date,
            ' retention rule, status.
            Dim tmp1 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT d.Did, d.createdate, dt.DeleteAfter, d.status FROM _docs d INNER JOIN _doctypes dt ON d.doctypesID=dt.DTid", 1)
            If Not tmp1.Success Then
                Return tmp1
            End If

            If tmp1.ResultList.Count > 0 Then
                Dim columnCount As Integer = 4
                Dim rowCount As Integer
                rowCount = tmp1.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim docID As String = tmp1.ResultList(0 + (columnCount * listcount))
                    ' The creation date is converted from text with the current culture. This line
                    ' is outside the inner Try, so an unparsable date throws out of the method.
                    Dim CreateDate As DateTime = tmp1.ResultList(1 + (columnCount * listcount))
                    Dim DeleteAfter As String = tmp1.ResultList(2 + (columnCount * listcount))
                    Dim DocStatus As String = tmp1.ResultList(3 + (columnCount * listcount))
                    ' A rule of '0' means keep forever. Statuses starting with 8 are already
                    ' deleted and are skipped.
                    If Not DeleteAfter = "0" AndAlso Not DocStatus.StartsWith("8") Then
                        Dim DeleteDate As DateTime = CreateDate

                        Dim Err As Boolean = False
                        Try
                            ' A retention rule is a number plus a unit letter: '3y' adds 3 years,
                            ' '6m' 6 months, '30d' 30 days. The unit is the last character; the
                            ' characters before it are the offset.
                            If DeleteAfter.ToLower.Contains("y") Or DeleteAfter.ToLower.Contains("m") Or DeleteAfter.ToLower.Contains("d") Then
                                ' For '30d' the offset is '30'. A non-numeric offset throws during
                                ' AddYears, AddMonths or AddDays, is caught, and marks the row as
                                ' an error.
                                Dim Offset As String = DeleteAfter.Substring(0, DeleteAfter.Length - 1)
                                If DeleteAfter.ToLower.EndsWith("y") Then
                                    DeleteDate = DeleteDate.AddYears(Offset)
                                ElseIf DeleteAfter.ToLower.EndsWith("m") Then
                                    DeleteDate = DeleteDate.AddMonths(Offset)
                                ElseIf DeleteAfter.ToLower.EndsWith("d") Then
                                    DeleteDate = DeleteDate.AddDays(Offset)
                                Else
                                    Err = True
                                End If
                            Else
                                Err = True
                            End If
                        Catch ex As Exception
                            Err = True
                        End Try

                        If Err = False Then
                            ' Negative means the computed deletion date already lies in the past.
                            Dim compare As Integer = DateTime.Compare(DeleteDate, DateTime.Now) '< 0 = In the past / >0 = In the future
                            If compare < 0 Then
                                'DeleteAfter Date lies in the Past => Delete
                                Dim NewStatus As String = "8" & DocStatus.Substring(1)
                                LocalTranslatorLogging("UPDATE _docs SET status='" & NewStatus & "' WHERE Did='" & docID & "'", 2)
                                ' ResultList collects the ids of documents marked deleted, plus
                                ' 'ERROR ON <id>' entries for rules that couldn't be read.
                                retLst.ResultList.Add(docID.ToString)
                                delCounter = delCounter + 1
                            End If
                        Else
                            retLst.ResultList.Add("ERROR ON " & docID.ToString)
                        End If
                    End If
                    listcount = listcount + 1
                Next
            End If
            ' The message carries the count of documents marked. The results of the individual
            ' status updates are not checked.
            retLst.ResultMessage = delCounter.ToString & " Elemente wurden gelöscht."
            Return retLst
        End Function

        ''' <summary>
        ''' Lists documents with a non-empty ToIpaServerProcess value. With localdb False a new
        ''' result with default flags is returned.
        ''' </summary>
        Public Function GetAllDocsWithIpaServerProcess() As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            If localdb = True Then
                ReturnValue = LocalTranslatorLogging("SELECT did FROM _docs WHERE ToIpaServerProcess IS NOT NULL AND ToIpaServerProcess <> '';", 1)
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Returns the stored ToIpaServerProcess text of one document as the first ResultList
        ''' entry, or a default result when localdb is False.
        ''' </summary>
        Public Function GetProcessDetailsForDocWithIpaServerProcessByDocID(ByVal docID As Integer) As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            If localdb = True Then
                ReturnValue = LocalTranslatorLogging("SELECT ToIpaServerProcess FROM _docs WHERE Did='" & docID & "';", 1)
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Stores json on the document after escaping it. A failed update returns the connector's
        ''' result; a successful one returns a new result with only Success set.
        ''' </summary>
        Public Function SetDocIpaServerProcess(ByVal docID As Integer, ByVal json As String) As OperationalResult(Of String)
            Dim ReturnValue As New OperationalResult(Of String)
            If localdb = True Then
                Dim oResult As OperationalResult(Of String) = LocalTranslatorLogging("UPDATE _docs SET ToIpaServerProcess='" & EscapeProblematicCharacters(json) & "' WHERE Did='" & docID & "';", 2)
                If Not oResult.Success Then
                    ReturnValue = oResult
                    Return ReturnValue
                Else
                    ReturnValue.Success = True
                End If
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Reads every row of _c2pdf_konfig_alt into C2PDF_Konfig_AltObject items by fixed
        ''' position. localdb False returns an empty list.
        ''' </summary>
        Public Function GetAllConfigs_alt() As List(Of C2PDF_Konfig_AltObject)

            Dim retLst As New List(Of C2PDF_Konfig_AltObject)
            Dim mrl As New List(Of String)
            If localdb = True Then
                mrl = LocalTranslator("SELECT * FROM _c2pdf_konfig_alt;", 1)

                If mrl.Count > 0 Then
                    ' Each row is 491 values wide. Example: 982 values give two configs, the
                    ' second read from offset 491 onward.
                    Dim itsm As Integer = 491 'Number of Fields in Object ((UUID))
                    Dim rows As Integer = mrl.Count / itsm
                    Dim itc As Integer = 0
                    For i As Integer = 1 To rows
                        Dim kc As New C2PDF_Konfig_AltObject
                        kc.ID = mrl.Item(0 + (itsm * itc))
                        ' Offset 1 of each row is not mapped; mapping resumes at offset 2.
                        kc.Sleeptime = mrl.Item(2 + (itsm * itc))
                        kc.IgnorePDFfinishedFlag = mrl.Item(3 + (itsm * itc))
                        kc.NumbersFormater = mrl.Item(4 + (itsm * itc))
                        kc.FolderToWatch = mrl.Item(5 + (itsm * itc))
                        kc.loglevel = mrl.Item(6 + (itsm * itc))
                        kc.fileFilterOCR = mrl.Item(7 + (itsm * itc))
                        kc.FilterFilename = mrl.Item(8 + (itsm * itc))
                        kc.FilterPath = mrl.Item(9 + (itsm * itc))
                        kc.DeleteSource = mrl.Item(10 + (itsm * itc))
                        kc.ocrlanguage = mrl.Item(11 + (itsm * itc))
                        kc.subfolders = mrl.Item(12 + (itsm * itc))
                        kc.PackPDF = mrl.Item(13 + (itsm * itc))
                        kc.CONVERT_1BPP = mrl.Item(14 + (itsm * itc))
                        kc.CONVERT_8BPP = mrl.Item(15 + (itsm * itc))
                        kc.SCALE_FACTOR = mrl.Item(16 + (itsm * itc))
                        kc.JPEG_QUALITY_COLOUR = mrl.Item(17 + (itsm * itc))
                        kc.JPEG_QUALITY_GRAY = mrl.Item(18 + (itsm * itc))
                        kc.MakePDFA = mrl.Item(19 + (itsm * itc))
                        kc.AutoRotate = mrl.Item(20 + (itsm * itc))
                        kc.pdfRotation = mrl.Item(21 + (itsm * itc))
                        kc.pdfRotationDegree = mrl.Item(22 + (itsm * itc))
                        kc.AddTextfield = mrl.Item(23 + (itsm * itc))
                        kc.TextFieldName = mrl.Item(24 + (itsm * itc))
                        kc.TextfieldText = mrl.Item(25 + (itsm * itc))
                        kc.Fontsize = mrl.Item(26 + (itsm * itc))
                        kc.Fontcolor = mrl.Item(27 + (itsm * itc))
                        kc.Bordercolor = mrl.Item(28 + (itsm * itc))
                        kc.Backgroundcolor = mrl.Item(29 + (itsm * itc))
                        kc.DistanceFromBottomLeftMM = mrl.Item(30 + (itsm * itc))
                        kc.DistanceFromBottomTopMM = mrl.Item(31 + (itsm * itc))
                        kc.TextFieldWidth = mrl.Item(32 + (itsm * itc))
                        kc.TextFieldHigh = mrl.Item(33 + (itsm * itc))
                        kc.AddTextfieldEveryPage = mrl.Item(34 + (itsm * itc))
                        kc.AddCircle = mrl.Item(35 + (itsm * itc))
                        kc.CircleFill = mrl.Item(36 + (itsm * itc))
                        kc.CircleLinecolor = mrl.Item(37 + (itsm * itc))
                        kc.CircleFromLeftMM = mrl.Item(38 + (itsm * itc))
                        kc.CircleFromBottomMM = mrl.Item(39 + (itsm * itc))
                        kc.CircleRadius = mrl.Item(40 + (itsm * itc))
                        kc.BC1 = mrl.Item(41 + (itsm * itc))
                        kc.BC1typ = mrl.Item(42 + (itsm * itc))
                        kc.BC1filter = mrl.Item(43 + (itsm * itc))
                        kc.BC1Hold = mrl.Item(44 + (itsm * itc))
                        kc.BC2 = mrl.Item(45 + (itsm * itc))
                        kc.BC2typ = mrl.Item(46 + (itsm * itc))
                        kc.BC2filter = mrl.Item(47 + (itsm * itc))
                        kc.BC2Hold = mrl.Item(48 + (itsm * itc))
                        kc.BC3 = mrl.Item(49 + (itsm * itc))
                        kc.BC3typ = mrl.Item(50 + (itsm * itc))
                        kc.BC3filter = mrl.Item(51 + (itsm * itc))
                        kc.BC3Hold = mrl.Item(52 + (itsm * itc))
                        kc.BC4 = mrl.Item(53 + (itsm * itc))
                        kc.BC4typ = mrl.Item(54 + (itsm * itc))
                        kc.BC4filter = mrl.Item(55 + (itsm * itc))
                        kc.BC4Hold = mrl.Item(56 + (itsm * itc))
                        kc.BC5 = mrl.Item(57 + (itsm * itc))
                        kc.BC5typ = mrl.Item(58 + (itsm * itc))
                        kc.BC5filter = mrl.Item(59 + (itsm * itc))
                        kc.BC5Hold = mrl.Item(60 + (itsm * itc))
                        kc.BC6 = mrl.Item(61 + (itsm * itc))
                        kc.BC6typ = mrl.Item(62 + (itsm * itc))
                        kc.BC6filter = mrl.Item(63 + (itsm * itc))
                        kc.BC6Hold = mrl.Item(64 + (itsm * itc))
                        kc.BC7 = mrl.Item(65 + (itsm * itc))
                        kc.BC7typ = mrl.Item(66 + (itsm * itc))
                        kc.BC7filter = mrl.Item(67 + (itsm * itc))
                        kc.BC7Hold = mrl.Item(68 + (itsm * itc))
                        kc.BCOrdering = mrl.Item(69 + (itsm * itc))
                        kc.BarcodeSplitting = mrl.Item(70 + (itsm * itc))
                        kc.BarcodeValue = mrl.Item(71 + (itsm * itc))
                        kc.BarcodetypForSplitting = mrl.Item(72 + (itsm * itc))
                        kc.DeleteBarcodePage = mrl.Item(73 + (itsm * itc))
                        kc.BarcodereadSensitivity = mrl.Item(74 + (itsm * itc))
                        kc.OverwriteExisting = mrl.Item(75 + (itsm * itc))
                        kc.CreateNewFile = mrl.Item(76 + (itsm * itc))
                        kc.InsertBeforeFirst = mrl.Item(77 + (itsm * itc))
                        kc.InsertAfterLast = mrl.Item(78 + (itsm * itc))
                        kc.FinalStorePath = mrl.Item(79 + (itsm * itc))
                        kc.FinalFileName = mrl.Item(80 + (itsm * itc))
                        kc.CreateMetafile = mrl.Item(81 + (itsm * itc))
                        kc.MetafileText = mrl.Item(82 + (itsm * itc))
                        kc.MetafileExtension = mrl.Item(83 + (itsm * itc))
                        kc.MetafileStorepath = mrl.Item(84 + (itsm * itc))
                        kc.PageCountFinalPDF = mrl.Item(85 + (itsm * itc))
                        kc.DeleteBlankPages = mrl.Item(86 + (itsm * itc))
                        kc.BlankPageConfidence = mrl.Item(87 + (itsm * itc))
                        kc.DeleteEmptyPageIf1Page = mrl.Item(88 + (itsm * itc))
                        kc.ConvertToBW = mrl.Item(89 + (itsm * itc))
                        kc.OutputFormat = mrl.Item(90 + (itsm * itc))
                        kc.FixedPageSplitting = mrl.Item(91 + (itsm * itc))
                        kc.FixedPageSplittingValue = mrl.Item(92 + (itsm * itc))
                        kc.ReadXST = mrl.Item(93 + (itsm * itc))
                        kc.ReadXSTPattern = mrl.Item(94 + (itsm * itc))
                        kc.readLDAP = mrl.Item(95 + (itsm * itc))
                        kc.ExtendedLDAP = mrl.Item(96 + (itsm * itc))
                        kc.LDAProot = mrl.Item(97 + (itsm * itc))
                        kc.LDAPserver = mrl.Item(98 + (itsm * itc))
                        kc.LDAProot2 = mrl.Item(99 + (itsm * itc))
                        kc.LDAPserver2 = mrl.Item(100 + (itsm * itc))
                        kc.LDAProot3 = mrl.Item(101 + (itsm * itc))
                        kc.LDAPserver3 = mrl.Item(102 + (itsm * itc))
                        kc.LDAProot4 = mrl.Item(103 + (itsm * itc))
                        kc.LDAPserver4 = mrl.Item(104 + (itsm * itc))
                        kc.LDAProot5 = mrl.Item(105 + (itsm * itc))
                        kc.LDAPserver5 = mrl.Item(106 + (itsm * itc))
                        kc.LDAPsearchFilter = mrl.Item(107 + (itsm * itc))
                        kc.AddBarcode = mrl.Item(108 + (itsm * itc))
                        kc.AddBarcodeType = mrl.Item(109 + (itsm * itc))
                        kc.AddBarcodeFactorWidth = mrl.Item(110 + (itsm * itc))
                        kc.AddBarcodeData = mrl.Item(111 + (itsm * itc))
                        kc.AddBarcodeDistanceLeft = mrl.Item(112 + (itsm * itc))
                        kc.AddBarcodeDistanceTop = mrl.Item(113 + (itsm * itc))
                        kc.SAPExportfile = mrl.Item(114 + (itsm * itc))
                        kc.WriteScanlog = mrl.Item(115 + (itsm * itc))
                        kc.ScanlogData = mrl.Item(116 + (itsm * itc))
                        kc.ScanlogPath = mrl.Item(117 + (itsm * itc))
                        kc.CreateBackup = mrl.Item(118 + (itsm * itc))
                        kc.BackupPath = mrl.Item(119 + (itsm * itc))
                        kc.folderCounterDigits = mrl.Item(120 + (itsm * itc))
                        kc.mainCounterDigits = mrl.Item(121 + (itsm * itc))
                        kc.totalpageCounterDigits = mrl.Item(122 + (itsm * itc))
                        kc.PDFTitle = mrl.Item(123 + (itsm * itc))
                        kc.PDFAuthor = mrl.Item(124 + (itsm * itc))
                        kc.PDFSubject = mrl.Item(125 + (itsm * itc))
                        kc.PDFKeywords = mrl.Item(126 + (itsm * itc))
                        kc.FolderPriority = mrl.Item(127 + (itsm * itc))
                        kc.SendEmail = mrl.Item(128 + (itsm * itc))
                        kc.EmailFrom = mrl.Item(129 + (itsm * itc))
                        kc.EmailTo = mrl.Item(130 + (itsm * itc))
                        kc.EmailCC = mrl.Item(131 + (itsm * itc))
                        kc.EmailBCC = mrl.Item(132 + (itsm * itc))
                        kc.EmailSubject = mrl.Item(133 + (itsm * itc))
                        kc.EmailAttachment = mrl.Item(134 + (itsm * itc))
                        kc.EmailBody = mrl.Item(135 + (itsm * itc))
                        kc.DeleteProcessedFileAfterMail = mrl.Item(136 + (itsm * itc))
                        kc.PrintFile = mrl.Item(137 + (itsm * itc))
                        kc.MorePrinters = mrl.Item(138 + (itsm * itc))
                        kc.PrintPrinter = mrl.Item(139 + (itsm * itc))
                        kc.PrintPrinter2 = mrl.Item(140 + (itsm * itc))
                        kc.PrintPrinter3 = mrl.Item(141 + (itsm * itc))
                        kc.PrintPrinter4 = mrl.Item(142 + (itsm * itc))
                        kc.PrintPrinter5 = mrl.Item(143 + (itsm * itc))
                        kc.PrintCopies = mrl.Item(144 + (itsm * itc))
                        kc.PrintColor = mrl.Item(145 + (itsm * itc))
                        kc.PrintDuplex = mrl.Item(146 + (itsm * itc))
                        kc.PrintDuplexOrientation = mrl.Item(147 + (itsm * itc))
                        kc.PrintAllPages = mrl.Item(148 + (itsm * itc))
                        kc.PrintFromPage = mrl.Item(149 + (itsm * itc))
                        kc.PrintToPage = mrl.Item(150 + (itsm * itc))
                        kc.PrintAutorotate = mrl.Item(151 + (itsm * itc))
                        kc.DeleteProcessedFileAfterPrint = mrl.Item(152 + (itsm * itc))
                        kc.Regex1 = mrl.Item(153 + (itsm * itc))
                        kc.Regex2 = mrl.Item(154 + (itsm * itc))
                        kc.Regex3 = mrl.Item(155 + (itsm * itc))
                        kc.Regex4 = mrl.Item(156 + (itsm * itc))
                        kc.Regex5 = mrl.Item(157 + (itsm * itc))
                        kc.Regex6 = mrl.Item(158 + (itsm * itc))
                        kc.Regex7 = mrl.Item(159 + (itsm * itc))
                        kc.Regex1Pattern = mrl.Item(160 + (itsm * itc))
                        kc.Regex2Pattern = mrl.Item(161 + (itsm * itc))
                        kc.Regex3Pattern = mrl.Item(162 + (itsm * itc))
                        kc.Regex4Pattern = mrl.Item(163 + (itsm * itc))
                        kc.Regex5Pattern = mrl.Item(164 + (itsm * itc))
                        kc.Regex6Pattern = mrl.Item(165 + (itsm * itc))
                        kc.Regex7Pattern = mrl.Item(166 + (itsm * itc))
                        kc.Regex1Group = mrl.Item(167 + (itsm * itc))
                        kc.Regex2Group = mrl.Item(168 + (itsm * itc))
                        kc.Regex3Group = mrl.Item(169 + (itsm * itc))
                        kc.Regex4Group = mrl.Item(170 + (itsm * itc))
                        kc.Regex5Group = mrl.Item(171 + (itsm * itc))
                        kc.Regex6Group = mrl.Item(172 + (itsm * itc))
                        kc.Regex7Group = mrl.Item(173 + (itsm * itc))
                        kc.upfrontToPDF = mrl.Item(174 + (itsm * itc))
                        kc.StoreFileSecondLocation = mrl.Item(175 + (itsm * itc))
                        kc._folder = mrl.Item(176 + (itsm * itc))
                        kc._username = mrl.Item(177 + (itsm * itc))
                        kc._password = mrl.Item(178 + (itsm * itc))
                        kc._ssl = mrl.Item(179 + (itsm * itc))
                        kc._port = mrl.Item(180 + (itsm * itc))
                        kc._server = mrl.Item(181 + (itsm * itc))
                        kc._emailtyp = mrl.Item(182 + (itsm * itc))
                        kc._waittime = mrl.Item(183 + (itsm * itc))
                        kc._deletemail = mrl.Item(184 + (itsm * itc))
                        kc.ocrActive = mrl.Item(185 + (itsm * itc))
                        kc.pageNumbering = mrl.Item(186 + (itsm * itc))
                        kc.pageNumberingPre = mrl.Item(187 + (itsm * itc))
                        kc.pageNumberingPost = mrl.Item(188 + (itsm * itc))
                        kc.pageNumberingMax = mrl.Item(189 + (itsm * itc))
                        kc.pageNumberingSize = mrl.Item(190 + (itsm * itc))
                        kc.pageNumberingDistanceLeft = mrl.Item(191 + (itsm * itc))
                        kc.pageNumberingDistanceBottom = mrl.Item(192 + (itsm * itc))
                        kc.ImageStamp = mrl.Item(193 + (itsm * itc))
                        kc.ImageStampFile = mrl.Item(194 + (itsm * itc))
                        kc.ImageStampFaktor = mrl.Item(195 + (itsm * itc))
                        kc.ImageStampDistanceLeft = mrl.Item(196 + (itsm * itc))
                        kc.ImageStampDistanceBottom = mrl.Item(197 + (itsm * itc))
                        kc.AddImageStampEveryPage = mrl.Item(198 + (itsm * itc))
                        kc.ReadASCII = mrl.Item(199 + (itsm * itc))
                        kc.ReadASCIIRegEx = mrl.Item(200 + (itsm * itc))
                        kc.MaxThreadsToUse = mrl.Item(201 + (itsm * itc))
                        kc.ThreadingForMorePages = mrl.Item(202 + (itsm * itc))
                        kc.EmailAttachmentMinimumSize = mrl.Item(203 + (itsm * itc))
                        kc.ProcessJPG = mrl.Item(204 + (itsm * itc))
                        kc.OCRZone1 = mrl.Item(205 + (itsm * itc))
                        kc.OCRZone1Coordinates = mrl.Item(206 + (itsm * itc))
                        kc.OCRZone1Language = mrl.Item(207 + (itsm * itc))
                        kc.OCRZone1RegEx = mrl.Item(208 + (itsm * itc))
                        kc.OCRZone1RegExGroup = mrl.Item(209 + (itsm * itc))
                        kc.OCRZone1CharWhitelist = mrl.Item(210 + (itsm * itc))
                        kc.OCRZone2 = mrl.Item(211 + (itsm * itc))
                        kc.OCRZone2Coordinates = mrl.Item(212 + (itsm * itc))
                        kc.OCRZone2Language = mrl.Item(213 + (itsm * itc))
                        kc.OCRZone2RegEx = mrl.Item(214 + (itsm * itc))
                        kc.OCRZone2RegExGroup = mrl.Item(215 + (itsm * itc))
                        kc.OCRZone2CharWhitelist = mrl.Item(216 + (itsm * itc))
                        kc.OCRZone3 = mrl.Item(217 + (itsm * itc))
                        kc.OCRZone3Coordinates = mrl.Item(218 + (itsm * itc))
                        kc.OCRZone3Language = mrl.Item(219 + (itsm * itc))
                        kc.OCRZone3RegEx = mrl.Item(220 + (itsm * itc))
                        kc.OCRZone3RegExGroup = mrl.Item(221 + (itsm * itc))
                        kc.OCRZone3CharWhitelist = mrl.Item(222 + (itsm * itc))
                        kc.OCRZone4 = mrl.Item(223 + (itsm * itc))
                        kc.OCRZone4Coordinates = mrl.Item(224 + (itsm * itc))
                        kc.OCRZone4Language = mrl.Item(225 + (itsm * itc))
                        kc.OCRZone4RegEx = mrl.Item(226 + (itsm * itc))
                        kc.OCRZone4RegExGroup = mrl.Item(227 + (itsm * itc))
                        kc.OCRZone4CharWhitelist = mrl.Item(228 + (itsm * itc))
                        kc.OCRZone5 = mrl.Item(229 + (itsm * itc))
                        kc.OCRZone5Coordinates = mrl.Item(230 + (itsm * itc))
                        kc.OCRZone5Language = mrl.Item(231 + (itsm * itc))
                        kc.OCRZone5RegEx = mrl.Item(232 + (itsm * itc))
                        kc.OCRZone5RegExGroup = mrl.Item(233 + (itsm * itc))
                        kc.OCRZone5CharWhitelist = mrl.Item(234 + (itsm * itc))
                        kc.OCRZone6 = mrl.Item(235 + (itsm * itc))
                        kc.OCRZone6Coordinates = mrl.Item(236 + (itsm * itc))
                        kc.OCRZone6Language = mrl.Item(237 + (itsm * itc))
                        kc.OCRZone6RegEx = mrl.Item(238 + (itsm * itc))
                        kc.OCRZone6RegExGroup = mrl.Item(239 + (itsm * itc))
                        kc.OCRZone6CharWhitelist = mrl.Item(240 + (itsm * itc))
                        kc.OCRZone7 = mrl.Item(241 + (itsm * itc))
                        kc.OCRZone7Coordinates = mrl.Item(242 + (itsm * itc))
                        kc.OCRZone7Language = mrl.Item(243 + (itsm * itc))
                        kc.OCRZone7RegEx = mrl.Item(244 + (itsm * itc))
                        kc.OCRZone7RegExGroup = mrl.Item(245 + (itsm * itc))
                        kc.OCRZone7CharWhitelist = mrl.Item(246 + (itsm * itc))
                        kc.FaxDocument = mrl.Item(247 + (itsm * itc))
                        kc.FaxNumber = mrl.Item(248 + (itsm * itc))
                        kc.FaxIP = mrl.Item(249 + (itsm * itc))
                        kc.FaxDeleteProcessedFileAfterFax = mrl.Item(250 + (itsm * itc))
                        kc.FaxEmailAfterFax = mrl.Item(251 + (itsm * itc))
                        kc.FaxMailaddress = mrl.Item(252 + (itsm * itc))
                        kc.TemplateManagementActive = mrl.Item(253 + (itsm * itc))
                        kc.MainOCRWithWhitelist = mrl.Item(254 + (itsm * itc))
                        kc.ESMEnabled = mrl.Item(255 + (itsm * itc))
                        kc.ESMExecuteTime = mrl.Item(256 + (itsm * itc))
                        kc.ESMScriptFile = mrl.Item(257 + (itsm * itc))
                        kc.PictureEnhancement = mrl.Item(258 + (itsm * itc))
                        kc.PicConvertTo8BppGrayScaleAdv = mrl.Item(259 + (itsm * itc))
                        kc.PicRemoveRedComponent = mrl.Item(260 + (itsm * itc))
                        kc.PicRemoveGreenComponent = mrl.Item(261 + (itsm * itc))
                        kc.PicRemoveBlueComponent = mrl.Item(262 + (itsm * itc))
                        kc.PicDelate4Directions = mrl.Item(263 + (itsm * itc))
                        kc.PicDelate8Directions = mrl.Item(264 + (itsm * itc))
                        kc.PicFxBitonalErode8 = mrl.Item(265 + (itsm * itc))
                        kc.PicDespeckle = mrl.Item(266 + (itsm * itc))
                        kc.PicDespeckleMore = mrl.Item(267 + (itsm * itc))
                        kc.PicBitonalRemoveIsolatedDots2x2 = mrl.Item(268 + (itsm * itc))
                        kc.PicAutoDeskew = mrl.Item(269 + (itsm * itc))
                        kc.PicRemoveHolePunch = mrl.Item(270 + (itsm * itc))
                        kc.PicRemoveLinesHorizontal = mrl.Item(271 + (itsm * itc))
                        kc.PicRemoveLinesVertical = mrl.Item(272 + (itsm * itc))
                        kc.PicBitonalTreshhold = mrl.Item(273 + (itsm * itc))
                        kc.ExtractTextAsMetafile = mrl.Item(274 + (itsm * itc))
                        kc.ExtractTextAsMetafilePageSeperator = mrl.Item(275 + (itsm * itc))
                        kc.outputAsJPG = mrl.Item(276 + (itsm * itc))
                        kc.LoopSecurity = mrl.Item(277 + (itsm * itc))
                        kc.DPIConvert2TIF = mrl.Item(278 + (itsm * itc))
                        kc.DeleteLogfileDaily = mrl.Item(279 + (itsm * itc))
                        kc.PickLog = mrl.Item(280 + (itsm * itc))
                        kc.PickLogPath = mrl.Item(281 + (itsm * itc))
                        kc.FolderResponseDelay = mrl.Item(282 + (itsm * itc))
                        kc.CheckForUpdates = mrl.Item(283 + (itsm * itc))
                        kc.IsMasterServer = mrl.Item(284 + (itsm * itc))
                        kc.IsSlaveServer = mrl.Item(285 + (itsm * itc))
                        kc.MasterServerIP = mrl.Item(286 + (itsm * itc))
                        kc.dsDigitalSign = mrl.Item(287 + (itsm * itc))
                        kc.CertificateExists = mrl.Item(288 + (itsm * itc))
                        kc.ChangeFileOwner = mrl.Item(289 + (itsm * itc))
                        kc.ChangeFileOwnerValue = mrl.Item(290 + (itsm * itc))
                        kc.ReadString = mrl.Item(291 + (itsm * itc))
                        kc.ReadSTRINGRegEx = mrl.Item(292 + (itsm * itc))
                        kc.ReadSTRINGFileExtension = mrl.Item(293 + (itsm * itc))
                        kc.AddBarcodeStamp = mrl.Item(294 + (itsm * itc))
                        kc.AddBarcodeStampValue = mrl.Item(295 + (itsm * itc))
                        kc.AddBarcodeStampDistLeft = mrl.Item(296 + (itsm * itc))
                        kc.AddBarcodeStampDistTop = mrl.Item(297 + (itsm * itc))
                        kc.AddBarcodeStampFaktor = mrl.Item(298 + (itsm * itc))
                        kc.AddBarcodeStampEveryPage = mrl.Item(299 + (itsm * itc))
                        kc.EmailCheckAttachmentSize = mrl.Item(300 + (itsm * itc))
                        kc.EmailMaxAttachmentSize = mrl.Item(301 + (itsm * itc))
                        kc.EmptyTheRootDirectoryWhenStart = mrl.Item(302 + (itsm * itc))
                        kc.OCRZone1DeleteBlanks = mrl.Item(303 + (itsm * itc))
                        kc.OCRZone2DeleteBlanks = mrl.Item(304 + (itsm * itc))
                        kc.OCRZone3DeleteBlanks = mrl.Item(305 + (itsm * itc))
                        kc.OCRZone4DeleteBlanks = mrl.Item(306 + (itsm * itc))
                        kc.OCRZone5DeleteBlanks = mrl.Item(307 + (itsm * itc))
                        kc.OCRZone6DeleteBlanks = mrl.Item(308 + (itsm * itc))
                        kc.OCRZone7DeleteBlanks = mrl.Item(309 + (itsm * itc))
                        kc.OCRZone1CharacterReplace = mrl.Item(310 + (itsm * itc))
                        kc.OCRZone2CharacterReplace = mrl.Item(311 + (itsm * itc))
                        kc.OCRZone3CharacterReplace = mrl.Item(312 + (itsm * itc))
                        kc.OCRZone4CharacterReplace = mrl.Item(313 + (itsm * itc))
                        kc.OCRZone5CharacterReplace = mrl.Item(314 + (itsm * itc))
                        kc.OCRZone6CharacterReplace = mrl.Item(315 + (itsm * itc))
                        kc.OCRZone7CharacterReplace = mrl.Item(316 + (itsm * itc))
                        kc.PDF_A_Standard = mrl.Item(317 + (itsm * itc))
                        kc.BlankSpaceDetectorValue = mrl.Item(318 + (itsm * itc))
                        kc.GDrive_enabled = mrl.Item(319 + (itsm * itc))
                        kc.GDrive_Basefolder = mrl.Item(320 + (itsm * itc))
                        kc.GDrive_Foldername = mrl.Item(321 + (itsm * itc))
                        kc.GDrive_Filename = mrl.Item(322 + (itsm * itc))
                        kc.GDrive_RenameFileIfExists = mrl.Item(323 + (itsm * itc))
                        kc.SharePoint_enabled = mrl.Item(324 + (itsm * itc))
                        kc.SharePoint_Online = mrl.Item(325 + (itsm * itc))
                        kc.SharePoint_uri = mrl.Item(326 + (itsm * itc))
                        kc.SharePoint_Folder = mrl.Item(327 + (itsm * itc))
                        kc.SharePoint_useremail = mrl.Item(328 + (itsm * itc))
                        kc.SharePoint_userpass = mrl.Item(329 + (itsm * itc))
                        kc.SharePoint_OverwriteIfExists = mrl.Item(330 + (itsm * itc))
                        kc.SharePoint_NewVersionIfExists = mrl.Item(331 + (itsm * itc))
                        kc.SharePoint_UserEncrypted = mrl.Item(332 + (itsm * itc))
                        kc.SharePoint_filename = mrl.Item(333 + (itsm * itc))
                        kc.SharePoint_foldername = mrl.Item(334 + (itsm * itc))
                        kc.Dropbox_enabled = mrl.Item(335 + (itsm * itc))
                        kc.Dropbox_AccessToken = mrl.Item(336 + (itsm * itc))
                        kc.Dropbox_filename = mrl.Item(337 + (itsm * itc))
                        kc.Dropbox_foldername = mrl.Item(338 + (itsm * itc))
                        kc.Dropbox_OverwriteIfExists = mrl.Item(339 + (itsm * itc))
                        kc.Dropbox_NewVersionIfExists = mrl.Item(340 + (itsm * itc))
                        kc.AttachMetadataFileToPDF = mrl.Item(341 + (itsm * itc))
                        kc.Ftp_enabled = mrl.Item(342 + (itsm * itc))
                        kc.Ftp_ServerAddress = mrl.Item(343 + (itsm * itc))
                        kc.Ftp_Basefolder = mrl.Item(344 + (itsm * itc))
                        kc.Ftp_username = mrl.Item(345 + (itsm * itc))
                        kc.Ftp_userpass = mrl.Item(346 + (itsm * itc))
                        kc.Ftp_OverwriteIfExists = mrl.Item(347 + (itsm * itc))
                        kc.Ftp_NewVersionIfExists = mrl.Item(348 + (itsm * itc))
                        kc.Ftp_UserpassEncrypted = mrl.Item(349 + (itsm * itc))
                        kc.Ftp_filename = mrl.Item(350 + (itsm * itc))
                        kc.Ftp_foldername = mrl.Item(351 + (itsm * itc))
                        kc.CloudDeleteFileAfterProcess = mrl.Item(352 + (itsm * itc))
                        kc.DeletePagesWithSpecificText = mrl.Item(353 + (itsm * itc))
                        kc.DeletePagesWithSpecificTextRegEx1 = mrl.Item(354 + (itsm * itc))
                        kc.DeletePagesWithSpecificTextRegEx2 = mrl.Item(355 + (itsm * itc))
                        kc.DeletePagesWithSpecificTextRegEx3 = mrl.Item(356 + (itsm * itc))
                        kc.DeletePagesWithSpecificTextRegEx1G = mrl.Item(357 + (itsm * itc))
                        kc.DeletePagesWithSpecificTextRegEx2G = mrl.Item(358 + (itsm * itc))
                        kc.DeletePagesWithSpecificTextRegEx3G = mrl.Item(359 + (itsm * itc))
                        kc.BlankPageSplitting = mrl.Item(360 + (itsm * itc))
                        kc.DailyConfigBackupCreate = mrl.Item(361 + (itsm * itc))
                        kc.DailyConfigBackupHistory = mrl.Item(362 + (itsm * itc))
                        kc.PicFXEdgeEnhance = mrl.Item(363 + (itsm * itc))
                        kc.mrcCompression = mrl.Item(364 + (itsm * itc))
                        kc.GetAlsoBodyOfEmail = mrl.Item(365 + (itsm * itc))
                        kc.LoggedInUserFromVar = mrl.Item(366 + (itsm * itc))
                        kc.oneQ_active = mrl.Item(367 + (itsm * itc))
                        kc.oneQ_ProcessName = mrl.Item(368 + (itsm * itc))
                        kc.EmailSaveAttachmentsInSeperateFolder = mrl.Item(369 + (itsm * itc))
                        kc.EmailSaveAttachmentsInSeperateFolderName = mrl.Item(370 + (itsm * itc))
                        kc.InputMoveFileAfterProcess = mrl.Item(371 + (itsm * itc))
                        kc.InputMoveFileAfterProcessName = mrl.Item(372 + (itsm * itc))
                        kc.FileFormatNotConvertableFolder = mrl.Item(373 + (itsm * itc))
                        kc.FileFormatNotConvertableEmail = mrl.Item(374 + (itsm * itc))
                        kc.FileFormatNotConvertableAlwaysMail = mrl.Item(375 + (itsm * itc))
                        kc.AttachMailbodyToFile = mrl.Item(376 + (itsm * itc))
                        kc.ChangeFolderOwner = mrl.Item(377 + (itsm * itc))
                        kc.BC7IsJobSplitter = mrl.Item(378 + (itsm * itc))
                        kc.BC7IsJobSplitterValue = mrl.Item(379 + (itsm * itc))
                        kc.EmailImapMoveToFolder = mrl.Item(380 + (itsm * itc))
                        kc.XeroxEmbActive = mrl.Item(381 + (itsm * itc))
                        kc.XeroxEmbProcessname = mrl.Item(382 + (itsm * itc))
                        kc.XeroxEmbDescription = mrl.Item(383 + (itsm * itc))
                        kc.XeroxEmbVorlagenaufdruck = mrl.Item(384 + (itsm * itc))
                        kc.XeroxEmbAusgabefarbe = mrl.Item(385 + (itsm * itc))
                        kc.XeroxEmbAuflösung = mrl.Item(386 + (itsm * itc))
                        kc.XeroxEmbVorlagenformat = mrl.Item(387 + (itsm * itc))
                        kc.XeroxEmbXst = mrl.Item(388 + (itsm * itc))
                        kc.XeroxEmbAusgabeformat = mrl.Item(389 + (itsm * itc))
                        kc.JustMoveInputfileToOutputfolder = mrl.Item(390 + (itsm * itc))
                        kc.Webdav_enabled = mrl.Item(391 + (itsm * itc))
                        kc.Webdav_Url = mrl.Item(392 + (itsm * itc))
                        kc.Webdav_Port = mrl.Item(393 + (itsm * itc))
                        kc.Webdav_username = mrl.Item(394 + (itsm * itc))
                        kc.Webdav_password = mrl.Item(395 + (itsm * itc))
                        kc.DAenabled = mrl.Item(396 + (itsm * itc))
                        kc.DAPathToDbFolder = mrl.Item(397 + (itsm * itc))
                        kc.DATags = mrl.Item(398 + (itsm * itc))
                        kc.DAWv = mrl.Item(399 + (itsm * itc))
                        kc.ScaleImageEnabled = mrl.Item(400 + (itsm * itc))
                        kc.ScaleImageWidthThreshold = mrl.Item(401 + (itsm * itc))
                        kc.ScaleImageHeightThreshold = mrl.Item(402 + (itsm * itc))
                        kc.ScaleImageWidthTarget = mrl.Item(403 + (itsm * itc))
                        kc.ScaleImageHeightTarget = mrl.Item(404 + (itsm * itc))
                        kc.ScaleImageInterpolation = mrl.Item(405 + (itsm * itc))
                        kc.ScaleImageResolution = mrl.Item(406 + (itsm * itc))
                        kc.TemplateManagerNutzen = mrl.Item(407 + (itsm * itc))
                        kc.TemplateManagerTemplateDB = mrl.Item(408 + (itsm * itc))
                        kc.TemplateManagerDoctypeDB = mrl.Item(409 + (itsm * itc))
                        kc.TemplateManagerImageDB = mrl.Item(410 + (itsm * itc))
                        kc.TemplateManagerMinimumConfidence = mrl.Item(411 + (itsm * itc))
                        kc.TemplateManagerTrainingspfad = mrl.Item(412 + (itsm * itc))
                        kc.TemplateManagerEmail = mrl.Item(413 + (itsm * itc))
                        kc.PdfEncryptionEnabled = mrl.Item(414 + (itsm * itc))
                        kc.PdfEncryptionUserpass = mrl.Item(415 + (itsm * itc))
                        kc.PdfEncryptionOwnerPass = mrl.Item(416 + (itsm * itc))
                        kc.PdfEncryptionCanPrint = mrl.Item(417 + (itsm * itc))
                        kc.PdfEncryptionCanCopy = mrl.Item(418 + (itsm * itc))
                        kc.PdfEncryptionCanModify = mrl.Item(419 + (itsm * itc))
                        kc.PdfEncryptionCanAddNotes = mrl.Item(420 + (itsm * itc))
                        kc.PdfEncryptionCanFillFields = mrl.Item(421 + (itsm * itc))
                        kc.PdfEncryptionCanCopyAccess = mrl.Item(422 + (itsm * itc))
                        kc.PdfEncryptionCanAssemble = mrl.Item(423 + (itsm * itc))
                        kc.PdfEncryptionCanPrintFull = mrl.Item(424 + (itsm * itc))
                        kc.tifCompression = mrl.Item(425 + (itsm * itc))
                        kc.AddMetafileToEmailAsAttachment = mrl.Item(426 + (itsm * itc))
                        kc.WriteXstCopy = mrl.Item(427 + (itsm * itc))
                        kc.ESMScriptFileTempStorePath = mrl.Item(428 + (itsm * itc))
                        kc.CreateMetafileANSI = mrl.Item(429 + (itsm * itc))
                        kc.ReadDatamatrixOnLastPageRegEx = mrl.Item(430 + (itsm * itc))
                        kc.GetAllBarcodes = mrl.Item(431 + (itsm * itc))
                        kc.CheckIsAccountDisabled = mrl.Item(432 + (itsm * itc))
                        kc.WaitForFilesInUse = mrl.Item(433 + (itsm * itc))
                        kc.WaitForFilesInUseTime = mrl.Item(434 + (itsm * itc))
                        kc.lckFolderWaitTime = mrl.Item(435 + (itsm * itc))
                        kc.ScriptingModuleHoldScript = mrl.Item(436 + (itsm * itc))
                        kc.PdfAdvancedImageCompressionColorDetection = mrl.Item(437 + (itsm * itc))
                        kc.tm = mrl.Item(438 + (itsm * itc))
                        kc.DataExchanger = mrl.Item(439 + (itsm * itc))
                        kc.ESMFile = mrl.Item(440 + (itsm * itc))
                        kc.SAPExportfileANSI = mrl.Item(441 + (itsm * itc))
                        kc.ReadDatamatrixOnLastPage = mrl.Item(442 + (itsm * itc))
                        kc.WriteMetaDateToPDF = mrl.Item(443 + (itsm * itc))
                        kc.LDAPHomeDirExchange = mrl.Item(444 + (itsm * itc))
                        kc.TheTextInEmailBody = mrl.Item(445 + (itsm * itc))
                        kc.HelperBCConvert1bppTreshold = mrl.Item(446 + (itsm * itc))
                        kc.DeleteOrgFilepathAfterProcess = mrl.Item(447 + (itsm * itc))
                        kc.BC6IsJobSplitter = mrl.Item(448 + (itsm * itc))
                        kc.BC6IsJobSplitterValue = mrl.Item(449 + (itsm * itc))
                        kc.BC5IsJobSplitter = mrl.Item(450 + (itsm * itc))
                        kc.BC5IsJobSplitterValue = mrl.Item(451 + (itsm * itc))
                        kc.BC4IsJobSplitter = mrl.Item(452 + (itsm * itc))
                        kc.BC4IsJobSplitterValue = mrl.Item(453 + (itsm * itc))
                        kc.BC3IsJobSplitter = mrl.Item(454 + (itsm * itc))
                        kc.BC3IsJobSplitterValue = mrl.Item(455 + (itsm * itc))
                        kc.BC2IsJobSplitter = mrl.Item(456 + (itsm * itc))
                        kc.BC2IsJobSplitterValue = mrl.Item(457 + (itsm * itc))
                        kc.BC1IsJobSplitter = mrl.Item(458 + (itsm * itc))
                        kc.BC1IsJobSplitterValue = mrl.Item(459 + (itsm * itc))
                        kc.WriteXmlCopy = mrl.Item(460 + (itsm * itc))
                        kc.NoSecondMetafileIfScanToExistingPDF = mrl.Item(461 + (itsm * itc))
                        kc.ConvertXmlToPDF = mrl.Item(462 + (itsm * itc))
                        kc.ConvertXmlToPDFDeleteXml = mrl.Item(463 + (itsm * itc))
                        kc.EmbeddFileInPdf = mrl.Item(464 + (itsm * itc))
                        kc.EmbeddFileExtension = mrl.Item(465 + (itsm * itc))
                        kc.EmbeddFileDeleteAfter = mrl.Item(466 + (itsm * itc))
                        kc.EmbeddFileEmbeddedFilename = mrl.Item(467 + (itsm * itc))
                        kc.ZUGFeRD = mrl.Item(468 + (itsm * itc))
                        kc.ZUGFeRD_Profil = mrl.Item(469 + (itsm * itc))
                        kc.HandwrittenOCR = mrl.Item(470 + (itsm * itc))
                        kc.LDAP_Field = mrl.Item(471 + (itsm * itc))
                        kc.toccoURL = mrl.Item(472 + (itsm * itc))
                        kc.toccoUser = mrl.Item(473 + (itsm * itc))
                        kc.toccoAPIKey = mrl.Item(474 + (itsm * itc))
                        kc.toccoXBusinessHeader = mrl.Item(475 + (itsm * itc))
                        kc.processInformationEmail = mrl.Item(476 + (itsm * itc))
                        kc.vitecUrl = mrl.Item(477 + (itsm * itc))
                        kc.vitecUser = mrl.Item(478 + (itsm * itc))
                        kc.vitecPassword = mrl.Item(479 + (itsm * itc))
                        kc.vitecAdvertise = mrl.Item(480 + (itsm * itc))
                        kc.toccoResourcePK = mrl.Item(481 + (itsm * itc))
                        kc.OneDriveJSON = mrl.Item(482 + (itsm * itc))
                        kc.emailOutJSON = mrl.Item(483 + (itsm * itc))
                        kc.eGeckoConfig = mrl.Item(484 + (itsm * itc))
                        kc.EfaliaConfig = mrl.Item(485 + (itsm * itc))
                        kc.chatGPT_prompt = mrl.Item(486 + (itsm * itc))
                        ' The last four values are read inside Try blocks. When reading or
                        ' converting one throws, the config gets a default: 0.2 for temperature, 0
                        ' for the word limit, a fixed model name, and for the batch JSON whatever
                        ' the object was constructed with.
                        Try
                            kc.chatGPT_temperature = mrl.Item(487 + (itsm * itc))
                        Catch ex As Exception
                            kc.chatGPT_temperature = 0.2
                        End Try
                        Try
                            kc.chatGPT_WordLimit = mrl.Item(488 + (itsm * itc))
                        Catch ex As Exception
                            kc.chatGPT_WordLimit = 0
                        End Try
                        Try
                            kc.chatGPT_KiModell = mrl.Item(489 + (itsm * itc))
                        Catch ex As Exception
                            kc.chatGPT_KiModell = "gpt-3.5-turbo"
                        End Try
                        Try
                            kc.chatGptBatchJSON = mrl.Item(490 + (itsm * itc))
                        Catch ex As Exception
                            'Might be empty
                        End Try
                        ' Each row's Try blocks work independently, so a default in one config
                        ' does not affect the next.
                        retLst.Add(kc)
                        itc = itc + 1
                    Next
                End If
            End If
            Return retLst
        End Function

        ''' <summary>
        ''' The join returns paths only for a configID that exists in _c2pdf_konfig_alt. localdb
        ''' False yields an empty list.
        ''' </summary>
        Public Function GetAllWatchedFoldersAlt(ConfigID As Integer) As List(Of String)
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT Path FROM _c2pdf_watchedfolders_alt JOIN _c2pdf_konfig_alt ON _c2pdf_watchedfolders_alt.configID = _c2pdf_konfig_alt.kID_alt WHERE _c2pdf_watchedfolders_alt.configID='" & ConfigID & "';", 1)
            End If
            Return retLst
        End Function

        ''' <summary>
        ''' Reads all doctypes with their retention rule into DocTypeObject items. localdb False
        ''' gives an empty list.
        ''' </summary>
        Public Function GetDocTypes() As List(Of DocTypeObject)
            Dim retLst As New List(Of DocTypeObject)
            If localdb = True Then
                Dim rawmrl As New List(Of String)
                rawmrl = LocalTranslator("SELECT DTid, name, DeleteAfter FROM _doctypes;", 1)
                ' Rows are three values wide: Step 2 plus the i = i + 1 inside advance i by 3, so
                ' i lands on 0, 3, 6 and reads DTid, name and DeleteAfter.
                For i = 0 To rawmrl.Count - 1 Step +2
                    Dim tmpDT As New DocTypeObject
                    tmpDT.ID = rawmrl(i)
                    tmpDT.Name = rawmrl(i + 1)
                    tmpDT.DeleteAfter = rawmrl(i + 2)
                    retLst.Add(tmpDT)
                    i = i + 1
                Next
            End If
            Return retLst
        End Function

        ''' <summary>
        ''' Rewrites one metadata field definition. Enum arguments are stored as their integer
        ''' values and Booleans as 0 or 1 via ConvertBoolToInt.
        ''' </summary>
        Public Function EditMetadataFromDoctype(ByVal doctypemetadataID As Integer, ByVal Name As String, ByVal Datatyp As DocTypeMetadataObject.Datentyp, ByVal Required As Boolean, ByVal Aktiv As DocTypeMetadataObject.Activity, ByVal RunCode As String, ByVal Digits As Integer, ByVal CheckDuplicate As Boolean) As OperationalResult(Of String)
            Dim retvalue As New OperationalResult(Of String)
            'get parent doctype
            Dim oResult As OperationalResult(Of String)
            ' Only the field's parent doctype is checked for existence before the update. An
            ' unknown dtmID gives HasError without writing.
            oResult = LocalTranslatorLogging("SELECT dt.DTid FROM _doctypes dt INNER JOIN _doctypemeta dtm ON dtm.doctypeID=dt.DTid WHERE dtm.dtmID='" & doctypemetadataID & "';", 1)
            If oResult.ResultList.Count > 0 Then ' doctype exists
                'update metadataobject
                retvalue = LocalTranslatorLogging("UPDATE _doctypemeta SET Name='" & EscapeProblematicCharacters(Name) & "', Typ='" & Convert.ToInt32(Datatyp) & "', Required='" & ConvertBoolToInt(Required) & "', Aktiv='" & Convert.ToInt32(Aktiv) & "', RunCode='" & EscapeProblematicCharacters(RunCode) & "', Digits='" & Digits & "', CheckDuplicate='" & ConvertBoolToInt(CheckDuplicate) & "' WHERE dtmID='" & doctypemetadataID & "';", 2)
            Else ' doctype doesn´t exist
                retvalue.HasError = True
                retvalue.Success = False
            End If
            Return retvalue
        End Function

        ''' <summary>
        ''' Reads the current account's log entries, three values per row, into Log_Object items.
        ''' ResultList keeps the raw values.
        ''' </summary>
        Public Function GetAllLogs() As OperationalResult(Of String)
            Dim ReturnValue As OperationalResult(Of String) = LocalTranslatorLogging("SELECT timestamp, loginfo, mariaDBver FROM _log WHERE accID='" & AccountID & "';", 1)
            If ReturnValue.ResultList.Count > 0 Then
                Dim columnCount As Integer = 3
                Dim rowCount As Integer
                rowCount = ReturnValue.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New Log_Object
                    localNewItem.timestamp = ReturnValue.ResultList(0 + (columnCount * listcount))
                    localNewItem.loginfo = ReturnValue.ResultList(1 + (columnCount * listcount))
                    localNewItem.mariaDBver = ReturnValue.ResultList(2 + (columnCount * listcount))
                    ReturnValue.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Writes at most one 'Upgraded to Version: x' entry per account and version. If an entry
        ''' with that text exists, it returns Success without writing.
        ''' </summary>
        Public Function WriteVersionUpgradeLog(ByVal currentVersion As String) As OperationalResult(Of String)
            Dim retval As OperationalResult(Of String)
            ' The version is escaped the same way here as in the insert, so a version containing
            ' quotes still matches its earlier entry.
            Dim checklist As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT loginfo FROM _log WHERE accID='{0}' AND loginfo='Upgraded to Version: {1}';", AccountID, EscapeProblematicCharacters(currentVersion)), 1)
            If checklist.ResultList.Count = 0 Then
                'Log-Eintrag
                Dim tmp = LocalTranslatorLogging("SELECT @@VERSION;", 1)
                ' The database server's version string from SELECT @@VERSION is stored with each
                ' log entry. An empty result would throw here.
                Dim mariaDBver As String = tmp.ResultList(0)
                retval = LocalTranslatorLogging(String.Format("INSERT INTO _log(loginfo, mariaDBver, accID) VALUES('Upgraded to Version: {0}', '{1}', '{2}');", EscapeProblematicCharacters(currentVersion), mariaDBver, AccountID), 2)
            Else
                retval = New OperationalResult(Of String)
                retval.Success = True
                retval.HasError = False
            End If
            Return retval
        End Function

        ''' <summary>
        ''' Uses the same entry layout as WriteVersionUpgradeLog, with the escaped logtext as
        ''' loginfo and no check for an existing entry.
        ''' </summary>
        Public Function WriteGeneralLog(ByVal currentVerison As String, ByVal logtext As String) As OperationalResult(Of String)
            Dim tmp = LocalTranslatorLogging("SELECT @@VERSION;", 1)
            Dim mariaDBver As String = tmp.ResultList(0)
            Dim retval As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("INSERT INTO _log(loginfo, mariaDBver, accID) VALUES('{0}', '{1}', '{2}');", EscapeProblematicCharacters(logtext), mariaDBver, AccountID), 2)
            Return retval
        End Function

        ''' <summary>
        ''' Records token and size counts for one processed input file under the current account.
        ''' The file name is escaped; the numbers are written as quoted integers.
        ''' </summary>
        Public Function AddChatGptLog(ByVal inputfilename As String, ByVal prompt_tokens As Integer, ByVal completion_tokens As Integer, ByVal total_tokens As Integer, ByVal documentCharactersCount As Integer, ByVal promptCharactersCount As Integer, ByVal AnzahlSeiten As Integer) As OperationalResult(Of String)
            Dim retval As OperationalResult(Of String)
            retval = LocalTranslatorLogging(String.Format("INSERT INTO _chatgptlog(inputfilename, prompt_tokens, completion_tokens, total_tokens, documentCharactersCount, promptCharactersCount, AnzahlSeiten, accID) VALUES('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}');", EscapeProblematicCharacters(inputfilename), prompt_tokens, completion_tokens, total_tokens, documentCharactersCount, promptCharactersCount, AnzahlSeiten, AccountID), 2)
            Return retval
        End Function

        ''' <summary>
        ''' Reads the current account's token log, eight values per row, into ChatGptLog_Object
        ''' items.
        ''' </summary>
        Public Function GetAllChatGptLogs() As OperationalResult(Of String)
            Dim ReturnValue As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT timestamp, inputfilename, prompt_tokens, completion_tokens, total_tokens, documentCharactersCount, promptCharactersCount, AnzahlSeiten FROM _chatgptlog WHERE accID='{0}';", AccountID), 1)
            If ReturnValue.ResultList.Count > 0 Then
                Dim columnCount As Integer = 8
                Dim rowCount As Integer
                rowCount = ReturnValue.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New ChatGptLog_Object
                    localNewItem.timestamp = ReturnValue.ResultList(0 + (columnCount * listcount))
                    localNewItem.inputfilename = ReturnValue.ResultList(1 + (columnCount * listcount))
                    localNewItem.prompt_tokens = ReturnValue.ResultList(2 + (columnCount * listcount))
                    localNewItem.completion_tokens = ReturnValue.ResultList(3 + (columnCount * listcount))
                    localNewItem.total_tokens = ReturnValue.ResultList(4 + (columnCount * listcount))
                    localNewItem.documentCharactersCount = ReturnValue.ResultList(5 + (columnCount * listcount))
                    localNewItem.promptCharactersCount = ReturnValue.ResultList(6 + (columnCount * listcount))
                    localNewItem.AnzahlSeiten = ReturnValue.ResultList(7 + (columnCount * listcount))
                    ReturnValue.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' DATE_FORMAT '%Y-%m' on both sides keeps rows from the database server's current calendar
        ''' month. Grouping by account name and mail gives one summary row. Each summary also
        ''' carries the emails of the account's enabled users.
        ''' </summary>
        Public Function GetAllChatGptLogsOfActualMonth() As OperationalResult(Of String)
            Dim ReturnValue As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT a.accountname, a.accountmail, SUM(c.total_tokens) AS TotalTokens, SUM(c.AnzahlSeiten) AS TotalPages FROM _chatgptlog c INNER JOIN _accounts a ON c.accID = a.Aid WHERE DATE_FORMAT(c.timestamp, '%Y-%m') = DATE_FORMAT(NOW(), '%Y-%m') AND accID='{0}' GROUP BY a.accountname, a.accountmail;", AccountID), 1)
            Dim userList As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT email FROM _users WHERE accID='{0}' AND enabled = 1;", AccountID), 1)
            If ReturnValue.ResultList.Count > 0 Then
                Dim columnCount As Integer = 4
                Dim rowCount As Integer
                rowCount = ReturnValue.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New ChatGPTLogMonthlySummary
                    ' QueryDate and the year and month come from this process's clock, while the
                    ' query used the server's NOW(). Near a month boundary the two can differ.
                    localNewItem.QueryDate = DateTime.Now
                    localNewItem.FilteredYear = DateTime.Now.Year
                    localNewItem.FilteredMonth = DateTime.Now.Month
                    localNewItem.AccountName = ReturnValue.ResultList(0 + (columnCount * listcount))
                    localNewItem.AccountMail = ReturnValue.ResultList(1 + (columnCount * listcount))
                    localNewItem.TotalTokens = ReturnValue.ResultList(2 + (columnCount * listcount))
                    localNewItem.TotalPages = ReturnValue.ResultList(3 + (columnCount * listcount))
                    If userList.ResultList.Count > 0 Then
                        For ito = 0 To userList.ResultList.Count - 1
                            localNewItem.userList.Add(userList.ResultList(ito))
                        Next
                    End If
                    ReturnValue.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' The query sums tokens for the day before the server's current date (CURDATE() - INTERVAL
        ''' 1 DAY), split into total, prompt and completion tokens.
        ''' </summary>
        Public Function GetAllChatGptLogsOfActualDay() As OperationalResult(Of String)
            Dim ReturnValue As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT a.accountname, a.accountmail, SUM(c.total_tokens) AS TotalTokens, SUM(c.prompt_tokens) AS PromptTokens, SUM(c.completion_tokens) AS CompletionTokens FROM _chatgptlog c INNER JOIN _accounts a ON c.accID = a.Aid WHERE DATE(c.timestamp) = CURDATE() - INTERVAL 1 DAY AND accID='{0}' GROUP BY a.accountname, a.accountmail;", AccountID), 1)
            Dim userList As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT email FROM _users WHERE accID='{0}' AND enabled = 1;", AccountID), 1)
            If ReturnValue.ResultList.Count > 0 Then
                Dim columnCount As Integer = 5
                Dim rowCount As Integer
                rowCount = ReturnValue.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New ChatGPTLogDaylySummary
                    localNewItem.QueryDate = DateTime.Now
                    localNewItem.FilteredYear = DateTime.Now.Year
                    localNewItem.FilteredMonth = DateTime.Now.Month
                    localNewItem.AccountName = ReturnValue.ResultList(0 + (columnCount * listcount))
                    localNewItem.AccountMail = ReturnValue.ResultList(1 + (columnCount * listcount))
                    localNewItem.TotalTokens = ReturnValue.ResultList(2 + (columnCount * listcount))
                    localNewItem.PromptTokens = ReturnValue.ResultList(3 + (columnCount * listcount))
                    localNewItem.CompletionTokens = ReturnValue.ResultList(4 + (columnCount * listcount))
                    If userList.ResultList.Count > 0 Then
                        For ito = 0 To userList.ResultList.Count - 1
                            localNewItem.userList.Add(userList.ResultList(ito))
                        Next
                    End If
                    ReturnValue.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            ElseIf ReturnValue.Success Then
                Dim localNewItem As New ChatGPTLogDaylySummary
                localNewItem.QueryDate = DateTime.Now
                localNewItem.FilteredYear = DateTime.Now.Year
                localNewItem.FilteredMonth = DateTime.Now.Month
                localNewItem.AccountName = ""
                localNewItem.AccountMail = ""
                localNewItem.TotalTokens = 0
                localNewItem.PromptTokens = 0
                localNewItem.CompletionTokens = 0
                If userList.ResultList.Count > 0 Then
                    For ito = 0 To userList.ResultList.Count - 1
                        localNewItem.userList.Add(userList.ResultList(ito))
                    Next
                End If
                ReturnValue.ResultObjectList.Add(localNewItem)
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' The view dataset must exist exactly once for the current account before the link is
        ''' inserted. Anker may hold several comma-separated fragments, which
        ''' GetAnkerLinkTrefferListe splits.
        ''' </summary>
        Public Function AddAnkerLinkForViewdatasetID(vdsID As Integer, Anker As String) As OperationalResult(Of String)
            Dim verify As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT vdsID FROM _viewdataset WHERE vdsID='{0}' AND accID='{1}';", vdsID, AccountID), 1)
            If verify.ResultList.Count = 1 Then
                Return LocalTranslatorLogging("INSERT INTO _ankerlinks (anker, accID, linked_viewdatasetID) VALUES ('" & EscapeProblematicCharacters(Anker) & "'  , '" & AccountID & "'  , '" & vdsID & "');", 2)
            Else
                Dim ReturnValue As New OperationalResult(Of String)
                ReturnValue.Success = False
                ReturnValue.HasError = True
                Return ReturnValue
            End If
        End Function

        ''' <summary>
        ''' Reads the current account's anchor links, three values per row, into AnkerLink_Object
        ''' items.
        ''' </summary>
        Public Function GetAllAnkerLinks() As OperationalResult(Of String)
            Dim oResult As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT alID, anker, linked_viewdatasetID FROM _ankerlinks WHERE accID='{0}';", AccountID), 1)
            If Not oResult.Success Then
                Return oResult
            End If
            If oResult.ResultList.Count > 0 Then
                Dim columnCount As Integer = 3
                Dim rowCount As Integer
                rowCount = oResult.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New AnkerLink_Object
                    localNewItem.AnkerLinkID = oResult.ResultList(0 + (columnCount * listcount))
                    localNewItem.Anker = oResult.ResultList(1 + (columnCount * listcount))
                    localNewItem.linked_viewdatasetID = oResult.ResultList(2 + (columnCount * listcount))
                    oResult.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            End If
            Return oResult
        End Function

        ''' <summary>
        ''' Applies the same ownership check as AddAnkerLinkForViewdatasetID to the new target
        ''' dataset. The UPDATE is also limited to the current account, so a link id of another
        ''' account changes nothing.
        ''' </summary>
        Public Function EditAnkerLink(AnkerLinkID As String, newAnker As String, linked_viewdatasetID As Integer) As OperationalResult(Of String)
            Dim verify As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT vdsID FROM _viewdataset WHERE vdsID='{0}' AND accID='{1}';", linked_viewdatasetID, AccountID), 1)
            If verify.ResultList.Count = 1 Then
                Return LocalTranslatorLogging(String.Format("UPDATE _ankerlinks SET anker='{0}', linked_viewdatasetID='{1}' WHERE accID='{2}' AND alID='{3}';", EscapeProblematicCharacters(newAnker), linked_viewdatasetID, AccountID, EscapeProblematicCharacters(AnkerLinkID)), 2)
            Else
                Dim ReturnValue As New OperationalResult(Of String)
                ReturnValue.Success = False
                ReturnValue.HasError = True
                Return ReturnValue
            End If
        End Function

        ''' <summary>
        ''' Scoped to AccountID. The id arrives as a string and is escaped before quoting.
        ''' </summary>
        Public Function DeleteAnkerLink(AnkerlinkID As String) As OperationalResult(Of String)
            Return LocalTranslatorLogging(String.Format("DELETE FROM _ankerlinks WHERE accID='{0}' AND alID='{1}';", AccountID, EscapeProblematicCharacters(AnkerlinkID)), 2)
        End Function

        ''' <summary>
        ''' Returns 'id:name' entries for every anchor link all of whose fragments occur in
        ''' volltext. Any exception is returned as an error result.
        ''' </summary>
        Public Function GetAnkerLinkTrefferListe(volltext As String) As OperationalResult(Of String)
            Try
                Dim ploAlle As OperationalResult(Of String) = GetAllAnkerLinks()
                If Not ploAlle.Success Then
                    Return ploAlle
                End If

                Dim entries As List(Of AnkerLink_Object) = New List(Of AnkerLink_Object)
                For Each oItem As Object In ploAlle.ResultObjectList
                    entries.Add(oItem)
                Next

                'All Anchor-Links (from All Entries)
                Dim anchorLinksTarget As List(Of String) = New List(Of String)
                For Each entry As AnkerLink_Object In entries
                    ' Example: 'Invoice, Total due' splits into 'Invoice' and ' Total due'. Each
                    ' fragment is trimmed before the case-sensitive search.
                    Dim Ankers As List(Of String) = entry.Anker.Split(","c).ToList

                    'All Ankerfragments from one entry
                    Dim counter = 0
                    ' The loop stops at the first missing fragment, so counter equals the fragment
                    ' count only when all were found.
                    For Each singleAnchorText In Ankers
                        If volltext.Contains(singleAnchorText.Trim) Then
                            counter = counter + 1
                        Else
                            Exit For
                        End If
                    Next
                    If counter = Ankers.Count Then 'If all fragments were found
                        Dim viewdatasetName_Object As OperationalResult(Of String) = LocalTranslatorLogging(String.Format("SELECT name FROM _viewdataset WHERE vdsID='{0}' AND accID='{1}'", entry.linked_viewdatasetID, AccountID), 1)
                        ' A hit is added as 'id:name', e.g. '12:Invoices'. If the dataset has no
                        ' name row for this account, ResultList(0) throws and the Catch reports
                        ' it.
                        anchorLinksTarget.Add(String.Format("{0}:{1}", entry.linked_viewdatasetID, viewdatasetName_Object.ResultList(0)))
                    End If
                Next

                ' Hits are returned in ResultList; ResultObjectList stays empty.
                Return New OperationalResult(Of String)() With {.Success = True, .HasError = False, .HasException = False, .ResultList = anchorLinksTarget}
            Catch ex As Exception
                Return New OperationalResult(Of String)() With {.Success = False, .HasError = True, .HasException = True, .Exception = ex, .ExceptionMessage = ex.Message}
            End Try
        End Function

        ''' <summary>
        ''' Keeps the first object for each ID in input order and drops later ones. ID is read
        ''' late-bound, so each item must expose an ID member.
        ''' </summary>
        Private Function DeleteDoublicates(Of Type)(oList As List(Of Object)) As List(Of Object)
            Dim retList As New List(Of Object)
            For Each entry As Object In oList
                If Not SearchInList(retList, entry.ID) Then
                    retList.Add(entry)
                End If
            Next
            Return retList
        End Function

        ''' <summary>
        ''' True if any item's ID equals val. Any exception, such as an item without ID, is treated
        ''' as not found.
        ''' </summary>
        Private Function SearchInList(ByVal lst As List(Of Object), ByVal val As Integer) As Boolean
            Try
                If IsNothing(lst.Find(Function(x) x.ID = val)) Then Return False
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Prepares text for a single-quoted SQL literal. Backslashes are doubled first, so the
        ''' backslashes added for double quotes are not doubled again. Example: O'Neil "A" \x
        ''' becomes O''Neil \"A\" \\x. Nothing is returned unchanged.
        ''' </summary>
        Private Function EscapeProblematicCharacters(ByVal inputString As String) As String
            If IsNothing(inputString) Then
                Return inputString
            Else
                Return (New System.Text.StringBuilder(inputString).Replace("\", "\\").Replace("""", "\""").Replace("'", "''")).ToString()
            End If
        End Function

        ''' <summary>
        ''' Returns the SHA-512 hash of the UTF-8 bytes as 128 uppercase hex characters, or an empty
        ''' string if hashing throws.
        ''' </summary>
        Private Function GenerateSHA512String(ByVal inputString) As String
            Try
                Dim sha512 As System.Security.Cryptography.SHA512 = System.Security.Cryptography.SHA512.Create()
                Dim bytes As Byte() = sha512.ComputeHash(System.Text.Encoding.UTF8.GetBytes(inputString))
                Dim sb As New System.Text.StringBuilder()
                For i As Integer = 0 To bytes.Length - 1
                    sb.Append(bytes(i).ToString("X2"))
                Next
                Return sb.ToString()
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Builds the per-account key: the account name turned into digits by
        ''' ReplaceLettersWithNumbers, followed by a fixed key, cut to 8 characters. Example: name
        ''' 'Ab' gives '2624', so the key is '2624' plus the first four characters of the fixed key.
        ''' </summary>
        Private Function GenerateCryptoKey() As String
            If AccountID = -1 Then 'If not logged in, the function will fail
                Return ""
            End If
            Dim Cryptokey As String = "<CRYPTO_KEY>"
            Dim accname As OperationalResult(Of String) = LocalTranslatorLogging("SELECT accountname FROM _accounts WHERE Aid='" & AccountID & "';", 1)
            ' An AccountID without an _accounts row makes ResultList(0) throw. Callers such as
            ' GetFileFromCloudDocStore catch that.
            Dim k0 = ReplaceLettersWithNumbers(accname.ResultList(0))
            Dim ck = k0 & Cryptokey
            ck = ck.Substring(0, 8)
            Return ck
        End Function

        ''' <summary>
        ''' Uppercases the input, drops every non-letter, then replaces each letter with a number. A
        ''' to M count down by 2 from 26 to 2; N to Z count up from 1 to 25. Example: 'Mo-1' becomes
        ''' 'MO' and then '23'. Later replacements only match letters, so digits produced earlier
        ''' are never replaced again.
        ''' </summary>
        Private Function ReplaceLettersWithNumbers(ByVal inputString) As String
            Dim regexNumeric As New System.Text.RegularExpressions.Regex("[^a-zA-Z]")
            Return regexNumeric.Replace(inputString.ToString.ToUpper, "").ToString.Replace("A", "26").ToString.Replace("B", "24").ToString.Replace("C", "22").ToString.Replace("D", "20").ToString.Replace("E", "18").ToString.Replace("F", "16").ToString.Replace("G", "14").ToString.Replace("H", "12").ToString.Replace("I", "10").ToString.Replace("J", "8").ToString.Replace("K", "6").ToString.Replace("L", "4").ToString.Replace("M", "2").ToString.Replace("N", "1").ToString.Replace("O", "3").ToString.Replace("P", "5").ToString.Replace("Q", "7").ToString.Replace("R", "9").ToString.Replace("S", "11").ToString.Replace("T", "13").ToString.Replace("U", "15").ToString.Replace("V", "17").ToString.Replace("W", "19").ToString.Replace("X", "21").ToString.Replace("Y", "23").ToString.Replace("Z", "25")
        End Function

        ''' <summary>
        ''' 0 maps to False; any other value, negative included, maps to True.
        ''' </summary>
        Private Function ConvertIntToBool(ByVal number As Integer) As Boolean
            Dim bool As Boolean
            If number = 0 Then bool = False Else bool = True
            Return bool
        End Function

        ''' <summary>
        ''' False maps to 0 and True to 1, the form used for flag columns written by this class.
        ''' </summary>
        Private Function ConvertBoolToInt(ByVal bool As Boolean) As Integer
            Dim number As Integer
            If bool = False Then number = 0 Else number = 1
            Return number
        End Function

        ''' <summary>
        ''' Serializes obj with an XmlSerializer for its runtime type into memory. The stream is
        ''' rewound before reading because Serialize leaves the position at the end.
        ''' </summary>
        Private Function xml_serialize(ByVal obj As Object) As String
            'New parsing of data types in files
            Dim x As New System.Xml.Serialization.XmlSerializer(obj.GetType)
            Dim m As MemoryStream = New System.IO.MemoryStream
            Dim asteR As String

            x.Serialize(m, obj)
            Dim sw As New StreamReader(m)
            sw.BaseStream.Seek(0, SeekOrigin.Begin)
            asteR = sw.ReadToEnd
            Return asteR
        End Function

        ''' <summary>
        ''' Writes s into a MemoryStream and closes the writer, which flushes it. ToArray still
        ''' works on the closed stream, and a new stream over those bytes is deserialized as type t.
        ''' </summary>
        Private Function xmldeserialize_string(ByVal t As Type, ByVal s As String)
            Dim stream As MemoryStream = New MemoryStream()
            Dim writer As StreamWriter = New System.IO.StreamWriter(stream)
            writer.BaseStream.Seek(0, SeekOrigin.End)
            writer.WriteLine(s)
            writer.Close()
            stream = New MemoryStream(stream.ToArray())
            Dim xml As XmlSerializer = New XmlSerializer(t)
            Dim asteR = xml.Deserialize(stream)
            stream.Close()
            Return asteR
        End Function

        ''' <summary>
        ''' Escapes the string fields of the config in place and returns the same object. Calling it
        ''' twice doubles the escaping, e.g. one backslash becomes four.
        ''' </summary>
        Private Function EscapeAllBackslashesInString_Alt(ByVal config As C2PDF_Konfig_AltObject) As C2PDF_Konfig_AltObject
            'General technical notice: MariaDB has a column limit of 65.536, more info at https://dev.mysql.com/doc/refman/8.0/en/column-count-limit.html
            config.FolderToWatch = EscapeProblematicCharacters(config.FolderToWatch)
            config.loglevel = EscapeProblematicCharacters(config.loglevel)
            config.fileFilterOCR = EscapeProblematicCharacters(config.fileFilterOCR)
            config.FilterFilename = EscapeProblematicCharacters(config.FilterFilename)
            config.FilterPath = EscapeProblematicCharacters(config.FilterPath)
            config.ocrlanguage = EscapeProblematicCharacters(config.ocrlanguage)
            config.pdfRotationDegree = EscapeProblematicCharacters(config.pdfRotationDegree)
            config.TextFieldName = EscapeProblematicCharacters(config.TextFieldName)
            config.TextfieldText = EscapeProblematicCharacters(config.TextfieldText)
            config.Fontcolor = EscapeProblematicCharacters(config.Fontcolor)
            config.Bordercolor = EscapeProblematicCharacters(config.Bordercolor)
            config.Backgroundcolor = EscapeProblematicCharacters(config.Backgroundcolor)
            config.CircleLinecolor = EscapeProblematicCharacters(config.CircleLinecolor)
            config.BC1typ = EscapeProblematicCharacters(config.BC1typ)
            config.BC1filter = EscapeProblematicCharacters(config.BC1filter)
            config.BC2typ = EscapeProblematicCharacters(config.BC2typ)
            config.BC2filter = EscapeProblematicCharacters(config.BC2filter)
            config.BC3typ = EscapeProblematicCharacters(config.BC3typ)
            config.BC3filter = EscapeProblematicCharacters(config.BC3filter)
            config.BC4typ = EscapeProblematicCharacters(config.BC4typ)
            config.BC4filter = EscapeProblematicCharacters(config.BC4filter)
            config.BC5typ = EscapeProblematicCharacters(config.BC5typ)
            config.BC5filter = EscapeProblematicCharacters(config.BC5filter)
            config.BC6typ = EscapeProblematicCharacters(config.BC6typ)
            config.BC6filter = EscapeProblematicCharacters(config.BC6filter)
            config.BC7typ = EscapeProblematicCharacters(config.BC7typ)
            config.BC7filter = EscapeProblematicCharacters(config.BC7filter)
            config.BarcodeValue = EscapeProblematicCharacters(config.BarcodeValue)
            config.BarcodetypForSplitting = EscapeProblematicCharacters(config.BarcodetypForSplitting)
            config.BarcodereadSensitivity = EscapeProblematicCharacters(config.BarcodereadSensitivity)
            config.FinalStorePath = EscapeProblematicCharacters(config.FinalStorePath)
            config.FinalFileName = EscapeProblematicCharacters(config.FinalFileName)
            config.MetafileText = EscapeProblematicCharacters(config.MetafileText)
            config.MetafileExtension = EscapeProblematicCharacters(config.MetafileExtension)
            config.MetafileStorepath = EscapeProblematicCharacters(config.MetafileStorepath)
            config.OutputFormat = EscapeProblematicCharacters(config.OutputFormat)
            config.ReadXSTPattern = EscapeProblematicCharacters(config.ReadXSTPattern)
            config.LDAProot = EscapeProblematicCharacters(config.LDAProot)
            config.LDAPserver = EscapeProblematicCharacters(config.LDAPserver)
            config.LDAProot2 = EscapeProblematicCharacters(config.LDAProot2)
            config.LDAPserver2 = EscapeProblematicCharacters(config.LDAPserver2)
            config.LDAProot3 = EscapeProblematicCharacters(config.LDAProot3)
            config.LDAPserver3 = EscapeProblematicCharacters(config.LDAPserver3)
            config.LDAProot4 = EscapeProblematicCharacters(config.LDAProot4)
            config.LDAPserver4 = EscapeProblematicCharacters(config.LDAPserver4)
            config.LDAProot5 = EscapeProblematicCharacters(config.LDAProot5)
            config.LDAPserver5 = EscapeProblematicCharacters(config.LDAPserver5)
            config.LDAPsearchFilter = EscapeProblematicCharacters(config.LDAPsearchFilter)
            config.AddBarcodeType = EscapeProblematicCharacters(config.AddBarcodeType)
            config.AddBarcodeFactorWidth = EscapeProblematicCharacters(config.AddBarcodeFactorWidth)
            config.AddBarcodeData = EscapeProblematicCharacters(config.AddBarcodeData)
            config.ScanlogData = EscapeProblematicCharacters(config.ScanlogData)
            config.ScanlogPath = EscapeProblematicCharacters(config.ScanlogPath)
            config.BackupPath = EscapeProblematicCharacters(config.BackupPath)
            config.folderCounterDigits = EscapeProblematicCharacters(config.folderCounterDigits)
            config.mainCounterDigits = EscapeProblematicCharacters(config.mainCounterDigits)
            config.totalpageCounterDigits = EscapeProblematicCharacters(config.totalpageCounterDigits)
            config.PDFTitle = EscapeProblematicCharacters(config.PDFTitle)
            config.PDFAuthor = EscapeProblematicCharacters(config.PDFAuthor)
            config.PDFSubject = EscapeProblematicCharacters(config.PDFSubject)
            config.PDFKeywords = EscapeProblematicCharacters(config.PDFKeywords)
            config.FolderPriority = EscapeProblematicCharacters(config.FolderPriority)
            config.EmailFrom = EscapeProblematicCharacters(config.EmailFrom)
            config.EmailTo = EscapeProblematicCharacters(config.EmailTo)
            config.EmailCC = EscapeProblematicCharacters(config.EmailCC)
            config.EmailBCC = EscapeProblematicCharacters(config.EmailBCC)
            config.EmailSubject = EscapeProblematicCharacters(config.EmailSubject)
            config.EmailBody = EscapeProblematicCharacters(config.EmailBody)
            config.PrintPrinter = EscapeProblematicCharacters(config.PrintPrinter)
            config.PrintPrinter2 = EscapeProblematicCharacters(config.PrintPrinter2)
            config.PrintPrinter3 = EscapeProblematicCharacters(config.PrintPrinter3)
            config.PrintPrinter4 = EscapeProblematicCharacters(config.PrintPrinter4)
            config.PrintPrinter5 = EscapeProblematicCharacters(config.PrintPrinter5)
            config.PrintCopies = EscapeProblematicCharacters(config.PrintCopies)
            config.PrintDuplexOrientation = EscapeProblematicCharacters(config.PrintDuplexOrientation)
            config.Regex1Pattern = EscapeProblematicCharacters(config.Regex1Pattern)
            config.Regex2Pattern = EscapeProblematicCharacters(config.Regex2Pattern)
            config.Regex3Pattern = EscapeProblematicCharacters(config.Regex3Pattern)
            config.Regex4Pattern = EscapeProblematicCharacters(config.Regex4Pattern)
            config.Regex5Pattern = EscapeProblematicCharacters(config.Regex5Pattern)
            config.Regex6Pattern = EscapeProblematicCharacters(config.Regex6Pattern)
            config.Regex7Pattern = EscapeProblematicCharacters(config.Regex7Pattern)
            config.Regex1Group = EscapeProblematicCharacters(config.Regex1Group)
            config.Regex2Group = EscapeProblematicCharacters(config.Regex2Group)
            config.Regex3Group = EscapeProblematicCharacters(config.Regex3Group)
            config.Regex4Group = EscapeProblematicCharacters(config.Regex4Group)
            config.Regex5Group = EscapeProblematicCharacters(config.Regex5Group)
            config.Regex6Group = EscapeProblematicCharacters(config.Regex6Group)
            config.Regex7Group = EscapeProblematicCharacters(config.Regex7Group)
            config.StoreFileSecondLocation = EscapeProblematicCharacters(config.StoreFileSecondLocation)
            config._folder = EscapeProblematicCharacters(config._folder)
            config._username = EscapeProblematicCharacters(config._username)
            config._password = EscapeProblematicCharacters(config._password)
            config._port = EscapeProblematicCharacters(config._port)
            config._server = EscapeProblematicCharacters(config._server)
            config._emailtyp = EscapeProblematicCharacters(config._emailtyp)
            config._waittime = EscapeProblematicCharacters(config._waittime)
            config.pageNumberingPre = EscapeProblematicCharacters(config.pageNumberingPre)
            config.pageNumberingPost = EscapeProblematicCharacters(config.pageNumberingPost)
            config.ImageStampFile = EscapeProblematicCharacters(config.ImageStampFile)
            config.ReadASCIIRegEx = EscapeProblematicCharacters(config.ReadASCIIRegEx)
            config.OCRZone1Coordinates = EscapeProblematicCharacters(config.OCRZone1Coordinates)
            config.OCRZone1Language = EscapeProblematicCharacters(config.OCRZone1Language)
            config.OCRZone1RegEx = EscapeProblematicCharacters(config.OCRZone1RegEx)
            config.OCRZone1RegExGroup = EscapeProblematicCharacters(config.OCRZone1RegExGroup)
            config.OCRZone1CharWhitelist = EscapeProblematicCharacters(config.OCRZone1CharWhitelist)
            config.OCRZone2Coordinates = EscapeProblematicCharacters(config.OCRZone2Coordinates)
            config.OCRZone2Language = EscapeProblematicCharacters(config.OCRZone2Language)
            config.OCRZone2RegEx = EscapeProblematicCharacters(config.OCRZone2RegEx)
            config.OCRZone2RegExGroup = EscapeProblematicCharacters(config.OCRZone2RegExGroup)
            config.OCRZone2CharWhitelist = EscapeProblematicCharacters(config.OCRZone2CharWhitelist)
            config.OCRZone3Coordinates = EscapeProblematicCharacters(config.OCRZone3Coordinates)
            config.OCRZone3Language = EscapeProblematicCharacters(config.OCRZone3Language)
            config.OCRZone3RegEx = EscapeProblematicCharacters(config.OCRZone3RegEx)
            config.OCRZone3RegExGroup = EscapeProblematicCharacters(config.OCRZone3RegExGroup)
            config.OCRZone3CharWhitelist = EscapeProblematicCharacters(config.OCRZone3CharWhitelist)
            config.OCRZone4Coordinates = EscapeProblematicCharacters(config.OCRZone4Coordinates)
            config.OCRZone4Language = EscapeProblematicCharacters(config.OCRZone4Language)
            config.OCRZone4RegEx = EscapeProblematicCharacters(config.OCRZone4RegEx)
            config.OCRZone4RegExGroup = EscapeProblematicCharacters(config.OCRZone4RegExGroup)
            config.OCRZone4CharWhitelist = EscapeProblematicCharacters(config.OCRZone4CharWhitelist)
            config.OCRZone5Coordinates = EscapeProblematicCharacters(config.OCRZone5Coordinates)
            config.OCRZone5Language = EscapeProblematicCharacters(config.OCRZone5Language)
            config.OCRZone5RegEx = EscapeProblematicCharacters(config.OCRZone5RegEx)
            config.OCRZone5RegExGroup = EscapeProblematicCharacters(config.OCRZone5RegExGroup)
            config.OCRZone5CharWhitelist = EscapeProblematicCharacters(config.OCRZone5CharWhitelist)
            config.OCRZone6Coordinates = EscapeProblematicCharacters(config.OCRZone6Coordinates)
            config.OCRZone6Language = EscapeProblematicCharacters(config.OCRZone6Language)
            config.OCRZone6RegEx = EscapeProblematicCharacters(config.OCRZone6RegEx)
            config.OCRZone6RegExGroup = EscapeProblematicCharacters(config.OCRZone6RegExGroup)
            config.OCRZone6CharWhitelist = EscapeProblematicCharacters(config.OCRZone6CharWhitelist)
            config.OCRZone7Coordinates = EscapeProblematicCharacters(config.OCRZone7Coordinates)
            config.OCRZone7Language = EscapeProblematicCharacters(config.OCRZone7Language)
            config.OCRZone7RegEx = EscapeProblematicCharacters(config.OCRZone7RegEx)
            config.OCRZone7RegExGroup = EscapeProblematicCharacters(config.OCRZone7RegExGroup)
            config.OCRZone7CharWhitelist = EscapeProblematicCharacters(config.OCRZone7CharWhitelist)
            config.FaxNumber = EscapeProblematicCharacters(config.FaxNumber)
            config.FaxIP = EscapeProblematicCharacters(config.FaxIP)
            config.FaxMailaddress = EscapeProblematicCharacters(config.FaxMailaddress)
            config.MainOCRWithWhitelist = EscapeProblematicCharacters(config.MainOCRWithWhitelist)
            config.ESMExecuteTime = EscapeProblematicCharacters(config.ESMExecuteTime)
            config.ESMScriptFile = EscapeProblematicCharacters(config.ESMScriptFile)
            config.ExtractTextAsMetafilePageSeperator = EscapeProblematicCharacters(config.ExtractTextAsMetafilePageSeperator)
            config.DPIConvert2TIF = EscapeProblematicCharacters(config.DPIConvert2TIF)
            config.PickLogPath = EscapeProblematicCharacters(config.PickLogPath)
            config.MasterServerIP = EscapeProblematicCharacters(config.MasterServerIP)
            config.ChangeFileOwnerValue = EscapeProblematicCharacters(config.ChangeFileOwnerValue)
            config.ReadSTRINGRegEx = EscapeProblematicCharacters(config.ReadSTRINGRegEx)
            config.ReadSTRINGFileExtension = EscapeProblematicCharacters(config.ReadSTRINGFileExtension)
            config.AddBarcodeStampValue = EscapeProblematicCharacters(config.AddBarcodeStampValue)
            config.AddBarcodeStampFaktor = EscapeProblematicCharacters(config.AddBarcodeStampFaktor)
            config.OCRZone1CharacterReplace = EscapeProblematicCharacters(config.OCRZone1CharacterReplace)
            config.OCRZone2CharacterReplace = EscapeProblematicCharacters(config.OCRZone2CharacterReplace)
            config.OCRZone3CharacterReplace = EscapeProblematicCharacters(config.OCRZone3CharacterReplace)
            config.OCRZone4CharacterReplace = EscapeProblematicCharacters(config.OCRZone4CharacterReplace)
            config.OCRZone5CharacterReplace = EscapeProblematicCharacters(config.OCRZone5CharacterReplace)
            config.OCRZone6CharacterReplace = EscapeProblematicCharacters(config.OCRZone6CharacterReplace)
            config.OCRZone7CharacterReplace = EscapeProblematicCharacters(config.OCRZone7CharacterReplace)
            config.PDF_A_Standard = EscapeProblematicCharacters(config.PDF_A_Standard)
            config.BlankSpaceDetectorValue = EscapeProblematicCharacters(config.BlankSpaceDetectorValue)
            config.GDrive_Basefolder = EscapeProblematicCharacters(config.GDrive_Basefolder)
            config.GDrive_Foldername = EscapeProblematicCharacters(config.GDrive_Foldername)
            config.GDrive_Filename = EscapeProblematicCharacters(config.GDrive_Filename)
            config.SharePoint_uri = EscapeProblematicCharacters(config.SharePoint_uri)
            config.SharePoint_Folder = EscapeProblematicCharacters(config.SharePoint_Folder)
            config.SharePoint_useremail = EscapeProblematicCharacters(config.SharePoint_useremail)
            config.SharePoint_userpass = EscapeProblematicCharacters(config.SharePoint_userpass)
            config.SharePoint_UserEncrypted = EscapeProblematicCharacters(config.SharePoint_UserEncrypted)
            config.SharePoint_filename = EscapeProblematicCharacters(config.SharePoint_filename)
            config.SharePoint_foldername = EscapeProblematicCharacters(config.SharePoint_foldername)
            config.Dropbox_AccessToken = EscapeProblematicCharacters(config.Dropbox_AccessToken)
            config.Dropbox_filename = EscapeProblematicCharacters(config.Dropbox_filename)
            config.Dropbox_foldername = EscapeProblematicCharacters(config.Dropbox_foldername)
            config.Ftp_ServerAddress = EscapeProblematicCharacters(config.Ftp_ServerAddress)
            config.Ftp_Basefolder = EscapeProblematicCharacters(config.Ftp_Basefolder)
            config.Ftp_username = EscapeProblematicCharacters(config.Ftp_username)
            config.Ftp_userpass = EscapeProblematicCharacters(config.Ftp_userpass)
            config.Ftp_UserpassEncrypted = EscapeProblematicCharacters(config.Ftp_UserpassEncrypted)
            config.Ftp_filename = EscapeProblematicCharacters(config.Ftp_filename)
            config.Ftp_foldername = EscapeProblematicCharacters(config.Ftp_foldername)
            config.DeletePagesWithSpecificTextRegEx1 = EscapeProblematicCharacters(config.DeletePagesWithSpecificTextRegEx1)
            config.DeletePagesWithSpecificTextRegEx2 = EscapeProblematicCharacters(config.DeletePagesWithSpecificTextRegEx2)
            config.DeletePagesWithSpecificTextRegEx3 = EscapeProblematicCharacters(config.DeletePagesWithSpecificTextRegEx3)
            config.DeletePagesWithSpecificTextRegEx1G = EscapeProblematicCharacters(config.DeletePagesWithSpecificTextRegEx1G)
            config.DeletePagesWithSpecificTextRegEx2G = EscapeProblematicCharacters(config.DeletePagesWithSpecificTextRegEx2G)
            config.DeletePagesWithSpecificTextRegEx3G = EscapeProblematicCharacters(config.DeletePagesWithSpecificTextRegEx3G)
            config.LoggedInUserFromVar = EscapeProblematicCharacters(config.LoggedInUserFromVar)
            config.oneQ_ProcessName = EscapeProblematicCharacters(config.oneQ_ProcessName)
            config.EmailSaveAttachmentsInSeperateFolderName = EscapeProblematicCharacters(config.EmailSaveAttachmentsInSeperateFolderName)
            config.InputMoveFileAfterProcessName = EscapeProblematicCharacters(config.InputMoveFileAfterProcessName)
            config.FileFormatNotConvertableFolder = EscapeProblematicCharacters(config.FileFormatNotConvertableFolder)
            config.FileFormatNotConvertableEmail = EscapeProblematicCharacters(config.FileFormatNotConvertableEmail)
            config.BC7IsJobSplitterValue = EscapeProblematicCharacters(config.BC7IsJobSplitterValue)
            config.EmailImapMoveToFolder = EscapeProblematicCharacters(config.EmailImapMoveToFolder)
            config.XeroxEmbProcessname = EscapeProblematicCharacters(config.XeroxEmbProcessname)
            config.XeroxEmbDescription = EscapeProblematicCharacters(config.XeroxEmbDescription)
            config.XeroxEmbVorlagenaufdruck = EscapeProblematicCharacters(config.XeroxEmbVorlagenaufdruck)
            config.XeroxEmbAusgabefarbe = EscapeProblematicCharacters(config.XeroxEmbAusgabefarbe)
            config.XeroxEmbAuflösung = EscapeProblematicCharacters(config.XeroxEmbAuflösung)
            config.XeroxEmbVorlagenformat = EscapeProblematicCharacters(config.XeroxEmbVorlagenformat)
            config.XeroxEmbXst = EscapeProblematicCharacters(config.XeroxEmbXst)
            config.XeroxEmbAusgabeformat = EscapeProblematicCharacters(config.XeroxEmbAusgabeformat)
            config.Webdav_Url = EscapeProblematicCharacters(config.Webdav_Url)
            config.Webdav_Port = EscapeProblematicCharacters(config.Webdav_Port)
            config.Webdav_username = EscapeProblematicCharacters(config.Webdav_username)
            config.Webdav_password = EscapeProblematicCharacters(config.Webdav_password)
            config.DAPathToDbFolder = EscapeProblematicCharacters(config.DAPathToDbFolder)
            config.DATags = EscapeProblematicCharacters(config.DATags)
            config.ScaleImageInterpolation = EscapeProblematicCharacters(config.ScaleImageInterpolation)
            config.TemplateManagerTemplateDB = EscapeProblematicCharacters(config.TemplateManagerTemplateDB)
            config.TemplateManagerDoctypeDB = EscapeProblematicCharacters(config.TemplateManagerDoctypeDB)
            config.TemplateManagerImageDB = EscapeProblematicCharacters(config.TemplateManagerImageDB)
            config.TemplateManagerTrainingspfad = EscapeProblematicCharacters(config.TemplateManagerTrainingspfad)
            config.TemplateManagerEmail = EscapeProblematicCharacters(config.TemplateManagerEmail)
            config.PdfEncryptionUserpass = EscapeProblematicCharacters(config.PdfEncryptionUserpass)
            config.PdfEncryptionOwnerPass = EscapeProblematicCharacters(config.PdfEncryptionOwnerPass)
            config.tifCompression = EscapeProblematicCharacters(config.tifCompression)
            config.ESMScriptFileTempStorePath = EscapeProblematicCharacters(config.ESMScriptFileTempStorePath)
            config.tm = EscapeProblematicCharacters(config.tm)
            config.DataExchanger = EscapeProblematicCharacters(config.DataExchanger)
            config.ESMFile = EscapeProblematicCharacters(config.ESMFile)
            config.LDAPHomeDirExchange = EscapeProblematicCharacters(config.LDAPHomeDirExchange)
            config.BC6IsJobSplitterValue = EscapeProblematicCharacters(config.BC6IsJobSplitterValue)
            config.BC5IsJobSplitterValue = EscapeProblematicCharacters(config.BC5IsJobSplitterValue)
            config.BC4IsJobSplitterValue = EscapeProblematicCharacters(config.BC4IsJobSplitterValue)
            config.BC3IsJobSplitterValue = EscapeProblematicCharacters(config.BC3IsJobSplitterValue)
            config.BC2IsJobSplitterValue = EscapeProblematicCharacters(config.BC2IsJobSplitterValue)
            config.BC1IsJobSplitterValue = EscapeProblematicCharacters(config.BC1IsJobSplitterValue)
            config.EmbeddFileExtension = EscapeProblematicCharacters(config.EmbeddFileExtension)
            config.EmbeddFileEmbeddedFilename = EscapeProblematicCharacters(config.EmbeddFileEmbeddedFilename)
            config.ZUGFeRD_Profil = EscapeProblematicCharacters(config.ZUGFeRD_Profil)
            Return config
        End Function

        ''' <summary>
        ''' Deletes the document if it belongs to the current account, then queries again. It
        ''' returns True when no such row remains, which also covers a document that never existed
        ''' or belongs to another account.
        ''' </summary>
        Public Function DeleteDocByID(DocID As Integer) As Boolean
            LocalTranslatorLogging("DELETE FROM _docs WHERE Did='" & DocID & "' AND accID='" & AccountID & "';", 2)
            Dim tmp1 As OperationalResult(Of String) = LocalTranslatorLogging("SELECT Did FROM _docs WHERE Did='" & DocID & "' AND accID='" & AccountID & "';", 1)
            If tmp1.ResultList.Count = 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' For each document of the account with more than one NULL-timestamp row in _cloudstore,
        ''' it keeps the highest cID as the current version and stamps the others with NOW().
        ''' Example: NULL rows 10, 12 and 15 leave 15 current. GetFileFromCloudDocStore then finds
        ''' exactly one current head. The derived table lets the UPDATE select from the table it
        ''' modifies.
        ''' </summary>
        Public Function FixVersionTimestampError() As OperationalResult(Of String)
            ' Create the SQL statement
            Dim sql As String = String.Format("UPDATE _cloudstore SET timestamp = NOW() WHERE cID IN (SELECT cID FROM (SELECT cID, ROW_NUMBER() OVER (PARTITION BY docID ORDER BY cID DESC) AS rn FROM _cloudstore WHERE timestamp IS NULL AND accID = {0} AND docID IN (SELECT docID FROM _cloudstore WHERE timestamp IS NULL AND accID = {1} GROUP BY docID HAVING COUNT(*) > 1)) AS subquery WHERE rn > 1);",
                                              AccountID,
                                              AccountID)

            ' Execute the SQL statement
            Dim response As OperationalResult(Of String) = LocalTranslatorLogging(sql, 2)

            ' Return the response
            Return response

        End Function

        ''' <summary>
        ''' For each document of the account with more than one timestamped row, it sets the
        ''' timestamp of the row with the highest cID back to NULL, making it the current version.
        ''' Example: stamped rows 10, 12 and 15 make 15 current.
        ''' </summary>
        Public Function FixVersionOldTimestampErrorNoNULLTimestamp() As OperationalResult(Of String)
            ' Create the SQL statement
            Dim sql As String = String.Format("UPDATE _cloudstore SET timestamp = NULL WHERE cID IN (SELECT cID FROM (SELECT cID, ROW_NUMBER() OVER (PARTITION BY docID, accID ORDER BY cID DESC) AS rn FROM _cloudstore WHERE timestamp IS NOT NULL AND docID IN (SELECT docID FROM _cloudstore WHERE timestamp IS NOT NULL AND accID = {0} GROUP BY docID HAVING COUNT(*) > 1) AND accID = {1}) AS subquery WHERE rn = 1);",
                                          AccountID,
                                          AccountID)

            ' Execute the SQL statement
            Dim response As OperationalResult(Of String) = LocalTranslatorLogging(sql, 2)

            ' Return the response
            Return response

        End Function

        ''' <summary>
        ''' Returns every room id in _rooms; the query has no account condition. localdb False gives
        ''' an empty list.
        ''' </summary>
        Public Function GetAllRoomsOfAccount() As List(Of Integer)
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT Rid FROM _rooms;", 1)
            End If
            Return retLst.ConvertAll(Function(i As Integer) Convert.ToInt32(i))

        End Function

        ''' <summary>
        ''' One row is assumed; an unknown roomid makes retLst(0) throw, and localdb False returns
        ''' an empty RoomObject.
        ''' </summary>
        Public Function GetRoomInfo(roomid As Integer) As RoomObject
            Dim dummy As New RoomObject
            Dim retLst As New List(Of String)
            If localdb = True Then
                retLst = LocalTranslator("SELECT Rid, roomname FROM _rooms WHERE Rid='" & roomid & "';", 1)
                dummy.ID = retLst(0)
                dummy.roomname = retLst(1)
            End If
            Return dummy
        End Function

        ''' <summary>
        ''' Reads all view objects, four values per row, and attaches to each the doctype ids it
        ''' filters on.
        ''' </summary>
        Public Function GetAllViewObjectsOfAccount() As OperationalResult(Of String)
            Dim RetVal As OperationalResult(Of String) = LocalTranslatorLogging("SELECT voID, imageID, name, isinroom FROM _viewobject;", 1)
            If Not RetVal.Success Then
                Return RetVal
            End If

            If RetVal.ResultList.Count > 0 Then
                Dim columnCount As Integer = 4
                Dim rowCount As Integer
                rowCount = RetVal.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New ViewObject_Object
                    localNewItem.ID = RetVal.ResultList(0 + (columnCount * listcount))
                    localNewItem.ImageID = RetVal.ResultList(1 + (columnCount * listcount))
                    localNewItem.Name = RetVal.ResultList(2 + (columnCount * listcount))
                    localNewItem.IsInRoom = RetVal.ResultList(3 + (columnCount * listcount))

                    ' One extra query per view object collects its doctype filters. A failure
                    ' returns that result at once, discarding the objects built so far.
                    Dim opr As OperationalResult(Of String) = LocalTranslatorLogging("SELECT doctypeID FROM _filterdoctypesinviewobject WHERE viewObjectID='" & localNewItem.ID & "';", 1)
                    If Not opr.Success Then
                        Return opr
                    End If

                    ' FilteredDoctypeIDs is always set to a list; it is empty when no filter rows
                    ' exist, so callers never see Nothing.
                    If opr.ResultList.Count > 0 Then
                        Dim tempList As List(Of Integer) = New List(Of Integer)
                        For Each foundDoctypeID As String In opr.ResultList
                            tempList.Add(foundDoctypeID)
                            localNewItem.FilteredDoctypeIDs = tempList
                        Next
                    Else
                        Dim tempList As List(Of Integer) = New List(Of Integer)
                        localNewItem.FilteredDoctypeIDs = tempList
                    End If
                    RetVal.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Reads the datasets of one view object, four values per row, and records the given
        ''' viewObjectID on each.
        ''' </summary>
        Public Function GetAllViewDatasetsOfViewObject(ByVal viewObjectID As Integer) As OperationalResult(Of String)

            Dim ReturnValue As OperationalResult(Of String) = LocalTranslatorLogging("SELECT vdsID, name, isinroom, primarydataset FROM _viewdataset WHERE viewobjectID = '" & viewObjectID.ToString & "';", 1)
            If Not ReturnValue.Success Then
                Return ReturnValue
            End If

            If ReturnValue.ResultList.Count > 0 Then
                Dim columnCount As Integer = 4
                Dim rowCount As Integer
                rowCount = ReturnValue.ResultList.Count / columnCount
                Dim listcount As Integer = 0
                For i As Integer = 1 To rowCount
                    Dim localNewItem As New ViewDataset_Object
                    localNewItem.ID = ReturnValue.ResultList(0 + (columnCount * listcount))
                    localNewItem.Name = ReturnValue.ResultList(1 + (columnCount * listcount))
                    ' isinroom is converted with CInt. Only primarydataset maps an empty value to
                    ' -1, matching the sentinel used elsewhere in this class.
                    localNewItem.IsInRoom = CInt(ReturnValue.ResultList(2 + (columnCount * listcount)))
                    If Not ReturnValue.ResultList(3 + (columnCount * listcount)) = "" Then
                        localNewItem.PrimaryDatasetID = ReturnValue.ResultList(3 + (columnCount * listcount))
                    Else
                        localNewItem.PrimaryDatasetID = -1
                    End If
                    localNewItem.ViewObjectID = viewObjectID
                    ReturnValue.ResultObjectList.Add(localNewItem)
                    listcount = listcount + 1
                Next
            End If

            Return ReturnValue
        End Function

    End Class
End Namespace
