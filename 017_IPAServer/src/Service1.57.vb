' Uploads a local file to a SharePoint path for one workflow run and reports the outcome through
' an OperationalResult(Of String) rather than by throwing. UploadFileToSharePoint takes the
' configured site URI, user email and folder through ExchangeVariables with the current barcode,
' metadata and mail values. It then checks its inputs, opens a client and tests the connection,
' makes sure the destination folder exists, checks whether the file is already there and uploads
' it. Each failing step fills the result and leaves early, so a step runs only after all earlier
' ones have passed. Two generic helpers pass each sub-result's message list to the log and into
' the caller's result.
Imports System.IO
Imports System.ServiceProcess
Imports Microsoft.Identity.Client
Imports Azure.Storage.Blobs
Imports ipa_api
Imports garnodex
Imports garnodex.ITSComAPIClient
Imports garnodex.zalraTecrive
Imports zalratec
Imports ITSCOM_IPA
Imports ITSCOM_IPA.JSONLib
Imports pelvozo
Imports pelvozo.logging

Partial Public Class Service1
    Inherits ServiceBase

    Private Function UploadFileToSharePoint(ByVal LocalFilePath As String, ByVal FileName As String, ByVal SharePointDestinationFilePath As String, ByVal Option1 As Boolean, ByVal Option2 As Boolean, ByVal WorkflowID As String) As OperationalResult(Of String)

        ' This fresh result is only returned when a check fails before the upload; once the upload
        ' runs, Result is replaced by the client's own result object, so nothing set here survives
        ' on that path.
        Dim Result As OperationalResult(Of String) = New OperationalResult(Of String)

        Try

            ' Logs the raw settings before any ExchangeVariables call, so this line shows the
            ' unexpanded values.
            Logging(String.Format("DEBUG-P7Y=> Iniziando processo di upload del FILE con le seguenti configurazioni e con default in coda '{0}' con l'utente: '{1}', nella cartella di default: '{2}' relativamente al workflow ID: '{3}'", SharePoint_uri, SharePoint_useremail, SharePoint_Folder, WorkflowID), lp_dom, System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Declared outside the Do block so it can be cleared after the block ends.
            Dim SharePointClient As ITSComSharepoint.SharePointOnlineOAuth2

            ' The Do…Loop runs exactly once, because every path inside ends in Exit Do (the
            ' success path at the bottom as well). It serves as a block that any check can leave
            ' early, jumping to the cleanup and the single return.
            Do

                ' ExchangeVariables receives SharePoint_uri plus BC1Value–BC7Value, the network
                ' user name, _Meta1–_Meta15 and the original mail sender, receiver and subject,
                ' with empty strings in the unused slots. The arguments are positional, so a value
                ' moved one slot lands in the wrong parameter without any error.
                Dim SharePoint_URI_E As String = ExchangeVariables(SharePoint_uri, BC1Value, BC2Value,
                                                                       BC3Value, BC4Value, BC5Value,
                                                                       BC6Value, BC7Value, "", "", "", "", "", "", "",
                                                                       XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString,
                                                                       _Meta3.ToString, _Meta4.ToString,
                                                                       _Meta5.ToString, _Meta6.ToString,
                                                                       _Meta7.ToString, _Meta8.ToString,
                                                                       _Meta9.ToString, _Meta10.ToString,
                                                                       _Meta11.ToString, _Meta12.ToString,
                                                                       _Meta13.ToString, _Meta14.ToString,
                                                                       _Meta15.ToString, "", "", "", "",
                                                                       "", "", "", "", MailOriginalSender,
                                                                       MailOriginalReceiver, MailOriginalSubject,
                                                                       "", "", "", "", "", "", "", "",
                                                                       "", "", "", "", "", "", "", "", "", "", "", "")

                ' Same argument list as the URI call; if the parameter list of ExchangeVariables
                ' changes, all three calls must be changed together.
                Dim SharePoint_Useremail_E As String = ExchangeVariables(SharePoint_useremail, BC1Value, BC2Value,
                                                                       BC3Value, BC4Value, BC5Value,
                                                                       BC6Value, BC7Value, "", "", "", "", "", "", "",
                                                                       XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString,
                                                                       _Meta3.ToString, _Meta4.ToString,
                                                                       _Meta5.ToString, _Meta6.ToString,
                                                                       _Meta7.ToString, _Meta8.ToString,
                                                                       _Meta9.ToString, _Meta10.ToString,
                                                                       _Meta11.ToString, _Meta12.ToString,
                                                                       _Meta13.ToString, _Meta14.ToString,
                                                                       _Meta15.ToString, "", "", "", "",
                                                                       "", "", "", "", MailOriginalSender,
                                                                       MailOriginalReceiver, MailOriginalSubject,
                                                                       "", "", "", "", "", "", "", "",
                                                                       "", "", "", "", "", "", "", "", "", "", "", "")

                ' The expanded folder is given to the client below as its folder argument.
                Dim SharePoint_Folder_E As String = ExchangeVariables(SharePoint_Folder, BC1Value, BC2Value,
                                                                       BC3Value, BC4Value, BC5Value,
                                                                       BC6Value, BC7Value, "", "", "", "", "", "", "",
                                                                       XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString,
                                                                       _Meta3.ToString, _Meta4.ToString,
                                                                       _Meta5.ToString, _Meta6.ToString,
                                                                       _Meta7.ToString, _Meta8.ToString,
                                                                       _Meta9.ToString, _Meta10.ToString,
                                                                       _Meta11.ToString, _Meta12.ToString,
                                                                       _Meta13.ToString, _Meta14.ToString,
                                                                       _Meta15.ToString, "", "", "", "",
                                                                       "", "", "", "", MailOriginalSender,
                                                                       MailOriginalReceiver, MailOriginalSubject,
                                                                       "", "", "", "", "", "", "", "",
                                                                       "", "", "", "", "", "", "", "", "", "", "", "")

                ' Records the expanded values together with the workflow ID and both paths before
                ' validation, so a later failure can be matched to these inputs.
                Logging(String.Format("DEBUG-POV=> Variabili: Uri= {0}, User= {1}, Folder= {3}, FilePath= {4}, FileDest= {5}", SharePoint_URI_E, SharePoint_Useremail_E, SharePoint_Folder_E, WorkflowID, SharePointDestinationFilePath, LocalFilePath), lp_dom, System.Reflection.MethodBase.GetCurrentMethod().Name)

                ' Verifica che sia stato passato il file da caricare e che esista
                If String.IsNullOrWhiteSpace(LocalFilePath) OrElse Not System.IO.File.Exists(LocalFilePath) Then
                    Result.Success = False
                    Result.HasError = True
                    Result.ResultMessage = "LocalFilePath per upload file su SharePoint non valido o file non esistente: " & LocalFilePath
                    Logging("SharePoint :: ERROR :: " & Result.ResultMessage, lp_err, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Leaving here means no client is built and no SharePoint call is made for a
                    ' missing local file.
                    Exit Do
                End If

                ' Verifica che sia stato passato il file di destinazione
                If String.IsNullOrWhiteSpace(SharePointDestinationFilePath) Then
                    Result.Success = False
                    Result.HasError = True
                    Result.ResultMessage = "Specificare il file di destinazione"
                    Logging("SharePoint :: ERROR :: " & Result.ResultMessage, lp_err, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Do
                End If

                ' Email, URI and folder are the expanded values, while SharePoint_userpass and
                ' SharePoint_tenantId are passed straight from settings without expansion.
                SharePointClient = New ITSComSharepoint.SharePointOnlineOAuth2(SharePoint_Useremail_E, SharePoint_userpass, SharePoint_tenantId, SharePoint_URI_E, SharePoint_Folder_E)


                ' 5) Verifichiamo la connessione a SharePoint
                Dim TestConnectionResult As OperationalResult(Of String) = SharePointClient.TestConnection()
                ' The sub-result's messages are logged before its flags are judged, so they appear
                ' even when the connection works.
                LogResultMessages(TestConnectionResult)
                ' The connection counts as good only when Success is True and neither HasError nor
                ' HasException is set; any one of the three fails the upload.
                If (Not TestConnectionResult.Success OrElse TestConnectionResult.HasError OrElse TestConnectionResult.HasException) Then
                    Result.Success = False
                    Result.HasError = True
                    Result.HasException = TestConnectionResult.HasException
                    Result.Exception = TestConnectionResult.Exception
                    Result.ExceptionMessage = TestConnectionResult.ExceptionMessage
                    Result.ResultMessage = TestConnectionResult.ResultMessage
                    ' Copies the sub-result's message list so the caller gets the client's details
                    ' as well as the single ResultMessage.
                    CopyResultMessages(TestConnectionResult, Result)
                    Logging("1) Connessione a SharePoint non riuscita: " & Result.ResultMessage & vbCrLf & Result.ExceptionMessage, lp_derr, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Do
                End If
                Logging("SharePoint :: Connessione = " & TestConnectionResult.Result, lp_derr, System.Reflection.MethodBase.GetCurrentMethod().Name)

                ' 6) Verifichiamo che la directory di destinazione esista, altrimenti la creiamo
                Dim DirDestinazione As String = System.IO.Path.GetDirectoryName(SharePointDestinationFilePath)
                ' GetDirectoryName gives the parent path, for example "Clienti\Ordini" for
                ' "Clienti\Ordini\report.pdf". A bare name such as "report.pdf" yields an empty
                ' string and a root yields Nothing, and both stop here because there is no folder
                ' to check or create.
                If String.IsNullOrWhiteSpace(DirDestinazione) Then
                    Result.Success = False
                    Result.HasError = True
                    Result.ResultMessage = "[2] Non riesco a determinare il direttorio di destinazione per il file: " & SharePointDestinationFilePath
                    Logging("SharePoint :: ERROR :: " & Result.ResultMessage, lp_err, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Do
                End If

                Dim CercaCartellaResult As OperationalResult(Of String) = SharePointClient.FolderExist(DirDestinazione)
                LogResultMessages(CercaCartellaResult)
                ' Errors from the existence check are only warned about here. They do not abort
                ' the upload.
                If CercaCartellaResult.HasException OrElse CercaCartellaResult.HasError Then
                    Logging("SharePoint :: WARN :: Eccezioni rilevate provando a verificare se esiste: '" & DirDestinazione & vbCrLf & CercaCartellaResult.ResultMessage, lp_derr, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ' Any result that is not Success, whether the folder is missing or the check
                ' itself failed, leads to a creation attempt. Only a failed creation aborts.
                If Not CercaCartellaResult.Success Then
                    Dim CreateFolderResult As OperationalResult(Of ITSComSharepoint.SharePointGraphFolder) = SharePointClient.CreateFoldersWithChildern(DirDestinazione)
                    LogResultMessages(CreateFolderResult)
                    If Not CreateFolderResult.Success OrElse CreateFolderResult.HasError OrElse CreateFolderResult.HasException Then
                        Result.Success = False
                        Result.HasError = True
                        Result.HasException = CreateFolderResult.HasException
                        Result.Exception = CreateFolderResult.Exception
                        Result.ExceptionMessage = CreateFolderResult.ExceptionMessage
                        ' The client's message is prefixed so the caller can tell a
                        ' folder-creation failure from the other failures.
                        Result.ResultMessage = "Non siamo riusciti a creare cartella: " & CreateFolderResult.ResultMessage
                        CopyResultMessages(CreateFolderResult, Result)
                        Logging("SharePoint :: ERROR :: Qualcosa e andato storto nel creare il direttorio di destinazione: " & Result.ResultMessage & vbCrLf & Result.ExceptionMessage, lp_err, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        Exit Do
                    End If
                End If


                ' 7) Verifichiamo se il FILE esiste gia' nella cartella di DESTINAZIONE
                Dim FileInDestinazione As OperationalResult(Of Boolean) = SharePointClient.FileInDriveExist(SharePointDestinationFilePath)
                LogResultMessages(FileInDestinazione)
                ' Unlike the folder check, an error here aborts, because the upload call chosen
                ' below depends on a reliable yes or no.
                If FileInDestinazione.HasError OrElse FileInDestinazione.HasException Then
                    Result.Success = False
                    Result.HasError = True
                    Result.HasException = FileInDestinazione.HasException
                    Result.Exception = FileInDestinazione.Exception
                    Result.ExceptionMessage = FileInDestinazione.ExceptionMessage
                    Result.ResultMessage = "Non siamo riusciti a determinare l'esistenza o meno del file di destinazione: " & FileInDestinazione.ResultMessage
                    CopyResultMessages(FileInDestinazione, Result)
                    Logging("SharePoint :: ERROR :: " & Result.ResultMessage & vbCrLf & Result.ExceptionMessage, lp_err, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Do
                End If

                ' Result True means the destination file is already present in the drive.
                If FileInDestinazione.Result Then
                    Logging("SharePoint :: Il file di destinazione esiste, ne creo una nuova versione: " & SharePointDestinationFilePath, lp_dom, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    ' When the file exists, the setting decides the third UploadFileToFolder
                    ' argument, and the two values are inverted. With
                    ' SharePoint_NewVersionIfExists True, False is passed, the same value used for
                    ' a new file; with it False, True is passed.
                    If SharePoint_NewVersionIfExists Then
                        Result = SharePointClient.UploadFileToFolder(LocalFilePath, SharePointDestinationFilePath, False, Nothing)
                    Else
                        Result = SharePointClient.UploadFileToFolder(LocalFilePath, SharePointDestinationFilePath, True, Nothing)
                    End If

                Else
                    ' The file is not in the destination yet, so it is uploaded with False as the
                    ' third argument.
                    Logging("SharePoint :: Creando il net di un file esistente in SharePoint: " & SharePointDestinationFilePath, lp_dom, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Result = SharePointClient.UploadFileToFolder(LocalFilePath, SharePointDestinationFilePath, False, Nothing)
                End If

                ' Result is now the upload's own object. Its messages are logged, and success
                ' requires Success True with neither error flag set.
                LogResultMessages(Result)
                If Result.Success AndAlso Not Result.HasError AndAlso Not Result.HasException Then
                    Logging("SharePoint :: File Inviato con successo: " & Result.Result, lp_dom, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Else
                    Logging("SharePoint :: ERROR :: Process interrotto a causa dell'errore ricevuto: " & Result.ResultMessage & vbCrLf & Result.ExceptionMessage, lp_err, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' On a failed upload the client's result is returned as is, with the client's
                    ' own message.
                    Exit Do
                End If

                ' The success path must also leave the block; without this Exit Do the loop would
                ' repeat every check and upload the file again.
                Exit Do

            Loop
            ' Drops the client reference. This is reached only when no exception was thrown.
            SharePointClient = Nothing

        Catch ex As Exception
            ' Any exception thrown by the steps becomes a failed result. Exception keeps the
            ' object, ExceptionMessage keeps the full text with stack trace from ex.ToString, and
            ' ResultMessage keeps the short message.
            Result.Success = False
            Result.HasError = True
            Result.HasException = True
            Result.Exception = ex
            Result.ExceptionMessage = ex.ToString
            Result.ResultMessage = ex.Message
            Logging("SharePoint :: ERROR :: Eccezione in Move2SharePointFromFile: " & ex.ToString, lp_err, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        ' Single return point for the success path, every early Exit Do and the exception path.
        Return Result

    End Function


    ''' <summary>
    ''' Writes every entry of a sub-result's ResultMessages to the log at the lp_derr level, and
    ''' does nothing when the result or its list is Nothing. Being generic over T, it serves the
    ''' String, Boolean and folder results alike. GetCurrentMethod here logs the name of this
    ''' helper, not the caller's.
    ''' </summary>
    Private Sub LogResultMessages(Of T)(ByVal Messaggi As OperationalResult(Of T))
        If Not Messaggi Is Nothing Then
            If Not Messaggi.ResultMessages Is Nothing Then
                For Each txt As String In Messaggi.ResultMessages
                    Logging(txt, lp_derr, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends the source result's messages, in order, after any entries already in the
    ''' destination; it does not remove duplicates, so calling it twice copies them twice. S and O
    ''' are independent, so a Boolean result's messages can be added to a String result. A Nothing
    ''' source is a no-op, but DestinationOR must not be Nothing because its list is used without a
    ''' check.
    ''' </summary>
    Private Sub CopyResultMessages(Of S, O)(ByVal Messaggi As OperationalResult(Of S), ByVal DestinationOR As OperationalResult(Of O))
        If Not Messaggi Is Nothing Then
            If Not Messaggi.ResultMessages Is Nothing Then
                ' The destination list is created only when there is something to copy, so a
                ' result with no messages keeps ResultMessages as Nothing.
                If DestinationOR.ResultMessages Is Nothing Then DestinationOR.ResultMessages = New List(Of String)
                For Each txt As String In Messaggi.ResultMessages
                    DestinationOR.ResultMessages.Add(txt)
                Next
            End If
        End If
    End Sub
End Class
