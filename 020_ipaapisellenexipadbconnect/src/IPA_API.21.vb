' Stores a local file in the cloud document tables and returns the new record id in ResultMessage
' when it succeeds. It reads the file, optionally encrypts it, Base64-encodes it and tries to
' build a Base64 GIF thumbnail. It then inserts the file record, looks up that record's id, stores
' the full text against it, writes the content as one or more chunk rows and finally sets the
' processing state. Every statement is scoped by AccountID, and each later insert relies on the id
' found by the lookup, so the steps must run in this order.
Imports System.Data.SqlClient
Imports System.IO
Imports pelvozo.logging
Imports zalratec.gd_routines
Imports connect.sellenex.connect
Imports Newtonsoft.Json

Partial Public Class IPA_API
    Public Function AddFileToCloudDocStore(filepath As String, boxID As Integer, roomID As Integer, doctypesID As Integer, status As Integer, headertext As String, fulltext As String, Optional StoreFileEncrypted As Boolean = False, Optional SplitAfterXCharacters As Long = 4000000, Optional changedOriginalName As String = "") As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)()
        Dim FileContent As New List(Of String)
        Try

            Dim mycrypt As New Cryptography(GetCryptKey(), "<crypt-key-iv>")
            Dim bytes0 As Byte() = IO.File.ReadAllBytes(filepath)

            Dim bytesProperCoded As String

            ' Either way the bytes pass through System.Text.Encoding.Default as a string before
            ' Base64 encoding, so encrypted and plain content take the same storage path.
            If StoreFileEncrypted Then
                'base64 kodierung für das +-Problem im post JSON
                bytesProperCoded = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(mycrypt.EncryptFile(System.Text.Encoding.Default.GetString(bytes0))))
            Else
                bytesProperCoded = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(System.Text.Encoding.Default.GetString(bytes0)))
            End If

            ' insert file with thumb in cloud_doc_file and cloud_doc_file_detail_text)
            'process 1.1 insert into cloud_doc_file first without filesize

            'generate thumbnail first because better pixel operations and scale with gd
            ' before that make thumbnail of the file to fetch files random filenames are important to avoid overlapping
            Dim rndfilename As String = Guid.NewGuid().ToString()
            ' The thumbnail stays empty if anything in the following block fails, and the upload
            ' still goes ahead with an empty thumbnail column.
            Dim bytesProperCodedThumb As String = ""
            Try

                ' Writes a GIF scaled to a height of 199 pixels into the temp folder; the GUID
                ' name keeps concurrent uploads from overwriting each other's thumbnails.
                ScaleToHeigthxPixel(filepath, Path.GetTempPath() & rndfilename & ".gif", 199)
                Dim bytes0_thumb As Byte() = IO.File.ReadAllBytes(Path.GetTempPath() & rndfilename & ".gif")
                If StoreFileEncrypted Then
                    bytesProperCodedThumb = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(mycrypt.EncryptFile(System.Text.Encoding.Default.GetString(bytes0_thumb))))
                Else
                    bytesProperCodedThumb = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(System.Text.Encoding.Default.GetString(bytes0_thumb)))
                End If

            Catch ex As Exception
                ' ignore exceptions here 
            End Try

            Dim m = New FileEncryption()

            Dim fname As String
            ' A non-empty changedOriginalName replaces the on-disk name in the stored record,
            ' while hashing and size still use the real file at filepath.
            If Not String.IsNullOrEmpty(changedOriginalName) Then
                fname = changedOriginalName
            Else
                fname = Path.GetFileName(filepath)
            End If
            Dim scandate As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            Dim md5 As String = m.MD5FileHash(filepath)
            Dim box As String
            ' A value of -1 marks "no link" and becomes SQL NULL; any other id is quoted, so boxID
            ' 7 yields '7'. Room and doctype follow the same rule.
            If boxID = -1 Then
                box = " NULL "
            Else
                box = "'" & boxID & "'"
            End If
            Dim room As String
            If roomID = -1 Then
                room = " NULL "
            Else
                room = "'" & roomID & "'"
            End If
            Dim doctype As String
            If doctypesID = -1 Then
                doctype = " NULL "
            Else
                doctype = "'" & doctypesID & "'"
            End If

            If IO.File.Exists(Path.GetTempPath() & "thumb_render_" & rndfilename & ".gif") Then
                Try
                    IO.File.Delete(Path.GetTempPath() & "thumb_render_" & rndfilename & ".gif")
                Catch ex As Exception
                    ' ignore exceptions here
                End Try
            End If

            ' The file record is written first without any content, because the text and chunk
            ' rows all need its id.
            Dim procResult1 = queryandgetID("INSERT INTO cloud_doc_file ( originalname, scandate, md5, box_id_link, account_id_link, doctype_id_link, room_id_link) VALUES ( " &
                                 "'" & escape4sql(fname) & "' ," &
                                 "'" & scandate & "', " &
                                 "'" & escape4sql(md5) & "'," &
                                 box & ",'" &
                                 AccountID & "'," &
                                 doctype & "," &
                                 room &
                                 " );", 2)

            If Not procResult1.Success Then
                result = procResult1
                Return result
            End If

            ' Finds the id again by name, second-precision scandate, md5 and account. If several
            ' rows match, the first id returned is used.
            Dim procResult2 = queryandgetID("SELECT id FROM cloud_doc_file WHERE originalname = '" & escape4sql(fname) &
                                         "' AND scandate = '" & scandate &
                                         "' AND md5 = '" & escape4sql(md5) &
                                         "' AND account_id_link = " & AccountID &
                                         ";", 1)

            If Not procResult2.Success Then
                result = procResult2
                Return result
            End If


            ' This id is what the caller gets back on success; every later failure replaces result
            ' entirely.
            result.ResultMessage = procResult2.ResultList(0)

            Dim procResult3 = queryandgetID("INSERT INTO cloud_doc_file_detail_text ( detail_text, cloud_doc_file_detail_id_link, account_id_link ) VALUES ( " &
                                            "'" & escape4sql(fulltext) & "' ," &
                                            "'" & procResult2.ResultList(0) & "' ," &
                                            "'" & AccountID & "'" &
                                            " );", 2)
            If Not procResult3.Success Then
                result = procResult3
                Return result
            End If


            Dim bytesProperCodedPart As String

            Dim procResultFile As OperationalResult(Of String)

