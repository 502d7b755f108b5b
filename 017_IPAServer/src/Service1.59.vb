' Helpers for the Service1 service: uploading a local file into a Dropbox path, clearing a set of
' payment-field strings, deleting a file with retries, decoding Base64 text, checking a PDF's
' embedded factur-x.xml for keywords, and validating and flattening JSON. The methods do not call
' one another, except that FlattenJson drives the recursive FlattenJsonToken. They share the
' class's Logging routine and fields such as Dropbox_AccessToken, TempPath and the field strings
' that ResetFormFields clears. Most methods catch exceptions and log them or return a fallback,
' but getMacAddress, FlattenJson and FlattenJsonToken let exceptions reach the caller.
Imports System.ServiceProcess
Imports System.Reflection
Imports System.Threading
Imports System.IO
Imports System.Net.NetworkInformation
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Blocks on each Dropbox task through .Result, so the caller's thread waits for every network
    ''' step in turn. Any failure, including one inside a task, lands in the Catch and is only
    ''' logged, so the caller never learns whether the upload happened.
    ''' </summary>
    Private Sub UploadToDropBox(ByVal filepath As String, ByVal exportpath As String, ByVal force As Boolean, ByVal Rename As Boolean)
        Try
            Logging("Start upload file to Dropbox " & filepath, 2, MethodBase.GetCurrentMethod.Name)

            ' A single non-overlapping pass: four backslashes become two, so paths with longer
            ' runs are only partly collapsed.
            exportpath = exportpath.Replace("\\", "\")
            Dim dPath As String = exportpath

            Dim boxHandle = New garnodex.ITSComDropBox.DropBoxService(Dropbox_AccessToken)

            If boxHandle.CreateDropBoxServiceAsyn.Result = True Then
                Logging("Box handle created", 2, MethodBase.GetCurrentMethod.Name)

                ' When the folder check yields an empty string, the parent folders of dPath are
                ' created first; both branches then run the same exists/overwrite/rename logic.
                If boxHandle.FolderExistAsyn(dPath).Result.Result = "" Then

                    Dim upRes2 = boxHandle.CreateFoldersWithChildernAsyn(Path.GetDirectoryName(dPath)).Result

                    ' A same-named file leads to either the True third argument (renaming off) or
                    ' a timestamped name (renaming on); otherwise the file goes up with False.
                    If boxHandle.DropBoxFileExistAsyn(filepath, dPath).Result = False Then
                        Dim UpFolderID = boxHandle.UploadFileToFolderAsyn(filepath, dPath, False).Result
                    Else
                        If Rename = False Then
                            Dim upRes4 = boxHandle.UploadFileToFolderAsyn(filepath, dPath, True).Result
                        Else
                            '2022-09-16 renaming the file in case of existing and renaming is activated
                            Dim ts As String = Convert.ToString(Now.ToString("-yyMMdd-HHmmss"))
                            ' Path.GetFileName keeps only the new name, so the folder part built
                            ' here is dropped again; for example "\Reports\inv.pdf" becomes
                            ' "inv_-yyMMdd-HHmmss.pdf", with an underscore followed by the hyphen
                            ' from the format.
                            Dim newfile As String = Path.GetFileName(((Path.GetDirectoryName(dPath) & "\" & Path.GetFileNameWithoutExtension(dPath) & "_" & ts & Path.GetExtension(dPath))).Replace("\\", "\"))

                            Dim upRes5 = boxHandle.UploadFileToFolderAsyn(filepath, dPath, False, newfile).Result
                        End If
                    End If

                Else
                    If boxHandle.DropBoxFileExistAsyn(filepath, dPath).Result = False Then
                        Dim upRes5 = boxHandle.UploadFileToFolderAsyn(filepath, dPath, False).Result
                    Else
                        If Rename = False Then
                            Dim upRes6 = boxHandle.UploadFileToFolderAsyn(filepath, dPath, True).Result
                        Else
                            '2022-09-16 renaming the file in case of existing and renaming is activated
                            Dim ts As String = Convert.ToString(Now.ToString("-yyMMdd-HHmmss"))
                            Dim newfile As String = Path.GetFileName(((Path.GetDirectoryName(dPath) & "\" & Path.GetFileNameWithoutExtension(dPath) & "_" & ts & Path.GetExtension(dPath))).Replace("\\", "\"))

                            Dim upRes7 = boxHandle.UploadFileToFolderAsyn(filepath, dPath, False, newfile).Result
                        End If
                    End If
                End If
            Else
                Logging("Error creating box handle", 2, MethodBase.GetCurrentMethod.Name)
            End If

            ' Drops the reference; an exception before this point skips it.
            boxHandle = Nothing

        Catch ex As Exception
            Logging("Exception in SendFileToDropBox: " & ex.Message, 4, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Takes whichever interface the system lists first, which need not be the active adapter;
    ''' PhysicalAddress.ToString gives hex digits without separators, e.g. "001A2B3C4D5E". With no
    ''' interfaces the index throws, and no handler here catches it. The return type is undeclared,
    ''' so callers receive Object.
    ''' </summary>
    Public Function getMacAddress()
        Return NetworkInterface.GetAllNetworkInterfaces()(0).GetPhysicalAddress().ToString()
    End Function

    ''' <summary>
    ''' Sets every listed field to an empty string, not Nothing, so later string operations on them
    ''' do not hit null.
    ''' </summary>
    Private Sub ResetFormFields()
        Try
            Header_QRType = ""
            Header_Version = ""
            Header_Coding = ""
            CdtrInf_IBAN = ""
            Cdtr_AdrTp = ""
            Cdtr_Name = ""
            Cdtr_StrtNmOrAdrLine1 = ""
            Cdtr_BldgNbOrAdrLine2 = ""
            Cdtr_PstCd = ""
            Cdtr_TwnNm = ""
            Cdtr_Ctry = ""
            UltmtCdtr_AdrTp = ""
            UltmtCdtr_Name = ""
            UltmtCdtr_StrtNmOrAdrLine1 = ""
            UltmtCdtr_BldgNbOrAdrLine2 = ""
            UltmtCdtr_PstCd = ""
            UltmtCdtr_TwnNm = ""
            UltmtCdtr_Ctry = ""
            CcyAmt_Amt = ""
            CcyAmt_Ccy = ""
            UltmtDbtr_AdrTp = ""
            UltmtDbtr_Name = ""
            UltmtDbtr_StrtNmOrAdrLine1 = ""
            UltmtDbtr_BldgNbOrAdrLine2 = ""
            UltmtDbtr_PstCd = ""
            UltmtDbtr_TwnNm = ""
            UltmtDbtr_Ctry = ""
            RmtInf_Tp = ""
            RmtInf_Ref = ""
            AddInf_Ustrd = ""
            AddInf_Trailer = ""
            AddInf_StrdBkgInf = ""
            AltPmtInf_AltPmt = ""

        Catch ex As Exception
            Logging("Exception in ClearData: " & ex.Message, 4, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Runs synchronously despite its name: a 100 ms pause, then up to three delete attempts with
    ''' _waittime ms between them, so with the default 3000 the call can block for about 6.1
    ''' seconds. A file that was never there returns True at once.
    ''' </summary>
    Public Function DeleteFileAsync(_file As String, Optional _waittime As Integer = 3000) As Boolean
        Dim res As Boolean = False
        Thread.Sleep(100)
        Try

            If File.Exists(_file) = True Then
                File.Delete(_file)
            End If

            ' Success is judged by checking existence again, not by Delete returning, because
            ' Delete does not report whether the file is gone.
            If File.Exists(_file) = False Then
                res = True
            Else
                Thread.Sleep(_waittime)

                If File.Exists(_file) = True Then
                    File.Delete(_file)
                End If

                If File.Exists(_file) = False Then
                    res = True
                Else
                    Thread.Sleep(_waittime)
                    If File.Exists(_file) = True Then
                        File.Delete(_file)
                    End If
                    If File.Exists(_file) = True Then
                        res = False
                    End If
                End If
            End If

        Catch ex As Exception
            Logging("Exception in Delete File: " & ex.Message, 4, MethodBase.GetCurrentMethod.Name)
            res = False
        End Try
        Return res
    End Function

    ' A second SendFileToVitec with the same parameter types as the one in Service1.68.vb (which its
    ' caller VitecProcessFile uses); it stays out of the build.
