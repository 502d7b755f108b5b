' Event handlers of the admin form that fill the document-store dropdowns (box, view object,
' dataset, Akte) from the API, remember the chosen view object's ID, keep the watched-folder list
' of the selected configuration in step with the API, and switch which settings panel and marker
' bar is visible. Each dropdown refill logs in again, clears the list, adds an empty entry and the
' names from the API, then appends the ChatGPT placeholders. Datasets depend on selectedObjectID,
' which SelectMatchingViewObject sets when an object is picked, so an object must be chosen before
' datasets can be listed.
Imports pelvozo.logging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    '
    ' ddlDocStoreBox.Enter wird kurz vor der Dropdownproduktion gefeuert, 
    ' daher wird die Liste der Ablage repopuliert
    '
    Private Sub LoadDocStoreBoxes(c As Object, e As EventArgs) Handles ddlDocStoreBox.Enter

        ' Any API or late-binding error lands in the message box, and the list may be left partly
        ' filled.
        Try
            ' A failed login exits before Clear, so the dropdown keeps whatever items it already
            ' had.
            If Not _ipaApi.Authenticate(username, password) Then
                MsgBox(Anmeldungfehlgeschlagen)
                Exit Sub
            End If

            ddlDocStoreBox.Items.Clear()
            ' The empty first entry lets the user pick no value.
            ddlDocStoreBox.Items.Add("")

            ' Only IDs come back, and each box needs its own GetBoxInfo call, so an account with 3
            ' boxes costs 4 API calls every time the dropdown is entered.
            Dim lstBoxes As List(Of Integer) = _ipaApi.GetAllBoxesOfAccount()

            For Each boxid As Integer In lstBoxes
                Dim bx As ipa_api.sellenex.ipadbconnect.objects.BoxObject = _ipaApi.GetBoxInfo(boxid)
                ' Only the box name is stored; the ID is not kept in the list.
                ddlDocStoreBox.Items.Add(bx.boxname)
            Next

            ' The items are Object, so key() is resolved late at run time, and Or evaluates both
            ' checks. Matching entries are added as the objects themselves, not as strings.
            For Each ve As Object In ddlFileNameVariables.Items
                If ve.key("BOXNAME") Or ve.key("BOXNUMMER") Then
                    ddlDocStoreBox.Items.Add(ve)
                End If
            Next

            ' Falls ChatGPT genutzt wird, die Anzeige anpassen
            If chbChatGtpRecognizeDoctype.Checked Then
                ' The Contains check matters only if the API already returned a name equal to the
                ' placeholder, since the list was just cleared.
                If Not ddlDocStoreBox.Items.Contains(ChatGPTAblage) Then ddlDocStoreBox.Items.Add(ChatGPTAblage)
            End If

            ' These variables are added whether the ChatGPT checkbox is ticked or not.
            For Each x As String In chatGptVars
                If Not ddlDocStoreBox.Items.Contains(x) Then ddlDocStoreBox.Items.Add(x)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    '
    ' Analog dazu dropdownEnter für ddlDocStoreObject
    '
    Private Sub LoadDocStoreObjects(c As Object, e As EventArgs) Handles ddlDocStoreObject.Enter

        Try
            If Not _ipaApi.Authenticate(username, password) Then
                MsgBox(Anmeldungfehlgeschlagen)
                Exit Sub
            End If

            ddlDocStoreObject.Items.Clear()
            ddlDocStoreObject.Items.Add("")

            ' The result items are read through late binding, so each must expose a name member at
            ' run time.
            Dim result As OperationalResult(Of String) = _ipaApi.GetAllViewObjectsOfAccount()
            Dim lstObjects As List(Of Object) = result.ResultObjectList

            For Each lstObject As Object In lstObjects
                ddlDocStoreObject.Items.Add(lstObject.name)
            Next

            ' Falls ChatGPT genutzt wird, die Anzeige anpassen
            If chbChatGtpRecognizeDoctype.Checked Then
                If Not ddlDocStoreObject.Items.Contains(ChatGPTObject) Then ddlDocStoreObject.Items.Add(ChatGPTObject)
            End If

            For Each x As String In chatGptVars
                If Not ddlDocStoreObject.Items.Contains(x) Then ddlDocStoreObject.Items.Add(x)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    '
    ' zur ausgewählten Objektbezeichnung die interne Nummer ermitteln und in selectedObject abspeichern
    '
    Private Sub SelectMatchingViewObject(c As Object, e As EventArgs) Handles ddlDocStoreObject.SelectedValueChanged
        Try
            ' The sender is read late-bound, so SelectedItem is taken from whichever control
            ' raised the event.
            Dim selVal As Object = c.SelectedItem

            ' When the selection is cleared, selectedObjectID keeps its previous value.
            If selVal Is Nothing Then Exit Sub

            ' The full object list is fetched again without logging in first, so this relies on
            ' the session from the earlier Enter handler.
            Dim oV As OperationalResult(Of String) = _ipaApi.GetAllViewObjectsOfAccount()
            Dim lstObject As List(Of Object) = oV.ResultObjectList
            For Each lo As Object In lstObject
                ' The first name match wins. Picking the empty entry or a ChatGPT placeholder
                ' matches nothing, so selectedObjectID stays unchanged and later dataset lists
                ' still use the old object.
                If lo.name = selVal Then
                    selectedObjectID = lo.viewOID
                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    '
    ' analog den Datasets ermitteln
    '
    Private Sub LoadDocStoreDatasets(c As Object, e As EventArgs) Handles ddlDocStoreDataset.Enter
        Try
            ' -1 means no object has been matched yet, so the dataset list is left untouched.
            If selectedObjectID = -1 Then Exit Sub

            If Not _ipaApi.Authenticate(username, password) Then
                MsgBox(Anmeldungfehlgeschlagen)
                Exit Sub
            End If

            ddlDocStoreDataset.Items.Clear()
            ddlDocStoreDataset.Items.Add("")

            ' The datasets are read for the object whose name was last matched, not for the text
            ' currently shown in the object dropdown.
            Dim result As OperationalResult(Of String) = _ipaApi.GetAllViewDatasetsOfViewObject(selectedObjectID)
            Dim lstDatasets As List(Of Object) = result.ResultObjectList

            For Each lstDataset As Object In lstDatasets
                ddlDocStoreDataset.Items.Add(lstDataset.name)
            Next

            ' Falls ChatGPT genutzt wird, die Anzeige anpassen
            If chbChatGtpRecognizeDoctype.Checked Then
                If Not ddlDocStoreDataset.Items.Contains(ChatGPTDataset) Then ddlDocStoreDataset.Items.Add(ChatGPTDataset)
            End If

            For Each x As String In chatGptVars
                If Not ddlDocStoreDataset.Items.Contains(x) Then ddlDocStoreDataset.Items.Add(x)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '
    ' analog Akte ermitteln, dabei Sonderbehandlung, wenn als Variable übergeben wird
    '


    Private Sub LoadDocStoreAkten(c As Object, e As EventArgs) Handles ddlDocStoreAkte.Enter
        Try
            If Not _ipaApi.Authenticate(username, password) Then
                MsgBox(Anmeldungfehlgeschlagen)
                Exit Sub
            End If

            ddlDocStoreAkte.Items.Clear()
            ddlDocStoreAkte.Items.Add("")

            ' This follows the same refill pattern as the other dropdowns, using the Akte list
            ' from the API.
            Dim result As OperationalResult(Of String) = _ipaApi.GetAllAkten()
            Dim lstAkten As List(Of Object) = result.ResultObjectList

            For Each lstAkte As Object In lstAkten
                ddlDocStoreAkte.Items.Add(lstAkte.name)
            Next

            ' Falls ChatGPT genutzt wird, die Anzeige anpassen
            If chbChatGtpRecognizeDoctype.Checked Then
                If Not ddlDocStoreAkte.Items.Contains(ChatGPTAkte) Then ddlDocStoreAkte.Items.Add(ChatGPTAkte)
            End If

            For Each x As String In chatGptVars
                If Not ddlDocStoreAkte.Items.Contains(x) Then ddlDocStoreAkte.Items.Add(x)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ' einen neuen Überwachunsordner vorschlagen
    '
    Private Sub BrowseWatchedFolder(c As Object, e As EventArgs) Handles btnSelectWatchedFolder.Click
        Try

            Dim FBD As New FolderBrowserDialog

            FBD.ShowNewFolderButton = True
            ' The dialog result is not checked; a cancelled dialog leaves SelectedPath empty, so
            ' the check below ends the method.
            FBD.ShowDialog()

            If String.IsNullOrWhiteSpace(FBD.SelectedPath) Then Exit Sub

            txbWatchedFolderToAdd.Text = FBD.SelectedPath

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ' einen neuen Überwachunsordner hinzufügen
    '
    Private Sub AddWatchedFolder(c As Object, e As EventArgs) Handles pcbAddWatchedFolder.Click
        Try
            ' Only EN and HU get a message; in other languages the method still stops silently at
            ' the next check.
            If selectedConfiguration.ID = 0 Then
                Select Case Anzeigesprache
                    Case "EN"
                        MsgBox("Select configuration")
                    Case "HU"
                        MsgBox("Válassza a Konfigurációt")
                End Select
            End If

            If String.IsNullOrWhiteSpace(txbWatchedFolderToAdd.Text) OrElse selectedConfiguration.ID = 0 Then Exit Sub

            ' FindItemWithText matches items whose text begins with the entered path, so an
            ' existing entry that starts with the same text also stops the add.
            If Not IsNothing(lstWatchedFolder.FindItemWithText(txbWatchedFolderToAdd.Text)) Then Exit Sub

            ' The list entry is added before the API call, so if the API throws, the folder stays
            ' visible even though it was not stored.
            lstWatchedFolder.Items.Add(txbWatchedFolderToAdd.Text)

            _ipaApi.AddWatchedFoldersAlt(CInt(selectedConfiguration.ID), txbWatchedFolderToAdd.Text)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ' einen neuen Überwachunsordner löschen
    '
    Private Sub RemoveWatchedFolder(c As Object, e As EventArgs) Handles pcbDeleteWatchedFolder.Click

        Try

            If lstWatchedFolder.SelectedItems.Count = 0 Then Exit Sub

            ' The API is called once per selected item, using the text of the item as the folder
            ' key.
            For Each itm As ListViewItem In lstWatchedFolder.SelectedItems
                itm.Remove()
                ' The item's text is still readable after Remove, which is why it is deleted from
                ' the list first and then passed to the API.
                _ipaApi.DeleteWatchedFoldersAlt(CInt(selectedConfiguration.ID), itm.Text)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Each Show method sets every panel and marker bar of its group explicitly, so the result does
    ''' not depend on which panel was shown before. Here the file-agent panel is shown with balken25
    ''' as its marker.
    ''' </summary>
    Private Sub ShowFileAgentPanel(c As Object, e As EventArgs) Handles PictureBox25.Click

        pnlESM.Visible = False
        pnlAusgabeFilesystem.Visible = False
        pnlPrint.Visible = False
        pnlEmail.Visible = False
        pnlMetadaten.Visible = False
        pnlScan2Home.Visible = False
        pnlSAP.Visible = False
        pnlFax.Visible = False
        pnlCloud.Visible = False

        pnlElneLin.Visible = True
        balken25.Visible = True

        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
        Balken13.Visible = False
        balken12.Visible = False
    End Sub

    ''' <summary>
    ''' This shows the cloud panel, with balken22 as its marker, and hides the other output panels
    ''' and bars.
    ''' </summary>
    Private Sub ShowCloudPanel(c As Object, e As EventArgs) Handles PictureBox22.Click

        pnlESM.Visible = False
        pnlAusgabeFilesystem.Visible = False
        pnlPrint.Visible = False
        pnlEmail.Visible = False
        pnlMetadaten.Visible = False
        pnlScan2Home.Visible = False
        pnlSAP.Visible = False
        pnlFax.Visible = False

        pnlCloud.Visible = True
        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = True
        balken19.Visible = False
        balken18.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
        Balken13.Visible = False
        balken12.Visible = False

    End Sub

    ''' <summary>
    ''' This belongs to the second group of settings panels, which has its own marker bars
    ''' (Balken21, Balken20, balken1 to balken8).
    ''' </summary>
    Private Sub ShowDataExchangerPanel(c As Object, e As EventArgs) Handles PictureBox21.Click
        Try
            pnlDataExchanger.Visible = True
            pnlPictureEnhancement.Visible = False
            pnlOtherSettings.Visible = False
            ' BringToFront changes only the z-order of the hidden panel. It has no visible effect
            ' until that panel is shown again.
            pnlOtherSettings.BringToFront()
            pnlOCR.Visible = False
            pnlBarcode.Visible = False
            pnlPDFSettings.Visible = False
            pnlStamps.Visible = False

            Balken21.Visible = True
            Balken20.Visible = False
            balken1.Visible = False
            balken2.Visible = False
            balken3.Visible = False
            balken4.Visible = False
            balken8.Visible = False

        Catch ex As Exception
            ' Unlike the dropdown handlers, errors here go to the error log file, tagged with the
            ' method name, instead of a message box.
            Logging("Fehler im Form Laden: " & ex.Message, ERROR_LOGFILE, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only when other code calls it or wires it to an
    ''' event. It hides every panel and bar of the second group.
    ''' </summary>
    Private Sub HideDataExchangerPanel(c As Object, e As EventArgs)
        Try
            pnlDataExchanger.Visible = False
            pnlPictureEnhancement.Visible = False
            pnlOtherSettings.Visible = False
            pnlOtherSettings.BringToFront()
            pnlOCR.Visible = False
            pnlBarcode.Visible = False
            pnlPDFSettings.Visible = False
            pnlStamps.Visible = False

            Balken21.Visible = False
            Balken20.Visible = False
            balken1.Visible = False
            balken2.Visible = False
            balken3.Visible = False
            balken4.Visible = False
            balken8.Visible = False

        Catch ex As Exception
            Logging("Fehler im Form Laden: " & ex.Message, ERROR_LOGFILE, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' This shows the picture-enhancement panel, with Balken20 as its marker, and hides the rest of
    ''' its group.
    ''' </summary>
    Private Sub ShowPictureEnhancementPanel(c As Object, e As EventArgs) Handles PictureBox20.Click
        Try
            pnlPictureEnhancement.Visible = True
            pnlOtherSettings.Visible = False
            pnlOtherSettings.BringToFront()
            pnlOCR.Visible = False
            pnlBarcode.Visible = False
            pnlPDFSettings.Visible = False
            pnlStamps.Visible = False
            pnlDataExchanger.Visible = False

            Balken20.Visible = True
            balken1.Visible = False
            balken2.Visible = False
            balken3.Visible = False
            balken4.Visible = False
            balken8.Visible = False
            Balken21.Visible = False

        Catch ex As Exception
            Logging("Fehler im Form Laden: " & ex.Message, ERROR_LOGFILE, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' This shows the ESM panel, with balken19 as its marker, and hides the rest of the output
    ''' group.
    ''' </summary>
    Private Sub ShowEsmPanel(c As Object, e As EventArgs) Handles PictureBox19.Click

        pnlESM.Visible = True
        pnlAusgabeFilesystem.Visible = False
        pnlPrint.Visible = False
        pnlEmail.Visible = False
        pnlMetadaten.Visible = False
        pnlScan2Home.Visible = False
        pnlSAP.Visible = False
        pnlFax.Visible = False
        pnlCloud.Visible = False

        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = True
        balken18.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
        Balken13.Visible = False
        balken12.Visible = False


    End Sub

    ''' <summary>
    ''' This shows the filesystem-output panel, with balken6 as its marker, and hides the rest of
    ''' the output group.
    ''' </summary>
    Private Sub ShowFilesystemOutputPanel(c As Object, e As EventArgs) Handles PictureBox17.Click

        pnlAusgabeFilesystem.Visible = True
        pnlPrint.Visible = False
        pnlEmail.Visible = False
        pnlMetadaten.Visible = False
        pnlScan2Home.Visible = False
        pnlSAP.Visible = False
        pnlFax.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False

        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken6.Visible = True
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
        Balken13.Visible = False
        balken12.Visible = False

        ' My.Forms gives the default instance of the helper form, and Show opens it without
        ' blocking, so it stays open next to this form.
        My.Forms.SelvoLio_Helper.Show()

    End Sub

End Class
