' Reads a document file or thumbnail from the cloud doc store, turns the stored text back into
' bytes and writes them to disk. Every query is a stored procedure call run through
' ExecuteSqlCommand, built by joining docID and AccountID into the command text. Each answer is
' read from the string ResultList of an OperationalResult. For documents, the signing state is
' also reported and the document is locked, and the shard map is checked for IDs found in every
' shard. The count functions return the first result row converted with CInt.
Imports System.IO
Imports System.Text
Imports connect.sellenex.connect
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API

    ''' <summary>
    ''' Connect to Cloud Docstore / Blobstore and save File on Filesystem
    ''' </summary>
    ''' <param name="docID">DocumentID to Request</param>
    ''' <param name="filepath">Filepath to save File</param>
    ''' <returns>OperationalResult</returns>
    Public Function GetFileFromCloudDocStore(ByVal docID As Integer, ByVal filepath As String) As OperationalResult(Of String)

        ' This result is returned even after an exception, because the shard check after the Try
        ' block still runs and can append to ResultMessage.
        Dim objOperationalResult = New OperationalResult(Of String)()
        Try
            ' The same two constructor arguments are used for thumbnails, so both kinds of blob
            ' are decrypted with one key setup.
            Dim cc As New Cryptography(GetEncryptionPassword(), "DECRYPTION_PASSWORD_PLACEHOLDER")
            'Check if File is available
            Dim docStoreShardCheck As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetFileBlob] " & docID & ", 1, " & AccountID & "", 1)
            ' If the first blob part cannot be read, that result is returned unchanged and the
            ' signing and shard checks are skipped.
            If Not docStoreShardCheck.Success Then
                Return docStoreShardCheck
            End If
            ' Row 0 of mode 1 is the first part of the stored value, and the rows of mode 2 are
            ' appended in order. For example, "AB" followed by "CD" and "EF" gives "ABCDEF". An
            ' empty mode 1 result throws here and is caught below.
            Dim encryptedValue As String = docStoreShardCheck.ResultList(0)
            'Check for extension
            Dim extensionCheck As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetFileBlob] " & docID & ", 2, " & AccountID & "", 1)
            If extensionCheck.ResultList.Count > 0 Then
                For Each blobPart In extensionCheck.ResultList
                    encryptedValue = encryptedValue & blobPart
                Next
            End If
            Dim outputString As String
            ' Four decodings are tried in order: base64 then decrypt, decrypt as is, base64 only,
            ' raw text. The first one that does not throw wins, so a value that was never
            ' encrypted or never encoded is still written.
            Try
                Try
                    outputString = cc.DecryptFile(Encoding.Default.GetString(Convert.FromBase64String(encryptedValue)))
                Catch ex As Exception
                    outputString = cc.DecryptFile(encryptedValue)
                End Try
            Catch e As Exception
                Try
                    outputString = Encoding.Default.GetString(Convert.FromBase64String(encryptedValue))
                Catch exx As Exception
                    outputString = encryptedValue
                End Try
            End Try
            ' Encoding.Default is the same encoding used to turn the base64 bytes into a string,
            ' so in that path the bytes written match the decoded bytes.
            Dim decryptedByteArray As Byte() = Encoding.Default.GetBytes(outputString)
            File.WriteAllBytes(filepath, decryptedByteArray)
            ' Success is set as soon as the file is written. An exception in the signing checks
            ' afterwards turns it back to False, although the file is already on disk.
            objOperationalResult.Success = True

            'Check if Document is signed
            Dim signingCheck As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetDocumentSigningObject] " & docID & ", 1", 1)
            ' With no signing object the document is locked at once. Otherwise it is locked after
            ' the entry check, so every path through this block locks it.
            If signingCheck.ResultList.Count = 0 Then
                LockDocument(docID)
                objOperationalResult.ResultList.Add("File has not been signed, request removed")
            Else
                Dim signingStringEntityCheck As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetEntryByDocumentId] " & docID & ", 2", 1)
                ' At least two rows are needed, because row 1 is added as the second status line.
                If signingStringEntityCheck.ResultList.Count > 0 Then
                    objOperationalResult.ResultList.Add("File waiting for signing")
                    objOperationalResult.ResultList.Add(signingStringEntityCheck.ResultList(1))
                Else
                    ' The key passed here is the signing object's first value, not docID.
                    ExecuteSqlCommand("EXECUTE [dbo].[spGetEntryByDocumentId] " & signingCheck.ResultList(0) & ", 1", 2)
                    objOperationalResult.ResultList.Add("File has not been signed, request removed")
                End If
                LockDocument(docID)
            End If

        Catch ex As Exception
            objOperationalResult.HasError = True
            objOperationalResult.Success = False
            objOperationalResult.HasException = True
            objOperationalResult.ResultMessage = ex.Message
        End Try

        ' The shard map rows come in pairs: the even row is a linked server name and the odd row
        ' is a database name, used as a four-part table name. A pair with a blank database name is
        ' skipped.
        Dim shardMapOperationalResult As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetShardMapListByDocID] " & docID & ", " & AccountID & "", 1)
        Dim resultDictionary = New Dictionary(Of Integer, Integer)()
        ' This is the number of pairs, and it includes any skipped pairs.
        Dim resultsPerShard As Double = shardMapOperationalResult.ResultList.Count / 2

        For x As Integer = 0 To shardMapOperationalResult.ResultList.Count - 1 Step 2
            If String.IsNullOrWhiteSpace(shardMapOperationalResult.ResultList(x + 1)) Then
                Continue For
            End If

            Dim documentQueryOperationalResult As OperationalResult(Of String) = ExecuteSqlCommand("SELECT [ID] FROM [" & shardMapOperationalResult.ResultList(x) & "].[" & shardMapOperationalResult.ResultList(x + 1) & "].[dbo].[DocumentIndices_Entity_1] where documentid = " & docID & "", 1)

            ' Each ID string becomes an Integer key, and its value counts how many shards returned
            ' it.
            For Each line In documentQueryOperationalResult.ResultList
                If resultDictionary.ContainsKey(line) Then
                    Dim inValue As Integer
                    resultDictionary.TryGetValue(line, inValue)
                    resultDictionary(line) = inValue + 1
                Else
                    resultDictionary.Add(line, 1)
                End If
            Next
        Next

        For Each resultDictItem As KeyValuePair(Of Integer, Integer) In resultDictionary
            ' For example, with 3 pairs and ID 42 returned by all three, the count 3 equals 3.0
            ' and the text "Check shardmap with ID 42!" is appended. An odd row count gives a
            ' fractional total that no count can equal.
            If resultDictItem.Value = resultsPerShard Then
                objOperationalResult.ResultMessage &= "Check shardmap with ID " & resultDictItem.Key & "!"
            End If
        Next
        Return objOperationalResult
    End Function


    ''' <summary>
    ''' Connect to Cloud Blobstore and save File on Filesystem
    ''' </summary>
    ''' <param name="docID">DocumentID to Request</param>
    ''' <param name="filepath">Filepath to save File</param>
    Public Sub GetThumbnailFromCloudDocStore(ByVal docID As Integer, ByVal filepath As String)
        ' Unlike the document read, no result is returned, so query and write exceptions reach the
        ' caller. With an empty result every attempt throws, and the last exception leaves the
        ' method.
        Dim cc As New Cryptography(GetEncryptionPassword(), "DECRYPTION_PASSWORD_PLACEHOLDER")
        'Get File
        Dim documentQuery As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetThumbnailBlob] " & docID & ", 1, " & AccountID & "", 1)
        Dim outputstring = ""
        Try
            Try
                outputstring = cc.DecryptFile(Encoding.Default.GetString(Convert.FromBase64String(documentQuery.ResultList(0))))
            Catch ex As Exception
                outputstring = cc.DecryptFile(documentQuery.ResultList(0))
            End Try
        Catch exx As Exception
            Try
                outputstring = Encoding.Default.GetString(Convert.FromBase64String(documentQuery.ResultList(0)))
            Catch exxx As Exception
                outputstring = documentQuery.ResultList(0)
            End Try
        End Try

        Dim decryptedByteArray As Byte() = Encoding.Default.GetBytes(outputstring)
        File.WriteAllBytes(filepath, decryptedByteArray)

    End Sub

    ''' <summary>
    ''' Get SUM of BlobLengths grouped by DocumentID in Cloud Blobstore DB
    ''' </summary>
    ''' <returns>Size of CloudBlobstore in MB</returns>
    Public Function GetUsedFilesizeInCloudstoreInMegabytes() As Integer
        ' Each row is a byte count. Each row is rounded to 3 decimals in megabytes before summing,
        ' and CInt then rounds to the nearest even integer. For example, two rows of 1572864 bytes
        ' give 1.5 + 1.5 = 3.0, which becomes 3, while a single row gives 1.5, which becomes 2.
        Dim sizeUsed As Double = 0.0
        Dim usedFilesizeForDocument As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetUsedFilesizeByAcctID] " & AccountID & ", 2", 1)
        For Each FilesizeOrDocumentIDFromDB As String In usedFilesizeForDocument.ResultList
            Dim megabytes As Double = CDbl(FilesizeOrDocumentIDFromDB) / 1024 / 1024
            sizeUsed = sizeUsed + Math.Round(megabytes, 3)
        Next
        Return CInt(sizeUsed)
    End Function

    ''' <summary>
    ''' Get Count of DocumentIds from DocumentMapDB
    ''' </summary>
    ''' <returns>Count of Files</returns>
    Public Function GetFileCountDb() As Integer
        ' This uses the same procedure as the in-box count but with mode 2. An empty result throws
        ' when row 0 is read.
        Dim fileCountInDb As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetDocCountByAcct] " & AccountID & ", 2", 1)
        Return CInt(fileCountInDb.ResultList(0))
    End Function

    ''' <summary>
    ''' Get Count of DocumentIDs in a Entity
    ''' </summary>
    ''' <returns>Count of Files</returns>
    Public Function GetDocsInBoxesCountDb() As Integer
        Dim fileCountInDb As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetDocCountByAcct] " & AccountID & ", 1", 1)
        Return CInt(fileCountInDb.ResultList(0))
    End Function

    ''' <summary>
    ''' Get Count of DocumentIDs in a Entity
    ''' </summary>
    ''' <returns>Count of Files per DocType</returns>
    Public Function GetDocsCountInBoxesPerDoctype() As OperationalResult(Of String)
        ' Success stays False and the list stays empty when no doc types are found.
        Dim returnObject As New OperationalResult(Of String)
        'DocTypes aus DB holen
        Dim dtoList As List(Of DocTypeObject) = GetDocTypes()
        'Wenn DocTypes ausfindig gemacht werden können, anhand der DocTypeIDs alle documentIDs aus der Shardmap holen und aufaddieren...
        If dtoList.Count > 0 Then
            returnObject.Success = True
            For Each dto As DocTypeObject In dtoList
                'get Result from DB
                Dim operationalResult = ExecuteSqlCommand("EXECUTE [dbo].[spGetDocCountByDocTypeByAcct] " & AccountID & ", " & dto.ID & ", 1", 1)
                ' Each entry has the form "Name: count", in the order GetDocTypes returns them,
                ' and one query is run per doc type.
                returnObject.ResultList.Add(dto.Name & ": " & operationalResult.ResultList(0).ToString)

            Next
        End If

        Return returnObject
    End Function

    ''' <summary>
    ''' Get Count of Documents from RecyclebinDB
    ''' </summary>
    ''' <returns>Count of Files</returns>
    Public Function GetDocsInRecyclebinDb() As Integer
        ' The count comes from the recycle bin procedure with mode 1, and the first row is
        ' converted with CInt.
        Dim docCountInRecBin As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetRecyDocCountByAcct] " & AccountID & ", 1", 1)
        Return CInt(docCountInRecBin.ResultList(0))
    End Function

    Public Function GetTemplateWithoutAnchorCountDb() As Integer
        ' Mode 1 of the template count procedure is used, and only its first row is read.
        Dim templateWithoutAnchorCount As OperationalResult(Of String) = ExecuteSqlCommand("EXECUTE [dbo].[spGetTemplateCountByAcct] " & AccountID & ", 1", 1)
        Return CInt(templateWithoutAnchorCount.ResultList(0))

    End Function

End Class
