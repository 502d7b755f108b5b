Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Public Class ToccoClient

    Private Property Client As HttpClient

    Public Sub New(config As ToccoConfig)

        Client = New HttpClient() With {
            .BaseAddress = New Uri(config.BasePath)
        }

        Client.DefaultRequestHeaders.Add("Authorization", String.Format("Basic {0}", config.EncodedAuthKey))

        Client.DefaultRequestHeaders.Add("Accept", "application/json")

    End Sub

    Public Async Function GetModelAsync(modelName As String, Optional businessUnit As String = Nothing) As Task
        Using msg = New HttpRequestMessage(HttpMethod.Get, $"/model/{modelName}")
            Await SendAsync(msg, businessUnit)
        End Using
    End Function

    Public Async Function GetEntitiesAsync(entity As String, Optional businessUnit As String = Nothing) As Task
        Using msg = New HttpRequestMessage(HttpMethod.Get, $"/entity/{entity}")
            Await SendAsync(msg, businessUnit)
        End Using
    End Function

    ''' <summary>
    ''' Documents have to be added with the correct entity for the respective business unit. Otherwise they will be invisible in the 
    ''' UI or will lead to errors.
    ''' </summary>
    ''' <param name="entity">Like JOB for jobs, ERSATZINSTRUMENT, RUECKSTELLUNG, etc.</param>
    Public Async Function AddDocumentAsync(entity As String, entityId As Integer, filePath As String, Optional businessUnit As String = Nothing) As Task(Of String())
        Using msg = New HttpRequestMessage(HttpMethod.Post, $"/entity/{entity}/{entityId}/tocco_document_attachment")

            Using formData = New MultipartFormDataContent()

                Using stream = System.IO.File.OpenRead(filePath)
                    Using data = New StreamContent(stream)

                        Dim byteArray = Await data.ReadAsByteArrayAsync()

                        Using bytes = New ByteArrayContent(byteArray)

                            ' have to do this, otherwise content type is not accepted as header
                            bytes.Headers.ContentType = MediaTypeHeaderValue.Parse("application/pdf")

                            formData.Add(bytes, "file", String.Format("""{0}""", System.IO.Path.GetFileName(filePath)))

                            msg.Content = formData

                            Return Await SendAsync(msg, businessUnit)

                        End Using

                    End Using

                End Using

            End Using

        End Using

    End Function

    Public Async Function AddDocumentsAsync(entityId As Integer, filePaths As String(), Optional businessUnit As String = Nothing) As Task(Of String())
        Using msg = New HttpRequestMessage(HttpMethod.Post, $"/document?file[]=document_bin&type=tocco_document_attachment&_updateId={entityId}")

            Using formData = New MultipartFormDataContent()

                For Each filePath In filePaths

                    Dim bytes = New ByteArrayContent(IO.File.ReadAllBytes(filePath))
                    bytes.Headers.ContentType = MediaTypeHeaderValue.Parse("application/pdf")
                    formData.Add(bytes, "document_bin", System.IO.Path.GetFileName(filePath))

                Next


                msg.Content = formData

                Return Await SendAsync(msg, businessUnit)

            End Using

        End Using

    End Function

    Private Async Function SendAsync(msg As HttpRequestMessage, businessUnit As String) As Task(Of String())

        Try
            SetBusinessUnitHeader(businessUnit)

            Using result = Await Client.SendAsync(msg)

                Dim content = Await result.Content.ReadAsStringAsync()

                result.EnsureSuccessStatusCode()

                ' content is in JSON already

                ' just to be on the safe side for later changes, this returns different lengths of string array
                ' the first element is always a boolean 
                ' if the first element is false the second one is the error message
                ' if the first element ist true, the following are other things
                If result.Headers.Location IsNot Nothing Then

                    Return {"True", result.ToString(), result.Headers.Location.ToString()}
                Else
                    Return {"True", content, result.IsSuccessStatusCode.ToString()}
                End If

            End Using

        Catch ex As Exception
            Return {"False", ex.Message}
        End Try

    End Function


    ''' <summary>
    ''' Tocco archives children entities when setting the status to ERSTELLT (for Dispositionen). 'archived' is a state in which the entity
    ''' won't be shown anywhere in the UI.
    ''' </summary>
    Public Async Function UnpublishAsync(PK As Integer, Optional businessUnit As String = Nothing) As Task(Of String())

        Dim json = JsonConvert.SerializeObject(New SelectionRoot("disposition", "check", New String() {CStr(PK)}))

        Using msg = New HttpRequestMessage(HttpMethod.Post, "/search")

            msg.Content = New StringContent(json, Text.Encoding.UTF8, "application/json")

            Return Await SendAsync(msg, businessUnit)

        End Using


    End Function

    ''' <summary>
    ''' Add any entity ressource
    ''' </summary>
    ''' <param name="label">In scenario documentation there is only label for bemerkung text. In UI (via OpenCRM) the list of entity</param>
    Public Async Function CreateResourceAsync(label As String, Optional businessUnit As String = Nothing) As Task(Of String())

        Dim json = JsonConvert.SerializeObject(New EntityCreation("bemerkung", "spediteur", label))

        Using msg = New HttpRequestMessage(HttpMethod.Post, "/entity")

            msg.Content = New StringContent(json, Text.Encoding.UTF8, "application/json")

            Return Await SendAsync(msg, businessUnit)

        End Using

    End Function


    ''' <summary>
    ''' Set given value in header for Business unit (UI view) of created documents. Prevents cache errors
    ''' </summary>
    Private Sub SetBusinessUnitHeader(value As String)

        Dim bus As IEnumerable(Of String) = Nothing

        If Client.DefaultRequestHeaders.TryGetValues("X-Business-Unit", bus) Then

            If bus.ElementAtOrDefault(0).Equals(value) Then
                Return
            Else
                Client.DefaultRequestHeaders.Remove("X-Business-Unit")
            End If

        End If

        Client.DefaultRequestHeaders.Add("X-Business-Unit", value)

    End Sub

End Class
