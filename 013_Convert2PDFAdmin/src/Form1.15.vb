' Controls the Convert2PDF Windows service and fills the room, document type and metadata controls
' from the IPA API. ServiceStart and ServiceStop block until the service reaches the target state,
' and ServiceStart then reads ServiceStatus before it confirms. The three event handlers each
' authenticate the shared _ipaApi with username and password before querying. They also merge in
' the user variables from ddlFileNameVariables and the chatGptVars list. Messages are picked by
' Anzeigesprache, which is compared only with "Deutsch" and "English".
Imports ipa_api.sellenex.ipadbconnect.objects
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Does nothing, with no message, when the root folder in txbRootfolder does not exist. Pass
    ''' False to start the service without the confirmation box.
    ''' </summary>
    Public Sub ServiceStart(Optional message As Boolean = True)
        Try

            If IO.Directory.Exists(txbRootfolder.Text) Then
                'Convert2PDF Überwachungsvorgang
                Dim objService As New ServiceProcess.ServiceController("Convert2PDF")

                'Dienst starten
                objService.Start()

                'Warten bis der Dienst ausgeführt wird
                objService.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running)

                ' WaitForStatus has already returned, so this second status query normally reads
                ' "Running", the enum name returned by ServiceStatus.
                If message = True AndAlso ServiceStatus() = "Running" Then
                    Select Case Anzeigesprache
                        Case "Deutsch"
                            MsgBox("Der Dienst wurde gestartet", MsgBoxStyle.OkOnly)
                        Case "English"
                            MsgBox("The Service was started", MsgBoxStyle.OkOnly)
                    End Select
                End If
            End If

        Catch ex As Exception
            ' Any Anzeigesprache other than the two cases skips the localized box, but the
            ' exception text below is still shown.
            Select Case Anzeigesprache
                Case "Deutsch"
                    MsgBox("Das Verzeichnis für die Datei-Überwachung steht nicht zur Verfügung!")
                Case "English"
                    MsgBox("DISPLAY ERROR - " & vbNewLine & "Error!")
            End Select
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub ServiceStop()
        Try
            Dim objService As New ServiceProcess.ServiceController("Convert2PDF")

            ' Stop and the wait that follows can throw, for example if the service is not running;
            ' the handler below catches this.
            objService.Stop()

            objService.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped)

        Catch ex As Exception
            Select Case Anzeigesprache
                Case "Deutsch"
                    MsgBox("Der Dienst wurde gestoppt")
                Case "English"
                    MsgBox("The Service was stopped")
            End Select
        End Try
    End Sub

    ''' <summary>
    ''' Uses a new controller on each call and returns the ServiceControllerStatus name as a string,
    ''' such as "Running" or "Stopped".
    ''' </summary>
    Public Function ServiceStatus()
        Dim objService As New ServiceProcess.ServiceController("Convert2PDF")
        Return objService.Status.ToString
    End Function

    ''' <summary>
    ''' Runs each time the dropdown gets focus, so the list is rebuilt from the server every time.
    ''' </summary>
    Private Sub LoadDocStoreRooms(sender As Object, e As EventArgs) Handles ddlDocStoreRoom.Enter
        Try
            If _ipaApi.Authenticate(username, password) Then
                ' The list is cleared only after authentication succeeds, so a failed login leaves
                ' the previous entries in place.
                ddlDocStoreRoom.Items.Clear()

                ' Makes one GetRoomInfo call per room id and shows only the room name.
                For Each roomid As Integer In _ipaApi.GetAllRoomsOfAccount
                    Dim room As ipa_api.sellenex.ipadbconnect.objects.RoomObject = _ipaApi.GetRoomInfo(roomid)

                    ddlDocStoreRoom.Items.Add(room.roomname)
                Next

                ' Items are late-bound; a variable is offered when either of its selected_room or
                ' selected_doctype checks returns true.
                For Each meta In ddlFileNameVariables.Items
                    If meta.selected_room("room") Or meta.selected_doctype("doctype") Then
                        ddlDocStoreRoom.Items.Add(meta)
                    End If
                Next

                If chbChatGtpRecognizeDoctype.Checked Then
                    If Not ddlDocStoreRoom.Items.Contains("Doctype") Then
                        ddlDocStoreRoom.Items.Add("Doctype")
                    End If
                End If

            Else
                MsgBox("Fehler bei der IPA-Authentifizierung. Überprüfen Sie Ihre Zugangsdaten.")
                ' Returning here also skips the chatGptVars entries below.
                Return
            End If

            ' The Contains check keeps a system variable that is already listed from appearing
            ' twice.
            For Each var In chatGptVars
                If Not ddlDocStoreRoom.Items.Contains(var) Then
                    ddlDocStoreRoom.Items.Add(var)
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors LoadDocStoreRooms, but lists document type names and offers "Room" instead of
    ''' "Doctype" when recognition is enabled.
    ''' </summary>
    Private Sub LoadDocStoreDoctypes(sender As Object, e As EventArgs) Handles ddlDocStoreDoctype.Enter
        Try
            If _ipaApi.Authenticate(username, password) Then
                ddlDocStoreDoctype.Items.Clear()

                For Each doctype As ipa_api.sellenex.ipadbconnect.objects.DocTypeObject In _ipaApi.GetDocTypes
                    ddlDocStoreDoctype.Items.Add(doctype.Name)
                Next

                For Each meta In ddlFileNameVariables.Items
                    If meta.selected_room("room") Or meta.selected_doctype("doctype") Then
                        ddlDocStoreDoctype.Items.Add(meta)
                    End If
                Next

                If chbChatGtpRecognizeDoctype.Checked Then
                    If Not ddlDocStoreDoctype.Items.Contains("Room") Then
                        ddlDocStoreDoctype.Items.Add("Room")
                    End If
                End If
            Else
                MsgBox("Fehler bei der IPA-Authentifizierung. Überprüfen Sie Ihre Zugangsdaten.")
                Return
            End If

            'System Variables
            For Each var In chatGptVars
                If Not ddlDocStoreDoctype.Items.Contains(var) Then
                    ddlDocStoreDoctype.Items.Add(var)
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' sender is the doctype dropdown, and its Text is read late-bound as the chosen document type
    ''' name.
    ''' </summary>
    Private Sub LoadIpaMetadata(sender As Object, e As EventArgs) Handles ddlDocStoreDoctype.SelectionChangeCommitted
        Try

            If Not String.IsNullOrEmpty(sender.Text) Then
                ddlIPAMetadataSelector.Visible = True
                txbIPAMetadataSelector.Visible = True
                ' The selector is rebuilt before authentication, so it is filled even if the IPA
                ' login then fails.
                ddlIPAMetadataSelector.Items.Clear()
                'User Variables 
                For Each meta In ddlFileNameVariables.Items
                    ddlIPAMetadataSelector.Items.Add(meta)
                Next

                If chbChatGtpRecognizeDoctype.Checked Then
                    If Not ddlIPAMetadataSelector.Items.Contains("Doctype") Then
                        ddlIPAMetadataSelector.Items.Add("Doctype")
                    End If
                End If

                'System Variables
                For Each var In chatGptVars
                    If Not ddlIPAMetadataSelector.Items.Contains(var) Then
                        ddlIPAMetadataSelector.Items.Add(var)
                    End If
                Next

                If _ipaApi.Authenticate(username, password) Then
                    ' Removes the rows of the previously chosen document type before building the
                    ' new ones.
                    pnlIpaMetadata.Controls.Clear()
                    Dim doctypeList As List(Of ipa_api.sellenex.ipadbconnect.objects.DocTypeObject) = _ipaApi.GetDocTypes()

                    Dim y As Integer = 0

                    For Each doctype As ipa_api.sellenex.ipadbconnect.objects.DocTypeObject In doctypeList
                        ' Every document type whose name matches gets its rows added, and each one
                        ' continues the same y sequence.
                        If doctype.Name = sender.Text Then
                            Dim metaList = _ipaApi.GetAllMetadataFromDoctype(doctype.ID)
                            For Each meta In CType(metaList.ResultObjectList, List(Of Object))
                                Dim metadataFilter As RegexTextFilter
                                metadataFilter = New RegexTextFilter(metadataFilter)
                                Dim res1 As New Label
                                With res1
                                    .Name = "lbl_" & meta.Metadataname
                                    .AutoSize = True
                                    .Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
                                    .TextAlign = ContentAlignment.MiddleLeft
                                End With
                                ' Converts the numeric Datatype to the Datentyp enum; ToString
                                ' then gives the member name, or the number if no member matches.
                                Dim datatype As DocTypeMetadataObject.Datentyp = CInt(meta.Datatype)
                                res1.Text = meta.Metadataname
                                res1.Top = y
                                Me.pnlIpaMetadata.Controls.Add(res1)

                                Dim res2 As New Label
                                With res2
                                    .AutoSize = True
                                    .Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
                                    .TextAlign = ContentAlignment.MiddleLeft
                                End With
                                res2.Text = meta.Fieldname & "---" & datatype.ToString & ")"

                                ' Each row places the metadata name at x 0, field name and type at
                                ' x 25, and a 250-wide text box at x 350.
                                res2.Left = 25
                                res2.Top = y
                                Me.pnlIpaMetadata.Controls.Add(res2)

                                metadataFilter.TargetTextBox = New TextBox
                                With metadataFilter.TargetTextBox
                                    .Name = "tb_" & meta.Metadataname
                                    .Width = 250
                                    .Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
                                    .Text = ""
                                    .Left = 350
                                    .Top = y
                                End With
                                Me.pnlIpaMetadata.Controls.Add(metadataFilter.TargetTextBox)

                                ' Each text box gets its own filter instance, and that instance's
                                ' RemoveInvalidCharacters runs on every text change.
                                AddHandler metadataFilter.TargetTextBox.TextChanged, AddressOf metadataFilter.RemoveInvalidCharacters


                                ' Rows sit 20 pixels apart, so the third metadata entry is placed
                                ' at y = 40.
                                y = y + 20
                            Next
                        End If

                    Next


                Else
                    MsgBox("Fehler bei der IPA-Authentifizierung. Überprüfen Sie Ihre Zugangsdaten.")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
