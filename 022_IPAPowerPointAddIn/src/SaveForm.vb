Imports System.IO
Imports System.Windows.Forms.PictureBox
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Tab
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports GdPicture14
Imports ipa_api.sellenex.adminapp.direct
Imports ipa_api.sellenex.ipadbconnect
Imports pelvozo.encryption
Imports pelvozo.logging
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

''' <summary>
''' Dialog that exports the active presentation and stores it in the archive. The form keeps the API
''' reference, login state and ribbon passed in through SetIPA, and fills its lists from the API in
''' PrepareGUI.
''' </summary>
Public Class SaveForm

    'Referenz zur IPA-API
    Dim ipa As ipa_api.sellenex.ipadbconnect.IPA_API

    'Status ob Benutzer bereits bei IPA-Suite angemeldet
    Dim isLoggedIn As Boolean = False

    ''' <summary>
    ''' Ribbon that receives the entered credentials after a successful login in lgn_btn_Click.
    ''' </summary>
    Private ribbon As Ribbon1


    'Dialog initialisieren
    Public Sub SetIPA(lIPA As ipa_api.sellenex.ipadbconnect.IPA_API, loggedIn As Boolean, username As String, password As String, rbn As Ribbon1)
        'Verweis auf die IPA-Api setzen
        ipa = lIPA

        'Benutzerstatus setzen
        isLoggedIn = loggedIn

        ribbon = rbn


        'Wenn angemeldet
        If loggedIn Then
            user_txbx.Text = username
            passwd_txbx.Text = password
            lgn_btn.Enabled = False
            user_txbx.Enabled = False
            passwd_txbx.Enabled = False

            PdfSaveBtn.Enabled = True
            DOCXSaveBtn.Enabled = True

            FIlenameBox.Enabled = True
            AkteCBX.Enabled = True
            BoxCBX.Enabled = True
            DoctypeCBX.Enabled = True
            RaumCBX.Enabled = True

        Else
            lgn_btn.Enabled = True
            user_txbx.Enabled = True
            passwd_txbx.Enabled = True
            PdfSaveBtn.Enabled = False
            DOCXSaveBtn.Enabled = False

            FIlenameBox.Enabled = False
            AkteCBX.Enabled = False
            BoxCBX.Enabled = False
            DoctypeCBX.Enabled = False
            RaumCBX.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Chooses between the two export branches in GeneratePPTXorPDFFile.
    ''' </summary>
    Private Enum FileExtension
        PDF
        PPTX
    End Enum

    ''' <summary>
    ''' PrepareGUI runs on every load, whether or not the user is logged in. A failed lookup is only
    ''' logged and the dialog still opens.
    ''' </summary>
    Private Sub SaveForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not PrepareGUI() Then
            ThisAddIn.Log("GUI konnte nicht mit Daten aus der Datenbank gefüllt werden", True)
        End If

        ' Registers the GdPicture license; any exception is swallowed, so the form loads even if
        ' registration fails.
        Try
            Dim theLicense As LicenseManager = New LicenseManager()
            theLicense.RegisterKEY("<GDPICTURE_LICENSE_KEY>")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub PdfSaveBtn_Click(sender As Object, e As EventArgs) Handles PdfSaveBtn.Click

        If Not ListsChosen() Then Return

        ' Reads the IDs before the export runs, while the combo box selections are still in place.
        Dim guiProperties = GetGUIProperties()

        ' Arguments are evaluated left to right, so the file is exported to the temp folder first
        ' and its path is passed on. The ID strings from the dictionary are converted to Integer
        ' by the parameter types.
        SendFileToDocstore(GeneratePPTXorPDFFile(FileExtension.PDF), guiProperties.Item("BoxID"), guiProperties.Item("RoomID"), guiProperties.Item("DoctypeID"))

        Me.Close()

    End Sub

    Private Sub DOCXSaveBtn_Click(sender As Object, e As EventArgs) Handles DOCXSaveBtn.Click

        If Not ListsChosen() Then Return

        ' The PPTX branch saves the open presentation to the temp folder and then closes it in
        ' PowerPoint, so the user must confirm first. Answering No leaves everything unchanged.
        If MessageBox.Show("Wenn Sie die Datei im .PPTX-Format speichern, muss die Datei in PowerPoint von uns geschlossen werden!" & vbNewLine & vbNewLine & "Sind Sie damit einverstanden, die Präsentation in PowerPoint zu schließen?", "IPA-PowerPointAddin", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Return
        End If

        Dim guiProperties = GetGUIProperties()

        SendFileToDocstore(GeneratePPTXorPDFFile(FileExtension.PPTX), guiProperties.Item("BoxID"), guiProperties.Item("RoomID"), guiProperties.Item("DoctypeID"))

        Me.Close()

    End Sub

    ''' <summary>
    ''' Fills the name box and the four lists. It returns False at the first lookup that yields
    ''' nothing or fails, so the lists after that one stay empty.
    ''' </summary>
    Private Function PrepareGUI() As Boolean

        'Dateiname eintragen
        FIlenameBox.Text = Globals.ThisAddIn.Application.ActivePresentation.Name

        'Alle Doctypes aus der DB holen
        Dim doctypes As List(Of ipa_api.sellenex.ipadbconnect.objects.DocTypeObject) = ipa.GetDocTypes()
        ' An empty doctype list counts as failure, because a document cannot be stored without a
        ' type.
        If doctypes.Count = 0 Then
            ThisAddIn.Log("Keine Doctypes gefunden", True)
            Return False
        End If

        'Alle Doctypes aufzählen
        For Each doctype As ipa_api.sellenex.ipadbconnect.objects.DocTypeObject In doctypes
            DoctypeCBX.Items.Add(doctype.ID & " : " & doctype.Name)
        Next

        'Ersten Dokumententyp auswählen
        Try
            ' Setting index 0 on an empty list throws. The exception is swallowed, so the list
            ' simply has no selection.
            DoctypeCBX.SelectedIndex = 0
        Catch ex As Exception

        End Try


        'Alle Räume aus der DB holen
        Dim raumResult As OperationalResult(Of String) = ipa.GetRoomList()
        If Not raumResult.Success Then
            ThisAddIn.Log("Fehler beim Holen der Räume", True)
            Return False
        End If

        'Alle Räume aufzählen
        For Each raum As ipa_api.sellenex.ipadbconnect.objects.RoomObject In raumResult.ResultObjectList
            RaumCBX.Items.Add(raum.ID & " : " & raum.roomname)
        Next

        'Ersten Raum auswählen
        Try
            RaumCBX.SelectedIndex = 0
        Catch ex As Exception

        End Try


        'Alle Boxen aus der DB holen
        Dim boxResult As OperationalResult(Of String) = ipa.GetBoxList()
        If Not boxResult.Success Then
            ThisAddIn.Log("Fehler beim Holen der Boxen", True)
            Return False
        End If

        'Alle Boxen aufzählen
        BoxCBX.Items.Add("Keine Box")
        For Each box As ipa_api.sellenex.ipadbconnect.objects.BoxObject In boxResult.ResultObjectList
            BoxCBX.Items.Add(box.ID & " : " & box.boxname)
        Next

        'Erste Box auswählen
        Try
            BoxCBX.SelectedIndex = 0
        Catch ex As Exception

        End Try


        'Alle Akten aus der DB holen
        Dim aktenresult As OperationalResult(Of String) = ipa.GetAllAkten()
        If Not aktenresult.Success Then
            ThisAddIn.Log("Fehler beim Holen der Akten", True)
            Return False
        End If

        'Alle Akten aufzählen
        AkteCBX.Items.Add("Keine Akte")
        For Each akte As ipa_api.sellenex.ipadbconnect.objects.AkteObject In aktenresult.ResultObjectList
            AkteCBX.Items.Add(akte.ID & " : " & akte.Name)
        Next

        'Erste Akte auswählen
        Try
            AkteCBX.SelectedIndex = 0
        Catch ex As Exception

        End Try

        Return True

    End Function

    ''' <summary>
    ''' True where the box, room and doctype lists each have an entry chosen. An empty list (its
    ''' lookup failed in PrepareGUI) is reported to the user and gives False.
    ''' </summary>
    Private Function ListsChosen() As Boolean
        If BoxCBX.SelectedItem Is Nothing OrElse RaumCBX.SelectedItem Is Nothing OrElse DoctypeCBX.SelectedItem Is Nothing Then
            MessageBox.Show("Es konnten nicht alle Auswahllisten gefüllt werden.", "IPA-PowerPointAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Turns the selected entries into numeric IDs. Each entry has the form "ID : name", so "12 :
    ''' Archiv" gives 12. The room and doctype lists have no empty entry, so an item must be
    ''' selected in both.
    ''' </summary>
    Private Function GetGUIProperties() As Dictionary(Of String, String)

        Dim properties As New Dictionary(Of String, String)

        Dim BoxID As Object
        ' Any index other than 0 is treated as true. Index 0, the "Keine Box" entry, therefore
        ' gives -1.
        If BoxCBX.SelectedIndex Then
            BoxID = Convert.ToInt32(BoxCBX.SelectedItem.split(" : ")(0))
        Else
            BoxID = -1
        End If
        properties.Add("BoxID", BoxID)

        properties.Add("RoomID", Convert.ToInt32(RaumCBX.SelectedItem.split(" : ")(0)))
        properties.Add("DoctypeID", Convert.ToInt32(DoctypeCBX.SelectedItem.Split(" : ")(0)))

        Return properties

    End Function

    Private Function GeneratePPTXorPDFFile(Extension As FileExtension) As String

        Select Case Extension
            Case FileExtension.PDF
                ' The file name is the temp folder plus the name box text plus ".pdf". A
                ' presentation named "Vortrag.pptx" becomes "Vortrag.pptx.pdf" unless the user
                ' edits the box.
                Dim exportPath As String = IO.Path.GetTempPath & FIlenameBox.Text & ".pdf"

                ' Exports the slides at screen quality, without slide frames and without hidden
                ' slides.
                Globals.ThisAddIn.Application.ActivePresentation.ExportAsFixedFormat(exportPath, PpFixedFormatType.ppFixedFormatTypePDF, PpFixedFormatIntent.ppFixedFormatIntentScreen, MsoTriState.msoFalse, PpPrintHandoutOrder.ppPrintHandoutVerticalFirst, PpPrintOutputType.ppPrintOutputSlides, MsoTriState.msoFalse)

                Return exportPath
            Case FileExtension.PPTX
                Dim exportPath As String = IO.Path.GetTempPath & FIlenameBox.Text & ".pptx"

                ' SaveAs makes the open presentation point at the temp copy. Close then removes it
                ' from PowerPoint, which is why DOCXSaveBtn_Click asks for confirmation.
                DirectCast(Globals.ThisAddIn.Application.ActivePresentation, Microsoft.Office.Interop.PowerPoint._Presentation).SaveAs(exportPath)
                DirectCast(Globals.ThisAddIn.Application.ActivePresentation, Microsoft.Office.Interop.PowerPoint._Presentation).Close()

                Return exportPath
            Case Else
                ' Reached only for values outside the enum.
                Throw New Exception
        End Select

    End Function

    ''' <summary>
    ''' Stores the file, deletes the local copy and optionally links the document to the case file.
    ''' The first global account settings entry decides whether the database store or the file store
    ''' is used.
    ''' </summary>
    Private Sub SendFileToDocstore(Path As String, BoxID As Integer, RoomID As Integer, DoctypeID As Integer)

        Dim accountSettings As ipa_api.sellenex.ipadbconnect.objects.GlobalAccountSettings = ipa.GetGlobalAccountSettings().ResultObjectList.Item(0)

        Dim writeSuccess As OperationalResult(Of String)

        If accountSettings.DocStoreInDB Then
            writeSuccess = ipa.AddFileToCloudDocStore(Path, BoxID, RoomID, DoctypeID, 1000000, "", "", accountSettings.StoreFilesEncrypted, 4000000, "")
        Else
            writeSuccess = ipa.AddFileToDocStore(Path, BoxID, RoomID, DoctypeID, 1000000, "", "")
        End If

        ' On failure the temp file is kept and no linking is attempted. The caller closes the
        ' dialog anyway.
        If Not writeSuccess.Success Then
            MessageBox.Show("Fehler beim Speichern in der IPA-Suite.", "IPA-PowerPointAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ThisAddIn.Log("Fehler beim Schreiben in die Datenbank", True)
            Return
        End If

        'Datei vom lokalen Laufwerk löschen
        File.Delete(Path)

        ' The write result's message is used as the new document's ID, both for linking and in the
        ' success log.
        If AkteCBX.SelectedIndex <> 0 Then
            Dim isAkteAdded = ipa.AddDocToAkte(Convert.ToInt32(AkteCBX.SelectedItem.Split(" : ")(0)), writeSuccess.ResultMessage).Success

            If Not isAkteAdded Then
                'Die Datei konnte nicht der Akte hinzugefügt werden
                ThisAddIn.Log("Die Präsentation konnte nicht der Akte '" & CStr(AkteCBX.SelectedItem).Split({" : "}, StringSplitOptions.None)(1) & "' hinzugefügt werden.", True)
                MessageBox.Show("Die Präsentation wurde erfolgreich gespeichert und abgelegt, konnte allerdings nicht der Akte '" & CStr(AkteCBX.SelectedItem).Split({" : "}, StringSplitOptions.None)(1) & "' hinzugefügt.", "IPA-PowerPointAddIn", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If

        ' The last path segment is the file name, so "C:\Temp\Deck.pdf" logs "Deck.pdf".
        ThisAddIn.Log("Präsentation '" & Path.Split("\")(Path.Split("\").Length - 1) & "' wurde erfolgreich mit der ID '" & writeSuccess.ResultMessage & "' der Datenbank hinzugefügt.", False)

        MessageBox.Show("Die Präsentation wurde erfolgreich gespeichert und abgelegt.", "IPA-PowerPointAddIn", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Reads the stored token from the registry and decrypts it, then authenticates with user name,
    ''' password and token. A missing or unreadable value ends up in the Catch block and stops the
    ''' login.
    ''' </summary>
    Private Sub lgn_btn_Click(sender As Object, e As EventArgs) Handles lgn_btn.Click
        Dim sToken As String = ""
        'Kommandozeilenwert für Token in Registry überprüfen
        Try
            sToken = StringVerschlusseln.StringEntschluesseln(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\IT-SCom\IPA-Suite\DesktopClient", "1", Nothing), "<TOKEN_DECRYPTION_KEY>")
        Catch ex As Exception
            MessageBox.Show("Ihr Anmeldetoken konnte nicht gelesen werden..", "IPA-WordAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ThisAddIn.Log("Token konnte nicht gelesen werden.", True)
            Exit Sub
        End Try
        If Not ipa.AuthAsUserWithToken(user_txbx.Text, passwd_txbx.Text, sToken) Then
            MessageBox.Show("Die eingegebenen Anmeldedaten sind fehlerhaft.", "IPA-WordAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ThisAddIn.Log("Die eingegebenen Anmeldedaten sind fehlerhaft.", True)
            Exit Sub
        End If

        ' On success the lists are filled and the controls are switched to the same state SetIPA
        ' uses for a logged-in user.
        PrepareGUI()
        lgn_btn.Enabled = False
        user_txbx.Enabled = False
        passwd_txbx.Enabled = False
        PdfSaveBtn.Enabled = True
        DOCXSaveBtn.Enabled = True
        FIlenameBox.Enabled = True
        AkteCBX.Enabled = True
        BoxCBX.Enabled = True
        DoctypeCBX.Enabled = True
        RaumCBX.Enabled = True
        ' Hands the entered credentials to the ribbon.
        ribbon.SetLogin(user_txbx.Text, passwd_txbx.Text)
    End Sub
End Class
