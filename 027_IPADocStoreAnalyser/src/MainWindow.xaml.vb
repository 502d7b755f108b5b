' Logs a user in against the document store service, then loads the document list on a background
' worker into the shared view model GlobalValues.IPA_Docs.docs and binds it to treeGridDocs.
' Tapping a row downloads that document's thumbnail to a temp file and spells out its
' six-character status string in labels; the temp files are deleted when the window closes. The
' restore, delete and reset buttons rewrite the status of every selected document and then restart
' the same worker so the grid is reloaded. The filter buttons log in again and replace
' ListOfDocuments with a filtered copy of the loaded list.
Imports Syncfusion.Windows
Imports Syncfusion.Windows.Controls
Imports Syncfusion.Windows.Controls.RichTextBoxAdv
Imports Syncfusion.Windows.Controls.Notification
Imports System.ComponentModel
Imports System.IO
Imports System.Api
Imports Syncfusion.UI.Xaml.Grid
Imports System.Data
Imports Microsoft.Win32


Public Class MainWindow
    ''' <summary>
    ''' Used here only to check the login; document calls go through IpaDbService.SharedApiClient
    ''' instead.
    ''' </summary>
    Private _ipa As IpaDbService
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on DoWork and RunWorkerCompleted bind to it;
    ''' every button that changes data reuses this one worker to reload the list.
    ''' </summary>
    Private WithEvents bgwIpaDocs As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Paths of thumbnail temp files written by CellTapped, kept so MetroWindow_Closing can delete
    ''' them.
    ''' </summary>
    Dim DeleteFileList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' One indicator instance, re-added to gridBusyIndicator on each successful login.
    ''' </summary>
    Dim busyIndicator As SfBusyIndicator = New SfBusyIndicator


#Region "MainWindow"

    Public Sub New()
        InitializeComponent()

        ' GetValue returns Nothing when the key is missing, so CStr yields Nothing for the IP, and
        ' CInt(Nothing) or the 0 default yields 0 for the port.
        Dim DB_IP As String = CStr(My.Computer.Registry.GetValue(GlobalValues.RegKey, GlobalValues.RegKeyDB_IP, Nothing))
        Dim DB_Port As Integer = CInt(My.Computer.Registry.GetValue(GlobalValues.RegKey, GlobalValues.RegKeyDB_Port, 0))

        GlobalValues.DB_IP = DB_IP
        GlobalValues.DB_Port = DB_Port

        ' Comparing an Integer to Nothing tests for 0. If either value is missing, both are
        ' replaced: a stored IP with port 0 still falls back to DB_IP_Def as well as DB_Port_Def.
        If GlobalValues.DB_IP Is Nothing Or GlobalValues.DB_Port = Nothing Then
            GlobalValues.DB_IP = GlobalValues.DB_IP_Def
            GlobalValues.DB_Port = GlobalValues.DB_Port_Def
        End If

        _ipa = New IpaDbService
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            txbUsername.Focus()

        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, GlobalValues.ErrMsgLoadedEvent, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As RoutedEventArgs) Handles btnLogin.Click
        Try
            ' Runs again with the current textbox contents when FilterResults calls this handler
            ' with Nothing arguments.
            If _ipa.Login(txbUsername.Text, txbUserPassword.Password).Success Then

                txbUsername.Background = Brushes.Green
                txbUserPassword.Background = Brushes.Green

                ' The filter controls stay hidden until a login succeeds, so FilterResults cannot
                ' be reached before then.
                btnShowDeletedDocs.Visibility = Visibility.Visible
                btnShowEndOfLiveDocs.Visibility = Visibility.Visible
                btnShowSpecificStatusDocs.Visibility = Visibility.Visible
                txbDocStatusIL.Visibility = Visibility.Visible
                btnShowByFilename.Visibility = Visibility.Visible
                txbDocOriginalNameIL.Visibility = Visibility.Visible


                busyIndicator.Header = GlobalValues.LoadData
                busyIndicator.AnimationType = AnimationTypes.Zoom
                ' Clear comes before Add because a WPF element that is already a child of the
                ' panel cannot be added a second time.
                gridBusyIndicator.Children.Clear()
                gridBusyIndicator.Children.Add(busyIndicator)
                gridBusyIndicator.Visibility = Visibility.Visible

                ' If a load is already running, no second one starts; the indicator stays visible
                ' and is hidden when the running load completes.
                If Not bgwIpaDocs.IsBusy Then
                    bgwIpaDocs.RunWorkerAsync()
                End If
            Else
                txbUsername.Background = Brushes.Transparent
                txbUserPassword.Background = Brushes.Transparent
                MsgBox("Login invalid.")
                Exit Sub
            End If

        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, GlobalValues.ErrMsgLogin, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub bgwIpaDocs_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwIpaDocs.DoWork
        Try
            ' The view model is built only when the user is logged in, and it is built on the
            ' worker thread so the window stays responsive while the documents load.
            If GlobalValues.userLoggedIn Then
                GlobalValues.IPA_Docs.docs = New Documents_ViewModel(IpaDbService.SharedApiClient, "")
            End If
        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, "Docs - 1", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub bgwIpaDocs_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwIpaDocs.RunWorkerCompleted
        Try
            ' BackgroundWorker raises this event on the thread that started it, here the UI
            ' thread, so the controls can be touched directly.
            gridBusyIndicator.Visibility = Visibility.Collapsed
            treeGridDocs.DataContext = GlobalValues.IPA_Docs.docs

        Catch ex As Exception
            MessageBox.Show("bgwIpaDocs.ProgressChanged - " + ex.Message, "Body Proc", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


#End Region

    Private Sub treeGridDocs_CellTapped(sender As Object, e As GridCellTappedEventArgs) Handles treeGridDocs.CellTapped
        Try
            ' Only a left click loads a thumbnail and decodes the status.
            If Not (e.ChangedButton = MouseButton.Left) Then
                Exit Sub
            End If
            ' Only the first selected row is used; with no selection the index throws and the
            ' catch below shows the message.
            Dim selectedRows As List(Of GridRowInfo) = treeGridDocs.SelectionController.SelectedRows
            Dim docName As Object = selectedRows(0).RowData.DocName
            Dim docID As Object = selectedRows(0).RowData.DocID
            Dim docStatus As String = selectedRows(0).RowData.status

            Dim temp = Guid.NewGuid()
            ' A new GUID gives each download its own file name, e.g. "<guid>.jpg". GetTempPath
            ' ends with a separator, so plain concatenation builds a valid path.
            Dim tempFilename = Path.ChangeExtension(temp.ToString, ".jpg")
            Dim tempFilePath = Path.GetTempPath + tempFilename

            IpaDbService.SharedApiClient.GetThumbnailFromCloudDocStore(CInt(docID), tempFilePath)
            ' No image is shown when the download produced no file; the status labels are still
            ' filled.
            If File.Exists(tempFilePath) Then
                DeleteFileList.Add(tempFilePath)
                Dim image As BitmapImage = New BitmapImage
                image.BeginInit()
                ' OnLoad reads the whole file during EndInit and releases it, so the file can be
                ' deleted on close while the image is still displayed.
                image.CacheOption = BitmapCacheOption.OnLoad
                image.UriSource = New Uri(tempFilePath, UriKind.Absolute)
                image.EndInit()
                img.Source = image

            End If

            ' Each of the first six characters is decoded by its own Select Case. A digit with no
            ' matching Case leaves that label empty, and a status shorter than six characters
            ' throws, so the labels already set keep their new text and stpStatus is not shown.
            Dim docStatusChar() As Char = docStatus.ToCharArray

            Dim c1 As String = ""
            ' Worked example: status "112221" gives "Data available", "has values in full_text",
            ' "metadata test unknown", "Doctype known", "Template not attached" and "Metadata not
            ' attached".
            Select Case docStatusChar(0)
                Case "1"c
                    c1 = "Data available for this doc"
                Case "8"c
                    c1 = "Data NOT available for this doc"
                Case "9"c
                    c1 = "CTDS Blocked the retrieval of data for this doc. Reason unknown."
            End Select
            lblStatus.Content = c1

            Dim c2 As String = ""
            Select Case docStatusChar(1)
                Case "0"c
                    c2 = "DB_DOC has no values in full_text field."
                Case "1"c
                    c2 = "DB_DOC has values in full_text field."
                Case "2"c
                    c2 = "DB_DOC full_text test unknown."
            End Select
            lblFulltext.Content = c2

            Dim c3 As String = ""
            Select Case docStatusChar(2)
                Case "0"c
                    c3 = "DB_DOC has no values in document header fields."
                Case "1"c
                    c3 = "DB_DOC has values in document header fields."
                Case "2"c
                    c3 = "DB_DOC metadata test unknown."
            End Select
            lblHeadertext.Content = c3

            Dim c4 As String = ""
            Select Case docStatusChar(3)
                Case "0"c
                    c4 = "Doctype unknown."
                Case "2"c
                    c4 = "Doctype known."
            End Select
            lblDoctype.Content = c4

            Dim c5 As String = ""
            Select Case docStatusChar(4)
                Case "0"c
                    c5 = "Template not attached, no template available."
                Case "1"c
                    c5 = "Template available to doc."
                Case "2"c
                    c5 = "Template not attached."
                Case "3"c
                    c5 = "Templated unknwon."
                Case "9"c
                    c5 = "Template available but not attached."
            End Select
            lblTemplate.Content = c5

            Dim c6 As String = ""
            Select Case docStatusChar(5)
                Case "0"c
                    c6 = "Template not attached, no template available."
                Case "1"c
                    c6 = "Metadata not attached.  No added data available."
                Case "5"c
                    c6 = "Metadata test unknown."
                Case "9"c
                    c6 = "Metadata available but not attached."
            End Select
            lblMetadata.Content = c6

            stpStatus.Visibility = Visibility.Visible

        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, "Docs - 2", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub MetroWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' The first file that fails to delete ends the loop through the catch, and the rest
            ' stay on disk; closing is not cancelled either way.
            For Each deleteFilename In DeleteFileList
                If File.Exists(deleteFilename) Then
                    File.Delete(deleteFilename)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, "Close - 1", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub btnSelectAll_Click(sender As Object, e As RoutedEventArgs) Handles btnSelectAll.Click
        Try
            treeGridDocs.SelectAll(True)

        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, GlobalValues.ErrMsgSelectAll, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub btnDeselectAll_Click(sender As Object, e As RoutedEventArgs) Handles btnDeselectAll.Click
        Try
            treeGridDocs.SelectedItems.Clear()

        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, GlobalValues.ErrMsgDeselectAll, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub btnResetStatus_Click(sender As Object, e As RoutedEventArgs) Handles btnResetStatus.Click
        Try
            ' With nothing selected, every status-changing handler returns before asking for
            ' confirmation.
            Dim numberOfDocs = treeGridDocs.SelectedItems.Count
            Dim r As MessageBoxResult
            Dim ok As Boolean = True

            If numberOfDocs = 0 Then
                Exit Sub
            End If

            r = MessageBox.Show(GlobalValues.RestoreDeleteMsgPart1 + numberOfDocs.ToString + " docs?", GlobalValues.RestoreStatusMsgCaption, MessageBoxButton.YesNo, MessageBoxImage.Question)

            If r = MessageBoxResult.Yes Then
                ' Each selected document's status is set to an empty string. ok turns False if any
                ' call reports failure, but the loop still goes on to the remaining documents.
                For Each selectedDoc In treeGridDocs.SelectedItems
                    If Not IpaDbService.SharedApiClient.SetDocStatusByDocId(selectedDoc.DocID, "").Success Then
                        ok = False
                    End If

                Next
                ' Restarts the load so the grid shows the changed statuses; if a load is already
                ' running, none is started.
                If Not bgwIpaDocs.IsBusy Then
                    bgwIpaDocs.RunWorkerAsync()
                End If

                MessageBox.Show(GlobalValues.RestoreMsgResult1 + ok.ToString, GlobalValues.RestoreMsgCaption, MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, GlobalValues.ErrMsgRestoreAllToNone, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnRestore_Click(sender As Object, e As RoutedEventArgs) Handles btnRestore.Click
        Try
            Dim numberOfDocs = treeGridDocs.SelectedItems.Count
            Dim r As MessageBoxResult
            Dim ok As Boolean = True

            If numberOfDocs = 0 Then
                Exit Sub
            End If

            r = MessageBox.Show(GlobalValues.RestoreMsgPart1 + numberOfDocs.ToString + GlobalValues.RestoreMsgPart2, GlobalValues.RestoreMsgCaption, MessageBoxButton.YesNo, MessageBoxImage.Question)

            If r = MessageBoxResult.Yes Then
                For Each selectedDoc In treeGridDocs.SelectedItems
                    ' Keeps characters 2 to 6 and replaces only the first: status "912221" becomes
                    ' RestoreStatus followed by "12221". An empty status, as left by the reset
                    ' button, makes Substring(1) throw, and the catch then skips the rest of the
                    ' selection and the reload.
                    Dim changeToDocStatus = GlobalValues.RestoreStatus & selectedDoc.status.ToString.Substring(1)
                    If Not IpaDbService.SharedApiClient.SetDocStatusByDocId(selectedDoc.DocID, changeToDocStatus).Success Then
                        ok = False
                    End If

                Next
                If Not bgwIpaDocs.IsBusy Then
                    bgwIpaDocs.RunWorkerAsync()
                End If

                MessageBox.Show(GlobalValues.RestoreMsgResult1 + ok.ToString, GlobalValues.RestoreMsgCaption, MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, GlobalValues.ErrMsgRestore, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnDelete.Click
        Try
            Dim numberOfDocs = treeGridDocs.SelectedItems.Count
            Dim r As MessageBoxResult
            Dim ok As Boolean = True

            If numberOfDocs = 0 Then
                Exit Sub
            End If

            r = MessageBox.Show(GlobalValues.DeleteMsgPart1 + numberOfDocs.ToString + GlobalValues.DeleteMsgPart2, GlobalValues.DeleteMsgCaption, MessageBoxButton.YesNo, MessageBoxImage.Warning)

            If r = MessageBoxResult.Yes Then
                For Each selectedDoc In treeGridDocs.SelectedItems
                    ' Same rewrite as in restore, but with DeleteStatus as the first character, so
                    ' the other five status positions are kept.
                    Dim changeToDocStatus = GlobalValues.DeleteStatus & selectedDoc.status.ToString.Substring(1)
                    If Not IpaDbService.SharedApiClient.SetDocStatusByDocId(selectedDoc.DocID, changeToDocStatus).Success Then
                        ok = False
                    End If

                Next
                If Not bgwIpaDocs.IsBusy Then
                    bgwIpaDocs.RunWorkerAsync()
                End If

                MessageBox.Show(GlobalValues.DeleteMsgResult1 + ok.ToString, GlobalValues.DeleteMsgCaption, MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            MessageBox.Show(GlobalValues.ErrorMsgCaption + ex.Message, GlobalValues.ErrMsgDelete, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' One handler for all four filter buttons; the branch is picked by the sender's Name, so
    ''' renaming a button in XAML breaks its branch.
    ''' </summary>
    Private Sub FilterResults(sender As Object, e As RoutedEventArgs) Handles btnShowDeletedDocs.Click, btnShowEndOfLiveDocs.Click,
        btnShowSpecificStatusDocs.Click, btnShowByFilename.Click
        Try
            ' Nothing can be filtered until a load has produced the view model.
            If IsNothing(GlobalValues.IPA_Docs.docs) Then
                Exit Sub
            End If
            treeGridDocs.DataContext = Nothing

            ' Logs in again and starts a background reload if the worker is idle. The reload runs
            ' asynchronously, so the filtering below works on the list already in memory, and the
            ' finished reload later binds the grid to the newly built view model.
            btnLogin_Click(Nothing, Nothing)

            ' The filter methods get a separate copy of the list, apart from the ListOfDocuments
            ' property they are about to replace.
            Dim docs As New List(Of docdetails)(GlobalValues.IPA_Docs.docs.ListOfDocuments)

            If sender.Name = "btnShowDeletedDocs" Then
                GlobalValues.IPA_Docs.docs.ListOfDocuments = GlobalValues.IPA_Docs.docs.DeletedDocs(docs)
            Else
                If sender.Name = "btnShowSpecificStatusDocs" Then
                    If Not String.IsNullOrEmpty(txbDocStatus.Text) Then
                        ' Answering No leaves ListOfDocuments unchanged, and the full list is
                        ' bound again below.
                        If MessageBox.Show(GlobalValues.SpecificStatusMsgChangeDispaly, GlobalValues.SpecificStatusMsgCaption, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                            GlobalValues.IPA_Docs.docs.ListOfDocuments = GlobalValues.IPA_Docs.docs.SpecificStatusDocs(docs, txbDocStatus.Text)
                        End If
                    Else
                        ' An empty input ends the handler with the grid's DataContext still
                        ' cleared.
                        MsgBox(GlobalValues.SpecificStatusMsgNoInputText)
                        Exit Sub
                    End If
                Else
                    If sender.Name = "btnShowByFilename" Then
                        If Not String.IsNullOrEmpty(txbDocOriginalname.Text) Then
                            If MessageBox.Show(GlobalValues.SpecificStatusMsgChangeDispaly, GlobalValues.SpecificStatusMsgCaption, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                GlobalValues.IPA_Docs.docs.ListOfDocuments = GlobalValues.IPA_Docs.docs.SpecificFilename(docs, txbDocOriginalname.Text)
                            End If
                        Else
                            MsgBox(GlobalValues.SpecificFilenameMsgNoInputText)
                            Exit Sub
                        End If
                    Else
                        If sender.Name = "btnShowEndOfLiveDocs" Then
                            GlobalValues.IPA_Docs.docs.ListOfDocuments = GlobalValues.IPA_Docs.docs.EndOfLiveDocs(docs)
                        End If
                    End If
                End If
            End If

            ' An empty result leaves the grid unbound, and ListOfDocuments stays empty until a
            ' reload builds a new view model.
            If GlobalValues.IPA_Docs.docs.ListOfDocuments.Count = 0 Then
                Exit Sub
            Else
                treeGridDocs.DataContext = GlobalValues.IPA_Docs.docs

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