RESIZE_AND_TRY_INSERT:
            ' The split only happens when the encoded length exceeds the limit by at least two
            ' characters. With the 4,000,000 default, a 4,000,001-character string stays whole and
            ' a 10,000,000-character one is split.
            If SplitAfterXCharacters <> 0 AndAlso bytesProperCoded.Length - 1 > SplitAfterXCharacters AndAlso bytesProperCoded.Length > SplitAfterXCharacters Then
                ' For 10,000,000 characters at 4,000,000 per part, this yields parts of 4,000,000,
                ' 4,000,000 and 2,000,000 characters.
                For i As Integer = 0 To bytesProperCoded.Length - 1 Step CInt(SplitAfterXCharacters)
                    bytesProperCodedPart = bytesProperCoded.Substring(
                                            i, Math.Min(SplitAfterXCharacters,
                                                        bytesProperCoded.Length - i))
                    FileContent.Add(bytesProperCodedPart)
                Next
            End If

            ' The stored size is the original file's byte length, not the encoded length, and only
            ' the first chunk row carries it.
            Dim filesize As ULong = My.Computer.FileSystem.GetFileInfo(filepath).Length

            ' A single row holds the whole content when splitting is disabled with 0 or when the
            ' length check produced no parts.
            If SplitAfterXCharacters = 0 Or FileContent.Count = 0 Then
                GC.Collect()
                procResultFile = queryandgetID("insert into cloud_doc_file_chunk (bytes,thumbnailbytes,chunk_filesize, cloud_doc_file_id_link, chunk_order) values ('" & escape4sql(bytesProperCoded) & "','" & escape4sql(bytesProperCodedThumb) & "','" & filesize & "','" & procResult2.ResultList(0) & "','" & AccountID & "');", 2)

                If procResultFile.Success Then
                    'OK
                Else

                    If procResultFile.ExceptionMessage.Contains("max_allowed_packet") Then

                        ' Halving a Long goes through Double and rounds back, so 4,000,000 becomes
                        ' 2,000,000. The jump repeats only the splitting and chunk inserts; the
                        ' file record and text rows written earlier are not inserted again.
                        SplitAfterXCharacters = SplitAfterXCharacters / 2
                        ' The list must be cleared, or parts from the larger split would stay in
                        ' front of the new ones.
                        FileContent.Clear()
                        GC.Collect()
                        GoTo RESIZE_AND_TRY_INSERT
                    Else
                        result = procResultFile
                        Return result
                    End If

                End If

            Else
                ' The first part goes into the same table as a single-row upload, together with
                ' the thumbnail and size, and is linked straight to the file.
                procResultFile = queryandgetID("insert into cloud_doc_file_chunk (bytes,thumbnailbytes,chunk_filesize, cloud_doc_file_id_link, chunk_order) values ('" & escape4sql(FileContent(0)) & "','" & escape4sql(bytesProperCodedThumb) & "','" & filesize & "','" & procResult2.ResultList(0) & "','" & AccountID & "');", 2)

                If procResultFile.Success Then
                    'OK
                Else

                    If procResultFile.ExceptionMessage.Contains("max_allowed_packet") Then

                        SplitAfterXCharacters = SplitAfterXCharacters / 2
                        FileContent.Clear()
                        GC.Collect()
                        GoTo RESIZE_AND_TRY_INSERT
                    Else
                        result = procResultFile
                        Return result
                    End If

                End If

                ' A chunk group row is created only for multi-part content, and the remaining
                ' parts link to it instead of to the file.
                Dim prodResult4 = queryandgetID("insert into cloud_doc_file_chunks_group (account_id_link, cloud_doc_file_id_link) values (" & AccountID & ",'" & procResult2.ResultList(0) & "');", 1)
                If prodResult4.Success Then
                    'OK
                Else
                    Return prodResult4
                End If

                ' The remaining parts get chunk_order from 0 upward, so part index 1 is stored as
                ' 0. A failure here returns at once and leaves the rows already written in place.
                For i = 1 To FileContent.Count - 1

                    Dim prodComplResult = queryandgetID("insert into cloud_doc_file_chunk (chunk_group_id_link,bytes,chunk_order) values ('" & prodResult4.ResultList(0) & "','" & escape4sql(FileContent(i)) & "','" & i - 1 & "');", 2)
                    If prodComplResult.Success Then
                        'OK
                    Else
                        Return prodComplResult
                    End If

                Next
            End If


            ' The processing state is set last, so it changes only after all content rows were
            ' written; any earlier return leaves the record with its previous state.
            Dim procResult5 = queryandgetID("update cloud_doc_file set processing_state=" & status & " where id = '" &
                                            procResult2.ResultList(0) & "' and account_id_link = '" &
                                            AccountID & "'", 2)

            If procResult5.Success Then
                ' ok
            Else
                Return procResult5
            End If
            result.Success = True

        Catch ex As Exception

            ' An unexpected exception replaces the record id in ResultMessage with the exception
            ' text.
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try

        Return result

    End Function
End Class
