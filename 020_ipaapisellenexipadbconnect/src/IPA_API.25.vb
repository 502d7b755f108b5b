' Partial IPA_API members that rewrite the API key inside a folder's stored JSON configuration and
' move document files from file storage into database rows. Each conversion method reads a flat
' value list through DoCommand, groups it into objects by a fixed column count, then handles each
' item the same way. The item is written to a GUID-named temp file and encrypted along with a
' 199-pixel-high JPEG thumbnail, using one Cryptography instance per run. Both are inserted and
' the temp files deleted. Per-item outcomes are logged into ResultMessage, and any failure clears
' Success.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports ipa_api.sellenex.ipadbconnect.objects
Imports zalratec
Imports pelvozo.logging

Partial Public Class IPA_API



#Region "auto renaming folders"

    ''' <summary>
    ''' Reads the current configuration string for the folder and account, replaces its API_KEY
    ''' value and writes the whole JSON string back. A failed lookup result is returned as it is, so
    ''' nothing is updated.
    ''' </summary>
    Public Function UpdateEfaliaAPIKey(ByVal FolderToWatch As String, ByVal NewAPIKey As String) As OperationalResult(Of String)
        Dim rtnres As OperationalResult(Of String)

        'hole aktuellen Folder-Configstring
        Dim FolderConfig = DoCommand(String.Format(resEN_UTF8.SQL_get_account_renameoncopy_folders, FixSQLString(FolderToWatch), AccountID), 1)
        If Not FolderConfig.Success Then
            Return FolderConfig
        End If

        'ändere API_KEY entsprechend
        Dim NewFolderConfig As String = FolderConfig.ResultList(0)

        Try
            Dim jo As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(NewFolderConfig)
            ' Setting an item on a JObject replaces an existing property or adds it if absent, so
            ' a configuration without API_KEY gains one.
            jo.Item("API_KEY") = NewAPIKey
            NewFolderConfig = jo.ToString
        Catch ex As Exception
            ' If the stored configuration does not parse as JSON, the exception and its message
            ' travel back in the result and the update statement is never run.
            rtnres = New OperationalResult(Of String) With {.Success = True, .HasError = False, .Exception = ex, .ExceptionMessage = ex.Message}
            Return rtnres
        End Try


        'update renameoncopy_folder
        rtnres = DoCommand(String.Format(resEN_UTF8.SQL_update_account_renameoncopy_folders, FixSQLString(NewFolderConfig), AccountID, FixSQLString(FolderToWatch)), 2)

        Return rtnres

    End Function

#End Region
    ''' <summary>
    ''' Collects version rows for the account that have no blob_path, then copies each version's
    ''' file and thumbnail into encrypted database columns, logging each outcome.
    ''' </summary>
    Public Function ConvertLocalVersionsToDBVersions() As OperationalResult(Of String)
        Dim rtnString As String = "Start converting local versions to db versions " & DateTime.Now.ToString & vbNewLine
        Dim rtn As New OperationalResult(Of String)
        rtn.HasError = False


        Dim sql As String = "select id from document_version where account_id = " & AccountID & " and blob_path is null"
        Dim versions As List(Of String) = DoCommand(sql, 1).ResultList

        If versions.Count > 0 Then
            ' The ResultList is flat, five values per row: version id, document id, subfolder,
            ' filename, timestamp. For example, 15 values give 3 rows at offsets 0, 5 and 10.
            Dim colSize As Integer = 5
            Dim nrRows As Integer = versions.Count / colSize
            Dim rowIndex As Integer = 0

            For rowNr As Integer = 1 To nrRows

                Dim tmpdocobject As New DocVersion_Object
                tmpdocobject.VersionID = versions(0 + colSize * rowIndex)
                tmpdocobject.docID = versions(1 + colSize * rowIndex)
                tmpdocobject.subfolder = versions(2 + colSize * rowIndex)
                'Wichtig, da wir später bei den Thumbnails gleichermaßen den filename jedoch mit der Endung .jpg erwarten!
                tmpdocobject.filename = versions(3 + colSize * rowIndex)
                tmpdocobject.timestamp = versions(4 + colSize * rowIndex)
                rtn.ResultObjectList.Add(tmpdocobject)
                rowIndex += 1
            Next
        End If

        rtnString &= "Got " & rtn.ResultObjectList.Count & " versions to convert" & vbNewLine


        ' One cipher instance, keyed by GetDBEncryptionKey, is reused for every version in this
        ' run.
        Dim c As New connect.sellenex.connect.Cryptography(GetDBEncryptionKey(), "YOUR_DB_ENCRYPTION_VECTOR")


        For Each version As DocVersion_Object In rtn.ResultObjectList
            Try
                'get file from storage
                Dim tempPath As String = Path.GetTempPath
                ' A GUID name keeps concurrent runs from colliding in the shared temp folder, and
                ' the thumbnail reuses it with ".jpg" appended.
                Dim fileName As String = Guid.NewGuid.ToString

                ' The following read expects the version's bytes at this temp path once this call
                ' returns.
                EncryptVersion(version.VersionID, tempPath & fileName)

                Dim readyToEncrypt = File.ReadAllBytes(tempPath & fileName)
                ' The bytes are turned into text with Encoding.Default, and that text is what gets
                ' encrypted and stored.
                Dim EncryptedString = c.EncryptFile(Encoding.Default.GetString(readyToEncrypt))

                ' Produces a thumbnail 199 pixels high next to the source file, which is then
                ' encrypted the same way.
                gd_routines.ScaleToHeigthxPixel(tempPath & fileName, tempPath & fileName & ".jpg", 199)
                readyToEncrypt = File.ReadAllBytes(tempPath & fileName & ".jpg")
                Dim EncryptedString_Thumb = c.EncryptFile(Encoding.Default.GetString(readyToEncrypt))


                ' The length is taken from the full file, not the thumbnail, and must be read
                ' before the deletes below.
                Dim length As ULong = My.Computer.FileSystem.GetFileInfo(tempPath & fileName).Length


                'delete local files
                File.Delete(tempPath & fileName)
                File.Delete(tempPath & fileName & ".jpg")


                'insert into db
                Dim rtnDBEntry = DoCommand(
                    "insert into document_version (blob_data, thumbnail, blob_length, storage_account, document_id, account_id) values ('" &
                    EncryptedString &
                    "', '" & EncryptedString_Thumb & "', '" & length & "', '" &
                    version.timestamp.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & CStr(version.docID) & "', '" & AccountID & "');",
                    2)

                ' On success, 'converted' is appended to the $.Conversion array of the matching
                ' row's Download_File_History JSON. The match uses account, document, version and
                ' a null blob_path.
                If Not rtnDBEntry.Success Then
                    rtnString &= "Version " & version.VersionID & ": " & rtnDBEntry.ExceptionMessage & vbNewLine
                    rtn.HasError = True
                Else
                    DoCommand("update version set Download_File_History = JSON_MODIFY(Download_File_History,'APPEND $.Conversion', 'converted')" &
                              " where account_id = " & AccountID &
                              " and related_dms_document = " & CStr(version.docID) &
                              " and related_dms_version = " & version.VersionID & " and blob_path is null", 2)

                End If
                rtnString &= "Version " & version.VersionID & " successfully converted" & vbNewLine
            Catch ex As Exception
                ' An exception in any step logs the message and flags the error, but the loop
                ' continues with the next version.
                rtnString &= "Version " & version.VersionID & ": " & ex.Message & vbNewLine
                rtn.HasError = True
            End Try

        Next

        ' Success is simply the inverse of HasError, so one failed item marks the whole run
        ' unsuccessful.
        If rtn.HasError Then
            rtn.Success = False
        Else
            rtn.Success = True
        End If

        ' ResultMessage carries the per-item log, while ResultObjectList still holds every parsed
        ' row.
        rtn.ResultMessage = rtnString
        Return rtn

    End Function

    ''' <summary>
    ''' Same conversion as for versions, but per document: rows come from the document table and
    ''' files from GetFileFromDocStore.
    ''' </summary>
    Public Function ConvertLocalFilesToDBwithoutVersions() As OperationalResult(Of String)
        Dim rtnString As String = "Start converting local versions to db versions " & DateTime.Now.ToString & vbNewLine
        Dim rtn As New OperationalResult(Of String)
        rtn.HasError = False

        Dim sql As String = "select id from document where account_id = " & AccountID & " and blob_path is null"
        Dim versions As List(Of String) = DoCommand(sql, 1).ResultList

        If versions.Count > 0 Then
            ' Four values per row here: id, subfolder, path, thumbnail path. For example, 8 values
            ' give 2 rows at offsets 0 and 4.
            Dim colSize As Integer = 4
            Dim nrRows As Integer = versions.Count / colSize
            Dim rowIndex As Integer = 0

            For rowNr As Integer = 1 To nrRows

                Dim tmpdocobject As New DocObject
                tmpdocobject.ID = versions(0 + colSize * rowIndex)
                tmpdocobject.subfolder = versions(1 + colSize * rowIndex)
                tmpdocobject.path = versions(2 + colSize * rowIndex)
                tmpdocobject.thumbnailpath = versions(3 + colSize * rowIndex)
                rtn.ResultObjectList.Add(tmpdocobject)
                rowIndex += 1
            Next
        End If

        rtnString &= "Got " & rtn.ResultObjectList.Count & " versions to convert" & vbNewLine


        Dim c As New connect.sellenex.connect.Cryptography(GetDBEncryptionKey(), "YOUR_DB_ENCRYPTION_VECTOR")


        For Each version As DocObject In rtn.ResultObjectList
            Try
                'get file from storage
                Dim tempPath As String = Path.GetTempPath
                Dim fileName As String = Guid.NewGuid.ToString


                ' Fetches the document's file by id into the temp path read on the next line.
                GetFileFromDocStore(version.ID, tempPath & fileName)

                Dim readyToEncrypt = File.ReadAllBytes(tempPath & fileName)
                Dim EncryptedString = c.EncryptFile(Encoding.Default.GetString(readyToEncrypt))

                gd_routines.ScaleToHeigthxPixel(tempPath & fileName, tempPath & fileName & ".jpg", 199)
                readyToEncrypt = File.ReadAllBytes(tempPath & fileName & ".jpg")
                Dim EncryptedString_Thumb = c.EncryptFile(Encoding.Default.GetString(readyToEncrypt))


                Dim length As ULong = My.Computer.FileSystem.GetFileInfo(tempPath & fileName).Length


                'delete local files
                File.Delete(tempPath & fileName)
                ' Both temp files are removed only after their bytes and the length have been
                ' read.
                File.Delete(tempPath & fileName & ".jpg")


                'insert into db
                Dim rtnDBEntry = DoCommand(
                    "insert into document (blob_data, thumbnail, blob_length, id, account_id, storage_account) values ('" & EncryptedString &
                     "', '" & EncryptedString_Thumb & "', '" & length & "', '" & CStr(version.ID) & "', '" & AccountID & "', getdate());",
                    2)

                If Not rtnDBEntry.Success Then
                    rtnString &= "Document " & version.ID & ": " & rtnDBEntry.ExceptionMessage & vbNewLine
                    rtn.HasError = True

                Else
                    ' This history update matches by account and document only, so every version
                    ' row of that document gets 'converted' appended.
                    DoCommand("update version set Download_File_History = JSON_MODIFY(Download_File_History,'APPEND $.Conversion', 'converted')" &
                              " where account_id = " & AccountID &
                              " and related_dms_document = " & CStr(version.ID) & ";", 2)


                End If

                rtnString &= "Document " & version.ID & " successfully converted" & vbNewLine
            Catch ex As Exception
                rtnString &= "Document " & version.ID & ": " & ex.Message & vbNewLine
                rtn.HasError = True
            End Try

        Next

        ' As above, any logged failure turns the overall result into Success = False.
        If rtn.HasError Then
            rtn.Success = False
        Else
            rtn.Success = True
        End If

        rtn.ResultMessage = rtnString
        Return rtn
    End Function

End Class
