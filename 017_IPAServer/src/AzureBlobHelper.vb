' Uploads a local file to an Azure Blob Storage container and returns a URL for it, wrapped in an
' OperationalResult instead of throwing. The synchronous and asynchronous methods follow the same
' steps. They make sure the container exists, give the blob a unique name, upload the file, then
' return either the plain blob URI or a read-only SAS link. Errors at any step are caught and
' reported through HasException and ExceptionMessage.
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models
Imports Azure.Storage.Sas
Imports pelvozo.logging
Imports System.IO

Public Class AzureBlobHelper

    Public Delegate Sub OnLogEventHandler(message As String)
    Public Event OnLog As OnLogEventHandler
    Private ReadOnly _connectionString As String
    Private ReadOnly _containerName As String
    ''' <summary>
    ''' Only stores the settings; no connection is made here, and each upload builds a new container
    ''' client from them.
    ''' </summary>
    Public Sub New(connectionString As String, containerName As String)
        _connectionString = connectionString
        _containerName = containerName
    End Sub

    Public Function UploadImageAndGetUrl(localFilePath As String,
                                     Optional subfolder As String = "",
                                     Optional useSas As Boolean = False,
                                     Optional expireMinutes As Integer = 15) _
                                     As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)()
        Try
            Dim serviceClient As New BlobContainerClient(_connectionString, _containerName)
            ' Creates the container with no public access on first use, so a blob URI without a
            ' SAS is not readable anonymously.
            serviceClient.CreateIfNotExists(PublicAccessType.None)

            Dim extension = Path.GetExtension(localFilePath)
            ' Combines the UTC time to the second with a new GUID and keeps the source extension,
            ' so two uploads in the same second still get different names; a .jpg file becomes <14
            ' digits>_<guid>.jpg.
            Dim blobName = $"{DateTime.UtcNow:yyyyMMddHHmmss}_{Guid.NewGuid()}{extension}"

            If Not String.IsNullOrWhiteSpace(subfolder) Then
                ' Trailing slashes are trimmed, so a subfolder of bilder or bilder/ both give
                ' bilder/<name>, a virtual folder inside the container.
                blobName = $"{subfolder.TrimEnd("/"c)}/{blobName}"
            End If

            Dim blobClient = serviceClient.GetBlobClient(blobName)

            Using fs = File.OpenRead(localFilePath)
                blobClient.Upload(fs, overwrite:=True)
            End Using

            If useSas Then
                ' Resource b scopes the token to this single blob; it grants read only and expires
                ' expireMinutes after generation, for example 10 minutes as the preprocessor
                ' passes.
                Dim sasBuilder As New BlobSasBuilder() With {
                .BlobContainerName = _containerName,
                .BlobName = blobName,
                .Resource = "b",
                .ExpiresOn = DateTimeOffset.UtcNow.AddMinutes(expireMinutes)
            }
                sasBuilder.SetPermissions(BlobSasPermissions.Read)
                ' GenerateSasUri signs with the account key, so it works only when the connection
                ' string carries a shared key; otherwise it throws and the result reports the
                ' failure.
                Dim sasUri = blobClient.GenerateSasUri(sasBuilder)
                result.Result = sasUri.ToString()
            Else
                result.Result = blobClient.Uri.ToString()
            End If

            ' Success is set only after every step has passed; after an exception it keeps its
            ' default value.
            result.Success = True
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = $"Fehler beim Upload/SAS-Generierung: {ex.Message}"
        End Try

        Return result
    End Function

    Public Async Function UploadImageAndGetUrlAsync(localFilePath As String,
                                                 Optional subfolder As String = "",
                                                 Optional useSas As Boolean = False,
                                                 Optional expireMinutes As Integer = 15) _
                                          As Task(Of OperationalResult(Of String))
        ' Same steps as UploadImageAndGetUrl but awaited; it differs otherwise only in the error
        ' text and in setting Success to False explicitly.
        Dim result As New OperationalResult(Of String)()
        Try
            Dim serviceClient As New BlobContainerClient(_connectionString, _containerName)
            Await serviceClient.CreateIfNotExistsAsync(PublicAccessType.None)

            Dim extension = Path.GetExtension(localFilePath)
            Dim blobName = $"{DateTime.UtcNow:yyyyMMddHHmmss}_{Guid.NewGuid()}{extension}"

            If Not String.IsNullOrWhiteSpace(subfolder) Then
                blobName = $"{subfolder.TrimEnd("/"c)}/{blobName}"
            End If

            Dim blobClient = serviceClient.GetBlobClient(blobName)
            Using fs = File.OpenRead(localFilePath)
                Await blobClient.UploadAsync(fs, overwrite:=True)
            End Using

            If useSas Then
                Dim sasBuilder As New BlobSasBuilder() With {
                .BlobContainerName = _containerName,
                .BlobName = blobName,
                .Resource = "b",
                .ExpiresOn = DateTimeOffset.UtcNow.AddMinutes(expireMinutes)
            }
                sasBuilder.SetPermissions(BlobSasPermissions.Read)
                Dim sasUri = blobClient.GenerateSasUri(sasBuilder)
                result.Result = sasUri.ToString()
            Else
                result.Result = blobClient.Uri.ToString()
            End If

            result.Success = True
        Catch ex As Exception
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = $"Fehler beim Upload/SAS: {ex.Message}"
        End Try

        Return result
    End Function


End Class
