Imports System.IO
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.encryption
Imports pelvozo.logging
Imports GdPicture14

Public Class SaveForm

    ''' <summary>
    ''' Chooses which export branch GenerateXLSXorPDFFile takes and which file extension is added to
    ''' the temporary file.
    ''' </summary>
    Private Enum FileExtension
        PDF
        XLSX
    End Enum

    ''' <summary>
    ''' Shared API session used by every lookup, upload and login call on this form. SetIPA must
    ''' assign it before the form loads, because the Load handler queries it at once.
    ''' </summary>
    Private ipa As ipa_api.sellenex.ipadbconnect.IPA_API
    Private isLoggedIn As Boolean = False
    Private ribbon As Ribbon1
    ''' <summary>
    ''' Called by the ribbon before the form is shown. It hands over the API session and any stored
    ''' credentials. When loggedIn is True, the login controls are locked and the save controls are
    ''' unlocked; otherwise the reverse, so nothing can be saved before a login.
    ''' </summary>
    Sub SetIPA(lIPA As ipa_api.sellenex.ipadbconnect.IPA_API, loggedIn As Boolean, username As String, password As String, rbn As Ribbon1)
        ipa = lIPA
        isLoggedIn = loggedIn
        ribbon = rbn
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
    ''' If PrepareGUI fails, the failure is only logged and the form stays open with partly filled
    ''' lists. Any exception from the GdPicture license registration is swallowed.
    ''' </summary>
    Private Sub SaveForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not PrepareGUI() Then
            ThisAddIn.Log("GUI konnte nicht mit Daten aus der Datenbank gefüllt werden", True)
        End If
        Try
            Dim lm As LicenseManager = New LicenseManager()
            lm.RegisterKEY("YOUR_GDPICTURE_LICENSE_KEY")
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Reads the selected IDs before exporting. The form always closes afterwards, because
    ''' SendFileToDocstore reports success or failure in its own message boxes.
    ''' </summary>
    Private Sub PdfSaveBtn_Click(sender As Object, e As EventArgs) Handles PdfSaveBtn.Click
        If Not ListsChosen() Then Exit Sub
        Dim properties As Dictionary(Of String, String) = GetGUIProperties()
        SendFileToDocstore(GenerateXLSXorPDFFile(FileExtension.PDF), properties.Item("BoxID"), properties.Item("RoomID"), properties.Item("DoctypeID"))
        Me.Close()
    End Sub

    Private Sub DOCXSaveBtn_Click(sender As Object, e As EventArgs) Handles DOCXSaveBtn.Click
        If Not ListsChosen() Then Exit Sub
        ' The XLSX branch of GenerateXLSXorPDFFile closes the active workbook, so the user must
        ' confirm first. Answering No leaves everything untouched.
        If MessageBox.Show("Wenn Sie die Mappe im .XLSX-Format speichern, muss die Datei in Excel von uns geschlossen werden!" & vbNewLine & vbNewLine & "Sind Sie damit einverstanden, die Mappe in Excel zu schließen?", "IPA-ExcelAddin", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        Dim properties As Dictionary(Of String, String) = GetGUIProperties()
        SendFileToDocstore(GenerateXLSXorPDFFile(FileExtension.XLSX), properties.Item("BoxID"), properties.Item("RoomID"), properties.Item("DoctypeID"))
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the name box and the four combo boxes. Every entry is written as "ID : Name", and
    ''' GetGUIProperties and SendFileToDocstore parse that format back. The function returns False
    ''' at the first lookup that fails, which leaves the later combo boxes empty.
    ''' </summary>
    Private Function PrepareGUI() As Boolean
        ' The workbook name keeps its extension, so "Budget.xlsx" is later exported as
        ' "Budget.xlsx.pdf".
        FIlenameBox.Text = Globals.ThisAddIn.Application.ActiveWorkbook.Name

        Dim DoctypeList As List(Of DocTypeObject) = ipa.GetDocTypes
        ' Document types are checked by count, while the other lists are checked by their Success
        ' flag.
        If DoctypeList.Count = 0 Then
            ThisAddIn.Log("Keine Doctypes gefunden", True)
            Return False
        End If
        For Each doctype As DocTypeObject In DoctypeList
            DoctypeCBX.Items.Add(doctype.ID & " : " & doctype.Name)
        Next
        ' When a list is empty, setting index 0 throws. The empty catch leaves the box with no
        ' selection in that case.
        Try
            DoctypeCBX.SelectedIndex = 0
        Catch ex As Exception

        End Try

        Dim RoomList As OperationalResult(Of String) = ipa.GetRoomList
        If Not RoomList.Success Then
            ThisAddIn.Log("Fehler beim Holen der Räume", True)
            Return False
        End If
        For Each RoomObj As RoomObject In RoomList.ResultObjectList
            RaumCBX.Items.Add(RoomObj.ID & " : " & RoomObj.roomname)
        Next
        Try
            RaumCBX.SelectedIndex = 0
        Catch ex As Exception

        End Try

        Dim BoxList As OperationalResult(Of String) = ipa.GetBoxList
        If Not BoxList.Success Then
            ThisAddIn.Log("Fehler beim Holen der Boxen", True)
            Return False
        End If
        ' Index 0 is a pseudo-entry that GetGUIProperties maps to box ID -1.
        BoxCBX.Items.Add("Keine Box")
        For Each BoxObj As BoxObject In BoxList.ResultObjectList
            BoxCBX.Items.Add(BoxObj.ID & " : " & BoxObj.boxname)
        Next
        Try
            BoxCBX.SelectedIndex = 0
        Catch ex As Exception

        End Try

        Dim AktenList As OperationalResult(Of String) = ipa.GetAllAkten
        If Not AktenList.Success Then
            ThisAddIn.Log("Fehler beim Holen der Akten", True)
            Return False
        End If
        ' Index 0 is a pseudo-entry that tells SendFileToDocstore not to link the document to a
        ' case file.
        AkteCBX.Items.Add("Keine Akte")
        For Each AkteObj As AkteObject In AktenList.ResultObjectList
            AkteCBX.Items.Add(AkteObj.ID & " : " & AkteObj.Name)
        Next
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
            MessageBox.Show("Es konnten nicht alle Auswahllisten gefüllt werden.", "IPA-ExcelAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Needs a selected item in every box. Each ID is the number before the separator, so "12 :
    ''' Archiv" gives 12. The values go into a string dictionary and are converted back to Integer
    ''' when passed to SendFileToDocstore.
    ''' </summary>
    Private Function GetGUIProperties() As Dictionary(Of String, String)
        Dim properties As New Dictionary(Of String, String)

        Dim tmpBoxID = If(BoxCBX.SelectedIndex <> 0, Convert.ToInt32(BoxCBX.SelectedItem.split(" : ")(0)), -1)
        properties.Add("BoxID", tmpBoxID)
        properties.Add("RoomID", Convert.ToInt32(RaumCBX.SelectedItem.split(" : ")(0)))
        properties.Add("DoctypeID", Convert.ToInt32(DoctypeCBX.SelectedItem.Split(" : ")(0)))
        Return properties
    End Function

    ''' <summary>
    ''' Writes the file to the user's temp folder under the name typed in FIlenameBox and returns
    ''' the full path.
    ''' </summary>
    Private Function GenerateXLSXorPDFFile(Extension As FileExtension) As String
        If Extension = FileExtension.PDF Then
            'Hole die Mappe aus der Exceltabelle
            Dim excelWb As Microsoft.Office.Interop.Excel.Workbook = Globals.ThisAddIn.Application.ActiveWorkbook
            Dim pdfPath As String = System.IO.Path.GetTempPath + FIlenameBox.Text + ".pdf"


            ' The PDF export leaves the workbook open and unchanged in Excel.
            excelWb.ExportAsFixedFormat(Microsoft.Office.Interop.Excel.XlFixedFormatType.xlTypePDF, pdfPath)

            Return pdfPath

        ElseIf Extension = FileExtension.XLSX Then
            Dim wb As Microsoft.Office.Interop.Excel._Workbook = Globals.ThisAddIn.Application.ActiveWorkbook
            Dim xlsxPath As String = System.IO.Path.GetTempPath + FIlenameBox.Text + ".xlsx"

            ' After SaveAs, Excel treats the temp file as the workbook. Close then releases it,
            ' which is the step the confirmation dialog warns about.
            wb.SaveAs(xlsxPath, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)
            wb.Close()
            Return xlsxPath

        Else
            Throw New Exception()
        End If
    End Function

    ''' <summary>
    ''' Uploads the file, deletes the local copy only after a successful upload, and then links the
    ''' document to the chosen case file if one was picked.
    ''' </summary>
    Private Sub SendFileToDocstore(Path As String, BoxID As Integer, RoomID As Integer, DoctypeID As Integer)

        ' Only the first entry of the account settings decides which upload method is used.
        Dim accountSettings As GlobalAccountSettings = ipa.GetGlobalAccountSettings.ResultObjectList.Item(0)

        Dim uploadResult As OperationalResult(Of String)
        If accountSettings.DocStoreInDB Then
            uploadResult = ipa.AddFileToCloudDocStore(Path, BoxID, RoomID, DoctypeID, 1000000, "", "", accountSettings.StoreFilesEncrypted, 4000000, "")
        Else
            uploadResult = ipa.AddFileToDocStore(Path, BoxID, RoomID, DoctypeID, 1000000, "", "")
        End If

        If Not uploadResult.Success Then
            MessageBox.Show("Fehler beim Speichern in der IPA-Suite.", "IPA-ExcelAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ThisAddIn.Log("Fehler beim Schreiben in die Datenbank", True)
            ' On failure the temp file stays on disk and no case file link is attempted.
            Exit Sub
        Else
            File.Delete(Path)
        End If

        If AkteCBX.SelectedIndex <> 0 Then
            ' ResultMessage of the upload serves as the new document's ID for the link.
            Dim AkteSaveOpr As OperationalResult(Of String) = ipa.AddDocToAkte(Convert.ToInt32(AkteCBX.SelectedItem.Split(" : ")(0)), uploadResult.ResultMessage)

            If Not AkteSaveOpr.Success Then
                ' Element 1 is the name part, so "7 : Vertrag" gives "Vertrag".
                ThisAddIn.Log("Die Mappe konnte nicht der Akte '" & AkteCBX.SelectedItem.ToString().Split({" : "}, StringSplitOptions.None)(1) & "' hinzugefügt werden.", True)
                MessageBox.Show("Die Mappe wurde erfolgreich gespeichert und abgelegt, konnte allerdings nicht der Akte '" & AkteCBX.SelectedItem.ToString().Split({" : "}, StringSplitOptions.None)(1) & "' hinzugefügt.", "IPA-ExcelAddIn", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Exiting here skips the success message, because the user already got the
                ' warning.
                Exit Sub
            End If
        End If


        ' Logs only the last path segment, so "...\Temp\Budget.xlsx.pdf" is logged as
        ' "Budget.xlsx.pdf".
        ThisAddIn.Log("Mappe '" & Path.Split("\")(Path.Split("\").Length - 1) & "' wurde erfolgreich mit der ID '" & uploadResult.ResultMessage & "' der Datenbank hinzugefügt.", False)
        MessageBox.Show("Die Mappe wurde erfolgreich gespeichert und abgelegt.", "IPA-ExcelAddIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Authentication needs the typed user name and password plus a token read from the current
    ''' user's registry and decrypted. If the token cannot be read or decrypted, the login stops
    ''' before the API is called.
    ''' </summary>
    Private Sub lgn_btn_Click(sender As Object, e As EventArgs) Handles lgn_btn.Click
        Dim token As String = ""
        Try
            token = StringVerschlusseln.StringEntschluesseln(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\IT-SCom\IPA-Suite\DesktopClient", "1", Nothing), "YOUR_TOKEN_DECRYPTION_KEY")

        Catch ex As Exception
            MessageBox.Show("Ihr Anmeldetoken konnte nicht gelesen werden..", "IPA-WordAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ThisAddIn.Log("Token konnte nicht gelesen werden.", True)
            Exit Sub
        End Try

        Dim success As Boolean = ipa.AuthAsUserWithToken(user_txbx.Text, passwd_txbx.Text, token)
        If Not success Then
            MessageBox.Show("Die eingegebenen Anmeldedaten sind fehlerhaft.", "IPA-WordAddIn", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ThisAddIn.Log("Die eingegebenen Anmeldedaten sind fehlerhaft.", True)
            Exit Sub
        Else
            ' The lists are filled here because loading them before a login can fail.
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


            ' Hands the credentials to the ribbon, so later dialogs can be opened already logged
            ' in through SetIPA.
            ribbon.SetLogin(user_txbx.Text, passwd_txbx.Text)
        End If

    End Sub

    Public Class PropertiesSaveForm

    End Class
End Class