#If False Then
    '.. Upload File to Vitec File Store (DokuPlus)
    Public Async Function SendFileToVitec(VitecURL As String, VitecUser As String, VitecApiKey As String, customerID As String, estateID As String, filepath As String, Optional advertise As Boolean = False) As Task(Of String())
        ' VB array bounds are upper indices, so result(1) holds two slots: a status code and the
        ' returned URL.
        Dim result(1) As String
        Try
            Logging("Vitec File for upload available: " & filepath, 2, MethodBase.GetCurrentMethod.Name())
            'https://api.vitecsoftware.com/restapi/doc/#operation/FileUpload
            Dim client As New IPA_Client.VitecFileStore(VitecUser, VitecApiKey, VitecURL)
            Dim boUrl As String = Await client.uploadFile(filepath, customerID, estateID, True, advertise)
            If boUrl <> "" Then
                result(0) = "0"
                result(1) = boUrl
                Logging("Datei nach Vitec übertragen", 4, MethodBase.GetCurrentMethod.Name())
            End If
            Return result
        Catch ex As Exception

        End Try
    End Function
#End If

    ''' <summary>
    ''' Invalid or null Base64 input returns an empty string instead of throwing, so callers cannot
    ''' tell bad input from empty content.
    ''' </summary>
    Public Function ConvertFromBase64(base64 As String) As String
        Try
            Dim data As Byte() = Convert.FromBase64String(base64)
            Return System.Text.Encoding.UTF8.GetString(data)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' _file is joined to TempPath by plain concatenation, so TempPath must already end with a
    ''' separator. Only an attachment named factur-x.xml (case-insensitive) decides the result;
    ''' other attachments are skipped. A failed extraction of any attachment ends the check with
    ''' False.
    ''' </summary>
    Private Function VerifyEmbeddedPdfFile(_file As String) As Boolean
        Logging("Start Check Logo Existing", 3, MethodBase.GetCurrentMethod.Name)

        Try
            _file = TempPath & _file
            Using img As New GdPicture14.GdPicturePDF
                If img.LoadFromFile(_file, True) = 0 Then
                    Dim fileCount As Integer = img.GetEmbeddedFileCount()
                    ' GetStat reports the status of the last GdPicture call; only 0 lets the scan
                    ' proceed.
                    Dim Status = img.GetStat()
                    If Status = 0 Then

                        If fileCount > 0 Then

                            For i = 0 To fileCount - 1

                                Dim fileName As String = Nothing

                                fileName = img.GetEmbeddedFileName(i)

                                ' The VB bound is an upper index, so a size of 10 allocates 11
                                ' bytes; the extra zero byte decodes to a trailing NUL character,
                                ' which does not affect the Contains checks.
                                Dim ByteArray(img.GetEmbeddedFileSize(i)) As Byte
                                Dim ReturnValue = img.ExtractEmbeddedFile(i, ByteArray)
                                If ReturnValue = 0 Then
                                    If fileName.ToLower = "factur-x.xml" Then
                                        Dim str_xml = System.Text.Encoding.UTF8.GetString(ByteArray)
                                        ' Lower-casing both sides makes the keyword match
                                        ' case-insensitive and lets it occur anywhere in the XML
                                        ' text.
                                        If str_xml.ToLower.Contains("logos") OrElse str_xml.ToLower.Contains("haustechnikdialog") Then
                                            Logging("Logo is existing dont DELETE it!", 3, MethodBase.GetCurrentMethod.Name)
                                            Return True
                                        Else
                                            Logging("Not Found correct Logo", 3, MethodBase.GetCurrentMethod.Name)
                                            Return False
                                        End If
                                    End If
                                Else
                                    Logging("Could not Extract File!", 3, MethodBase.GetCurrentMethod.Name)
                                    Return False
                                End If
                            Next
                        Else
                            Logging("no Embedded File Found into document", 3, MethodBase.GetCurrentMethod.Name)
                            Return False
                        End If

                    Else
                        Logging("Could Not Modify PDF File!", 3, MethodBase.GetCurrentMethod.Name)
                        Return False
                    End If

                Else
                    Logging("Could Not Load PDF File !", 3, MethodBase.GetCurrentMethod.Name)
                    Return False
                End If
            End Using

        Catch ex As Exception
            Logging("Exception in CheckLogoOnPDF: " & ex.Message, 4, MethodBase.GetCurrentMethod.Name)
            Return False
        End Try
        ' Reached when attachments exist but none is named factur-x.xml.
        Return False
    End Function

    ''' <summary>
    ''' Accepts any JSON value, not only objects, so "123" or "true" count as valid. Exceptions
    ''' other than JsonException still propagate.
    ''' </summary>
    Public Function IstGueltigesJson(jsonString As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(jsonString) Then
                Return False
            End If

            Dim res = JsonConvert.DeserializeObject(Of Object)(jsonString)

            Return True
        Catch ex As JsonException
            ' If a JsonException is thrown, the JSON string is invalid
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires an object at the root; JObject.Parse throws for arrays or invalid text, and nothing
    ''' here catches it. For example, {"a":{"b":1,"c":[1,2]}} becomes {"a_b":"1","a_c":"1,2"}. An
    ''' empty object returns "{}".
    ''' </summary>
    Public Function FlattenJson(jsonStr As String) As String
        Dim flatDict As New Dictionary(Of String, String)

        ' Deserialize the JSON string to a JObject
        Dim jObj As JObject = JObject.Parse(jsonStr)

        ' Flatten the JObject
        FlattenJsonToken(jObj, flatDict, "")

        ' Convert the flat dictionary to JSON and return the result
        Dim flatJsonStr As String = JsonConvert.SerializeObject(flatDict)
        Return flatJsonStr
    End Function

    ''' <summary>
    ''' Nested object keys are chained with underscores; arrays and values end the recursion. An
    ''' empty nested object adds no key, and an empty array stores "".
    ''' </summary>
    Private Sub FlattenJsonToken(jObj As JToken, flatDict As Dictionary(Of String, String), prefix As String)
        If TypeOf jObj Is JObject Then
            ' Each property extends the prefix, e.g. "a_" then "a_b_", and the trailing underscore
            ' is trimmed when the value is stored.
            For Each x As JProperty In jObj
                FlattenJsonToken(x.Value, flatDict, prefix & x.Name & "_")
            Next
        ElseIf TypeOf jObj Is JArray Then
            ' Elements are joined from their ToString text, so objects inside arrays appear as
            ' formatted JSON rather than flattened keys.
            flatDict(prefix.TrimEnd("_"c)) = String.Join(",", jObj.Select(Function(x) x.ToString()))
        Else
            ' The indexer overwrites existing keys, so {"a_b":1,"a":{"b":2}} keeps only "2".
            ' TrimEnd removes every trailing underscore, so the property "x_" is stored as "x".
            flatDict(prefix.TrimEnd("_"c)) = jObj.ToString()
        End If
    End Sub

End Class
