' Holds the background work of the Service1 Windows service, all of it done through the shared
' _ipaApi client. Three loops never return: one rewrites doc type run codes every minute, one
' reads boxtransfer*.txt instruction files every ten seconds and hands matching documents to
' ProcessDocument, and one deletes documents in a status range every minute. Two loaders fill the
' shared fields AllTemplateCount and AllDocTypeTemplateCount, and DecryptValue turns a Base64 AES
' cipher text back into ASCII text. Calling any of the loops blocks the caller for good.
Imports System.IO
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports System.Text
Imports System.Threading
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports Newtonsoft.Json
Imports NLog

Partial Public Class Service1
    Inherits ServiceBase


    ''' <summary>
    ''' Each pass walks every doc type's metadata and picks Submit fields with activity Auswertung.
    ''' For those, the RunCode is rewritten as a JSON listing of the folder it names, or overwritten
    ''' when that folder can't be read.
    ''' </summary>
    Private Sub SyncDocTypeRunCodes()
        Dim SleepTimespan = 60000
        Logger.Debug("")
        While (True)
            Try

                ' The sleep comes before the work, so the first sync runs one minute after the
                ' loop starts.
                Thread.Sleep(SleepTimespan)
                Dim Doctypes = _ipaApi.GetDocTypes()
                For Each doctype In Doctypes
                    Dim MetadataObjList = _ipaApi.GetAllMetadataFromDoctype(doctype.ID)
                    For Each MetadataObj As DocTypeMetadataObject In MetadataObjList.ResultObjectList
                        If MetadataObj.Typ = DocTypeMetadataObject.Datentyp.Submit Then
                            If MetadataObj.Aktiv = DocTypeMetadataObject.Activity.Auswertung Then
                                Dim ScriptPath = MetadataObj.RunCode
                                If Not ScriptPath.StartsWith("") Then
                                    If Not String.IsNullOrEmpty(ScriptPath) Then
                                        Dim ObjTHM As New FormField()
                                        ObjTHM.ID = MetadataObj.ID
                                        ObjTHM.Name = MetadataObj.name
                                        ObjTHM.FieldType = MetadataObj.Typ
                                        ObjTHM.Required = MetadataObj.Required
                                        ObjTHM.Activity = MetadataObj.Aktiv
                                        ObjTHM.ActivityString = MetadataObj.RunCode

                                        Try
                                            Dim dirs = Directory.EnumerateDirectories(ScriptPath, "", SearchOption.AllDirectories).ToArray
                                            ' Sorting keeps the stored listing in the same order
                                            ' on every pass, so an unchanged folder tree yields
                                            ' the same string each time.
                                            Array.Sort(dirs)

                                            Dim mainJson = JsonConvert.SerializeObject(New Dictionary(Of String, String) From {
                                                {"path", ScriptPath}
                                            })
                                            Dim subdirsJson = JsonConvert.SerializeObject(dirs)

                                            ' Deserializing both parts back into JSON tokens makes
                                            ' the outer array nest them as real objects rather
                                            ' than escaped strings. For example, path C:\s with
                                            ' one subfolder a gives
                                            ' [{"path":"C:\\s"},["C:\\s\\a"]] after the leading
                                            ' literal.
                                            ObjTHM.ActivityString = "" & JsonConvert.SerializeObject(New Object() {JsonConvert.DeserializeObject(mainJson), JsonConvert.DeserializeObject(subdirsJson)})
                                            ' The remaining field values are copied unchanged from
                                            ' what was read, and 0 is passed as the seventh
                                            ' argument.
                                            _ipaApi.EditMetadataFromDoctype(MetadataObj.ID, ObjTHM.Name, ObjTHM.FieldType, ObjTHM.Required, ObjTHM.Activity, ObjTHM.ActivityString, 0, MetadataObj.CheckDuplicate)

                                        Catch ex As Exception
                                            Logger.Error("Error while trying to get directories in Path: " & ScriptPath & "")
                                            ' If enumeration fails, for example because the path
                                            ' is missing or access is denied, the listing is
                                            ' dropped and the run code is written back as the
                                            ' literal.
                                            _ipaApi.EditMetadataFromDoctype(MetadataObj.ID, ObjTHM.Name, ObjTHM.FieldType, ObjTHM.Required, ObjTHM.Activity, "", 0, MetadataObj.CheckDuplicate)
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
                Logger.Trace("DoctypeMetadataActivie - Cyclical end")

            Catch ex As Exception
                ' A failing API call abandons the rest of the pass, and the loop retries after the
                ' next sleep.
                Logger.Error(ex, "")
                Logger.Trace(ex, "DoctypeMetadataActivie - Cyclical Exception: " & ex.Message)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Each instruction file holds five lines: doc type ID, box name, |-separated metadata names,
    ''' required hit count and target box name. Documents of that type in the named box are counted
    ''' against those metadata and passed to ProcessDocument when enough of them match.
    ''' </summary>
    Private Sub ProcessBoxFiles()
        Dim opres As New OperationalResult(Of String)
        Dim SleepTimespan = 10000
        opres.ResultMessages.Add("Soll Timespan: " & (SleepTimespan / 1000))

        Logger.Debug("ComputeBoxSplit - Service started")

        ' Boxes are read once before the loop, so a box created later is not matched while this
        ' loop runs.
        Dim AllBoxes As List(Of Integer) = _ipaApi.GetAllBoxesOfAccount
        Dim BoxObjectList As New List(Of BoxObject)
        For Each BoxID In AllBoxes
            BoxObjectList.Add(_ipaApi.GetBoxInfo(BoxID))
        Next
        opres.ResultMessages.Add("Boxen geladen: " & BoxObjectList.Count & " Boxed")
        While (True)

            Thread.Sleep(SleepTimespan)
            Try
                Dim Alltxts() As String = System.IO.Directory.GetFiles(AppPath, "boxtransfer*.txt")

                For Each txtFiles As String In Alltxts
                    Logger.Debug(txtFiles & ": txt gefunden")
                    Dim filecontent As String = String.Empty
                    If System.IO.File.Exists(txtFiles) Then
                        filecontent = File.ReadAllText(txtFiles)
                    End If

                    If Not String.IsNullOrEmpty(filecontent) Then
                        ' vbCrLf is listed first so Windows line endings split as one break and
                        ' not two. A file with fewer than five lines throws here, and the outer
                        ' Catch ends the whole pass.
                        Dim ContentArray() As String = filecontent.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
                        ' The line is converted implicitly to Integer; text that is not numeric
                        ' throws InvalidCastException, as it does for the hit count below.
                        Dim DoctypeID As Integer = ContentArray(0)
                        Dim BoxName As String = ContentArray(1)
                        Dim UsedMetadaten() As String = ContentArray(2).Split("|")
                        Dim Treffer As Integer = ContentArray(3)
                        Dim NewBoxname = ContentArray(4)

                        Logger.Debug("Bearbeitet Datei: " & txtFiles)
                        Logger.Debug("DoctypeID: " & DoctypeID)
                        Logger.Debug("Boxname: " & BoxName)
                        Logger.Debug("Metadaten: " & ContentArray(2))
                        Logger.Debug("trefferzahl: " & Treffer)
                        Logger.Debug("Newboxname " & NewBoxname)
                        For Each box As BoxObject In BoxObjectList
                            ' The match ignores case, and "largefilebox" and "lfb" are stripped
                            ' from the file's name only. For example, "ArchivLFB" becomes
                            ' "archivlfb", then "archiv", which matches a box named "Archiv".
                            If box.boxname.ToLower = BoxName.ToLower.Replace("largefilebox", "").Replace("lfb", "") Then
                                opres.ResultMessages.Add("Suche in " & box.ToString)
                                'Box found 
                                Dim BoxContent As List(Of Integer) = _ipaApi.GetBoxContent(box.ID, False)
                                For Each DocID As Integer In BoxContent
                                    ' Every metadatum of the document is collected here, matched
                                    ' or not, and the whole list goes to ProcessDocument.
                                    Dim MetadatenList As New List(Of DocTypeMetadataObject)
                                    Dim DocObject = _ipaApi.GetDocInfo(DocID)
                                    If DocObject.doctypesID = DoctypeID Then
                                        'Richtiger Doctyp
                                        opres.ResultMessages.Add("Dokument " & DocID.ToString & " hat passenden Doctype...prüfe Metadaten")
                                        Dim AllMetadata = _ipaApi.GetAllWerteForDocID(DocObject.ID).Resultobjectlist
                                        ' One hit is counted for each pairing of a FilledCombobox
                                        ' metadatum with a listed name, so a name given twice in
                                        ' the file can count twice.
                                        Dim counter As Integer = 0
                                        For Each Metadatum As DocTypeMetadataObject In AllMetadata
                                            opres.ResultMessages.Add("Prüfe Metadatum ID: " & Metadatum.ID.ToString)
                                            MetadatenList.Add(Metadatum)
                                            For Each Metadatumtocompare As String In UsedMetadaten
                                                If Metadatum.name = Metadatumtocompare.Replace("largefilebox", "").Replace("lfb", "") Then
                                                    If Metadatum.Typ = DocTypeMetadataObject.Datentyp.FilledCombobox Then
                                                        'Datentyp stimmt
                                                        opres.ResultMessages.Add("Datentyp stimmt überein")
                                                        If Not IsNothing(Metadatum.Wert) Then
                                                            ' The value must equal today's local date formatted
                                                            ' as yyyy-MM-dd exactly; any other format is not a
                                                            ' match.
                                                            If Metadatum.Wert = DateTime.Now.ToString("yyyy-MM-dd") Then
                                                                opres.ResultMessages.Add("Metadatum passt")
                                                                counter += 1
                                                            Else
                                                                opres.ResultMessages.Add("Metadatum passt nicht")
                                                            End If
                                                        Else
                                                            opres.ResultMessages.Add("Metadatum leer")
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        Next
                                        opres.ResultMessages.Add(counter.ToString & " von " & Treffer & " Treffern in Box " & NewBoxname)
                                        ' With a hit count of 2 and both named fields set to
                                        ' today, counter reaches 2 and the document is moved. A
                                        ' hit count of 0 moves every document of that doc type in
                                        ' the box.
                                        If counter >= Treffer Then
                                            opres.ResultMessages.Add("Dokument " & DocObject.ID.ToString & " erfüllt alle Kriterien um nach " & NewBoxname)
                                            ProcessDocument(DocObject, MetadatenList, NewBoxname)
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next


            Catch ex As Exception
                ' The error is only recorded in opres; the loop carries on after the next sleep.
                opres.HasException = True
                opres.ExceptionMessage = ex.Message
            End Try

        End While


    End Sub
    ''' <summary>
    ''' Each pass deletes every document whose status lies in the given range. deletedtestDocid
    ''' keeps the last ID tried so the outer handler can name it in its log.
    ''' </summary>
    Private Sub DeleteDocsWithStatusLoop()
        Dim SleepTimespan = 60000
        Dim deletedtestDocid As Integer = 0
        While (True)
            Try
                Logger.Debug("Start cleaning Deleted Documents - enable 30 secs sleepTimespan: " & SleepTimespan.ToString)
                While (True)

                    Thread.Sleep(SleepTimespan)
                    Logger.Trace("CleanDeletedDocuments started")

                    Dim AllDocs As New List(Of Integer)
                    AllDocs = _ipaApi.GetAllDocsWithStatus(9000000, 9999999)
                    Logger.Trace("" & AllDocs.Count)
                    For Each doc In AllDocs
                        deletedtestDocid = doc
                        Try
                            ' A failed delete is logged and skipped, so one bad document does not
                            ' stop the rest of the pass.
                            _ipaApi.DeleteDocByID(doc)

                        Catch ex As Exception
                            Logger.Trace("Doc " & doc & " konnte nicht vollständig entfernt werden: " & ex.Message)
                        End Try

                        Logger.Trace("Doc: " & doc)

                    Next
                    Logger.Trace("Cleaning deleted Docs finished")
                End While
            Catch ex As Exception
                Logger.Error(ex, "while cleaning deleted Entries: Doc ID " & deletedtestDocid & " raised Exception : ")
                Logger.Trace(ex, "FATAL ERROR while trying to clean deleted Document " & deletedtestDocid & " raised Exception : " & ex.Message)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' On success the shared field AllTemplateCount is replaced. On failure the field is left as it
    ''' was, and the While body logs once and leaves the sub.
    ''' </summary>
    Private Sub LoadTemplateCount()
        Try
            AllTemplateCount = _ipaApi.GetAllTemplateCount()
        Catch ex As Exception
            While (-24 > -31)
                Logger.Error(ex, "")
                Logger.Trace(ex, "" & ex.Message)
                Exit Sub
            End While

        End Try
    End Sub

    ''' <summary>
    ''' Works like LoadTemplateCount, but for the shared field AllDocTypeTemplateCount.
    ''' </summary>
    Private Sub LoadDocTypeTemplateCount()
        Try
            AllDocTypeTemplateCount = _ipaApi.GetAllDocTypeTemplateCount()
        Catch ex As Exception
            While (-113 < -100)
                Logger.Error(ex, "")
                Logger.Trace(ex, "" & ex.Message)
                Exit Sub
            End While

        End Try
    End Sub

    ''' <summary>
    ''' Decrypts Base64 text with AES in ECB mode, using the default PKCS7 padding and a 256-bit key
    ''' derived from the password. The plain bytes are read as ASCII. Any failure is swallowed, and
    ''' Ret keeps its initial value.
    ''' </summary>
    Private Function DecryptValue(ByVal Data As String, ByVal Password As String) As String

        Dim Ret As String = ""
        Dim AES As New RijndaelManaged

        'Using the Rijndael Encryption Algorithm to decrypt
        Dim Hash(31) As Byte
        Dim Temp() As Byte
        Dim MD5 As New MD5CryptoServiceProvider

        Try
            Dim Cipher() As Byte


            ' The 16-byte MD5 hash fills bytes 0–15, and is then copied again into bytes 15–30, so
            ' byte 15 ends up as the hash's first byte and byte 31 stays zero.
            Temp = MD5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(Password)) 'Hash the key 
            Array.Copy(Temp, 0, Hash, 0, 16)
            Array.Copy(Temp, 0, Hash, 15, 16)
            AES.Key = Hash
            AES.Mode = CipherMode.ECB
            Dim DESEncrypter As ICryptoTransform = AES.CreateDecryptor
            Cipher = Convert.FromBase64String(Data)
            ' TransformFinalBlock decrypts all blocks and strips the padding in a single call; a
            ' wrong key usually fails the padding check and throws.
            Ret = ASCIIEncoding.ASCII.GetString(DESEncrypter.TransformFinalBlock(Cipher, 0, Cipher.Length))
        Catch ex As Exception

        End Try

        Return Ret
    End Function


End Class
