Imports System.IO
Imports System.IO.Compression
Imports zalratec.gd_routines
Imports pelvozo.Lib
Imports pelvozo
Imports pelvozo.logging
Imports Newtonsoft.Json.JsonConvert


Partial Public Class IPA_API


    ''' <summary>
    ''' Adds a new version to the cloud store for a specific document identified by the given docID.
    ''' </summary>
    ''' <param name="docID">The ID of the document to which the version will be added.</param>
    ''' <param name="filepath">The file path of the document.</param>
    ''' <param name="StoreFileEncrypted">Specifies whether the file should be encrypted before storing. Default is false.</param>
    ''' <param name="SplitAfterXCharacters">The maximum number of characters after which the file should be split. Default is 10000000000.</param>
    ''' <returns>An OperationalResult object containing the result of the operation.</returns>
    Public Function AddVersionToCloudStoreForDocID(ByVal docID As Integer, filepath As String, Optional ByVal StoreFileEncrypted As Boolean = False, Optional ByVal SplitAfterXCharacters As Long = 10000000000) As OperationalResult(Of String)

        Dim res0 As OperationalResult(Of String) = ExecuteScalarSQLM(String.Format(My.Resources.IPA_API.sql1, AccountID, docID), 1)
        If res0.Success = False Then Return res0
        Dim filepartsarray As New List(Of String)

        Dim res As New OperationalResult(Of String)
        Try


            Dim cryptor As New connect.sellenex.connect.Cryptography(GetClusterHashWithSCA(), My.Resources.IPA_API.salt2)
            Dim fileBytes As Byte() = System.IO.File.ReadAllBytes(filepath)

            Dim encryptedString As String
            If StoreFileEncrypted Then
                encryptedString = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(cryptor.EncryptData(System.Text.Encoding.Default.GetString(fileBytes))))
            Else
                encryptedString = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes((System.Text.Encoding.Default.GetString(fileBytes))))
            End If


            Dim fileGuid As String = Guid.NewGuid.ToString

            Dim encryptedStringThumb As String = ""
            Dim newFileLength As UInt64
            Try
                ScaleToHeigthxPixel(filepath, Path.GetTempPath & fileGuid & My.Resources.IPA_API.pngext, 199)

                Dim fileThumbBytes As Byte() = System.IO.File.ReadAllBytes(Path.GetTempPath & fileGuid & My.Resources.IPA_API.pngext)
                If StoreFileEncrypted Then
                    encryptedStringThumb = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(cryptor.EncryptData(System.Text.Encoding.Default.GetString(fileThumbBytes))))
                Else
                    encryptedStringThumb = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes((System.Text.Encoding.Default.GetString(fileThumbBytes))))
                End If


                File.Delete(Path.GetTempPath & My.Resources.IPA_API.guidstring2 & fileGuid & My.Resources.IPA_API.pngext)

                If SplitAfterXCharacters <> 0 Then
                    If encryptedString.Length > SplitAfterXCharacters Then
                        For i As Integer = 0 To encryptedString.Length - 1 Step CInt(SplitAfterXCharacters)
                            Dim part As String = encryptedString.Substring(i, CInt(Math.Min(SplitAfterXCharacters, encryptedString.Length - i)))
                            filepartsarray.Add(part)
                        Next

                    End If
                End If
            Catch e As Exception
            End Try
            newFileLength = My.Computer.FileSystem.GetFileInfo(filepath).Length

            Dim CreateVersionResult As OperationalResult(Of String)
            If SplitAfterXCharacters = 0 Or filepartsarray.Count = 0 Then


                CreateVersionResult = ExecuteScalarSQLM(My.Resources.IPA_API.insert2 & PrepareStringDb(encryptedString) & My.Resources.IPA_API.commadelimiter & PrepareStringDb(encryptedStringThumb) & My.Resources.IPA_API.commadelimiter & newFileLength.ToString & My.Resources.IPA_API.commadelimiter & docID.ToString & My.Resources.IPA_API.commadelimiter & AccountID.ToString & My.Resources.IPA_API.divider2, 2)


                If CreateVersionResult.Success = False Then
                    Return CreateVersionResult
                End If
                ExecuteScalarSQLM(String.Format(My.Resources.IPA_API.updateversion, DateTime.Now.ToString(My.Resources.IPA_API.timeformating), res0.ResultList(0)), 2)


            Else
                CreateVersionResult = ExecuteScalarSQLM(My.Resources.IPA_API.insert2 & PrepareStringDb(filepartsarray(0)) & My.Resources.IPA_API.commadelimiter & PrepareStringDb(encryptedStringThumb) & My.Resources.IPA_API.commadelimiter & newFileLength.ToString & My.Resources.IPA_API.commadelimiter & docID.ToString & My.Resources.IPA_API.commadelimiter & AccountID.ToString & My.Resources.IPA_API.divider2, 2)

                If CreateVersionResult.Success = False Then
                    Return CreateVersionResult
                End If


                Dim getmaxfileversionID = ExecuteScalarSQLM(My.Resources.IPA_API.sql4 & AccountID.ToString & My.Resources.IPA_API.sql4b & docID.ToString & My.Resources.IPA_API.divider1, 1)
                If getmaxfileversionID.Success = False Then
                    Return getmaxfileversionID
                End If


                For i = 1 To filepartsarray.Count - 1
                    Dim insertpart = ExecuteScalarSQLM(My.Resources.IPA_API.insert3 & getmaxfileversionID.ResultList(0) & My.Resources.IPA_API.commadelimiter & PrepareStringDb(filepartsarray(i)) & My.Resources.IPA_API.commadelimiter & (i - 1).ToString & My.Resources.IPA_API.divider3, 2)
                    If insertpart.Success = False Then
                        Return insertpart
                    End If
                Next
                ExecuteScalarSQLM(String.Format(My.Resources.IPA_API.updateversion, DateTime.Now.ToString(My.Resources.IPA_API.timeformating), res0.ResultList(0)), 2)
                Dim UpdateMaxVersionID = ExecuteScalarSQLM(My.Resources.IPA_API.sql7 & docID.ToString & My.Resources.IPA_API.pagenumberdelimiter & AccountID.ToString & My.Resources.IPA_API.sql7b, 2)
                If UpdateMaxVersionID.Success = False Then
                    Return UpdateMaxVersionID
                End If


            End If
            res.Success = True
        Catch e As Exception
            res.HasError = True
            res.Success = False
            res.HasException = True
            res.ResultMessage = e.Message
            Return res
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Fixes a version timestamp error for a specific account.
    ''' </summary>
    ''' <returns>An OperationalResult object containing the result of the operation.</returns>
    Public Function FixVersionTimestampError() As OperationalResult(Of String)
        Return ExecuteScalarSQLM(String.Format(My.Resources.IPA_API.fixtimestamp, AccountID, AccountID), 2)
    End Function

    ''' <summary>
    ''' Fixes a version old timestamp error without NULL timestamp for a specific account.
    ''' </summary>
    ''' <returns>An OperationalResult object containing the result of the operation.</returns>
    Public Function FixVersionOldTimestampErrorNoNULLTimestamp() As OperationalResult(Of String)
        Return ExecuteScalarSQLM(String.Format(My.Resources.IPA_API.fixtimestampold, AccountID, AccountID), 2)


    End Function

    ''' <summary>
    ''' Retrieves the user view for a given user ID.
    ''' </summary>
    ''' <param name="userID">The ID of the user.</param>
    ''' <returns>The user view.</returns>
    Public Function GetUserView(ByVal userID As Integer)

        Return ExecuteScalarSQLM(My.Resources.IPA_API.sql8 & userID.ToString & My.Resources.IPA_API.sql8b & AccountID.ToString & My.Resources.IPA_API.divider1, 1)
    End Function

    ''' <summary>
    ''' Adds a user view with the specified userID and ViewConfiguration.
    ''' </summary>
    ''' <param name="userID">The ID of the user.</param>
    ''' <param name="ViewConfiguration">The view configuration.</param>
    ''' <returns>The result of the operation.</returns>
    Public Function AddUserView(ByVal userID As Integer, ByVal ViewConfiguration As String)

        Return ExecuteScalarSQLM(My.Resources.IPA_API.sql9 & PrepareStringDb(ViewConfiguration) & My.Resources.IPA_API.commadelimiter & userID.ToString & My.Resources.IPA_API.sql9b & AccountID.ToString & My.Resources.IPA_API.divider3, 2)
    End Function

    ''' <summary>
    ''' Deletes a user view.
    ''' </summary>
    ''' <param name="userID">The ID of the user.</param>
    ''' <returns>The result of the deletion.</returns>
    Public Function DeleteUserView(ByVal userID As Integer)


        Return ExecuteScalarSQLM(My.Resources.IPA_API.sql10 & userID.ToString & My.Resources.IPA_API.sql10b & AccountID.ToString & My.Resources.IPA_API.divider2, 2)
    End Function


End Class
