' Drives the add-in's save dialog end to end. Each test instance writes a one-row workbook to the
' temp folder with OpenXML, opens it in an Excel Application and starts ThisAddIn on it. It then
' builds a Ribbon1 on the fixture's database, opens SaveForm from it and clicks the form's
' buttons, which it finds by name, while a timer answers any modal box. Outcomes are checked by
' reading the stored file's row and chunk back from the database. Dispose deletes the temp
' workbook.
Imports DocumentFormat.OpenXml.Packaging
Imports IPA_ExcelAddIn
Imports S = DocumentFormat.OpenXml.Spreadsheet

''' <summary>The add-in as Excel runs it: the host's application with an open workbook, ThisAddIn started, the
''' ribbon opening SaveForm on a database of this run; the form driven through its own buttons.</summary>
Public Class SaveFormTests
    Implements IClassFixture(Of AddInDb), IDisposable

    ''' <summary>
    ''' The fixture is shared by every test in the class, so rows stored by one test stay visible to
    ''' the next.
    ''' </summary>
    Private ReadOnly db As AddInDb
    Private ReadOnly app As New Microsoft.Office.Interop.Excel.Application()
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own random name and finds its
    ''' stored file by originalname without matching another test's row.
    ''' </summary>
    Private ReadOnly name As String = "Mappe" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".xlsx"

    Private ReadOnly file As String

    Public Sub New(fixture As AddInDb)
        db = fixture
        file = Path.Combine(Path.GetTempPath(), name)
        ' One sheet, Tabelle1, holds a single row: the inline string "Umsatz" and the number 1200.
        ' The part id "rId1" must equal Sheet.Id, or the workbook would not point at its
        ' worksheet.
        Using doc = SpreadsheetDocument.Create(file, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
            Dim part = doc.AddWorkbookPart()
            Dim sheet = part.AddNewPart(Of WorksheetPart)("rId1")
            sheet.Worksheet = New S.Worksheet(New S.SheetData(New S.Row(New S.Cell(New S.InlineString(New S.Text("Umsatz"))) With {.DataType = S.CellValues.InlineString}, New S.Cell(New S.CellValue("1200")))))
            part.Workbook = New S.Workbook(New S.Sheets(New S.Sheet() With {.Id = "rId1", .SheetId = 1UI, .Name = "Tabelle1"}))
        End Using
        app.Workbooks.Open(file)
        Dim addIn As New ThisAddIn(app)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(file)
    End Sub

    Private Shared Function Find(Of T As Control)(form As Form, controlName As String) As T
        ' Passing True searches nested containers too. Indexing (0) throws when no control has
        ' that name, so a renamed control fails the test instead of yielding Nothing.
        Return CType(form.Controls.Find(controlName, True)(0), T)
    End Function

    Private Shared Function Items(form As Form, comboName As String) As String()
        ' Items are compared as their text, for example db.DoctypeID & " : Angebot".
        Return Find(Of ComboBox)(form, comboName).Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
    End Function

    ''' <summary>Answers every message box the form shows with the given button.</summary>
    Private Shared Function Answering(answer As DialogResult) As Timer
        ' Setting DialogResult on a modal form closes it with that result. The tick runs on the UI
        ' thread, so it fires while a box's modal loop pumps messages. The caller disposes the
        ' timer through Using, which ends the answering.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                   f.DialogResult = answer
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Private Shared Sub StoreToken(token As String)
        ' The token is encrypted and stored under value name "1" in the key that the form's log-in
        ' reads, as the token tests below show.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\IT-SCom\IPA-Suite\DesktopClient", "1", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(token, "YOUR_TOKEN_DECRYPTION_KEY"))
    End Sub

    Private Function LoggedInRibbon() As Ribbon1
        Dim ipa = db.Api()
        ' The API is authenticated before the ribbon gets it, and SetLogin hands the ribbon the
        ' account, so NewSaveForm opens already logged in.
        Assert.True(ipa.AuthAsUserWithToken("anna", "pw-anna", db.Token))
        Dim rbn As New Ribbon1(ipa)
        rbn.SetLogin("anna", "pw-anna")
        Return rbn
    End Function

    ''' <summary>The stored file of this test's workbook: its row and its bytes, read back whole (one chunk at this size)
    ''' and checked against the file the add-in saved.</summary>
    Private Function Stored(fileName As String) As (Room As Object, Box As Object, Bytes As Byte())
        ' With no row, Stored returns three Nothing values, so tests can assert that Bytes is
        ' Null.
        Dim id = db.Scalar("SELECT id FROM cloud_doc_file WHERE originalname = @p0", fileName)
        If id Is Nothing Then Return (Nothing, Nothing, Nothing)
        ' The chunk's bytes are kept as Base64 text and are decoded here.
        Dim bytes = Convert.FromBase64String(CStr(db.Scalar("SELECT bytes FROM cloud_doc_file_chunk WHERE cloud_doc_file_id_link = @p0", id)))
        ' the MD5 that AddFileToCloudDocStore took of the saved file
        Assert.Equal(CStr(db.Scalar("SELECT md5 FROM cloud_doc_file WHERE id = @p0", id)), String.Concat(Security.Cryptography.MD5.Create().ComputeHash(bytes).Select(Function(b) b.ToString("x2"))))
        Return (db.Scalar("SELECT room_id_link FROM cloud_doc_file WHERE id = @p0", id), db.Scalar("SELECT box_id_link FROM cloud_doc_file WHERE id = @p0", id), bytes)
    End Function

    <Fact>
    Public Sub LogIn_WithTheStoredTokenUnlocksTheDialogAndTellsTheRibbon()
        ' The API is not yet authenticated; the log-in button has to do it with the stored token.
        Dim rbn As New Ribbon1(db.Api())
        StoreToken(db.Token)
        Using form = rbn.NewSaveForm()
            form.Show()
            Assert.False(Find(Of Button)(form, "PdfSaveBtn").Enabled)
            Find(Of TextBox)(form, "user_txbx").Text = "anna"
            Find(Of TextBox)(form, "passwd_txbx").Text = "pw-anna"
            Find(Of Button)(form, "lgn_btn").PerformClick()
            Assert.True(Find(Of Button)(form, "PdfSaveBtn").Enabled)
            Assert.False(Find(Of Button)(form, "lgn_btn").Enabled)
            Assert.Contains(db.DoctypeID & " : Angebot", Items(form, "DoctypeCBX"))
        End Using
        ' the ribbon keeps the log-in: the next dialog opens logged in
        Using form = rbn.NewSaveForm()
            ' This form is never shown, yet its user name is already filled from the ribbon's kept
            ' log-in.
            Assert.Equal("anna", Find(Of TextBox)(form, "user_txbx").Text)
            Assert.True(Find(Of Button)(form, "DOCXSaveBtn").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LogIn_WithAWrongTokenOrPasswordKeepsTheDialogLocked()
        Dim rbn As New Ribbon1(db.Api())
        ' There are two failing attempts: an unknown token with the right password, and the right
        ' token with a wrong password. Each one gets a fresh form, and the error box is answered
        ' with OK.
        For Each attempt In {(Token:="no-such-token", Password:="pw-anna"), (Token:=db.Token, Password:="wrong")}
            StoreToken(attempt.Token)
            Using form = rbn.NewSaveForm(), answer = Answering(DialogResult.OK)
                form.Show()
                Find(Of TextBox)(form, "user_txbx").Text = "anna"
                Find(Of TextBox)(form, "passwd_txbx").Text = attempt.Password
                Find(Of Button)(form, "lgn_btn").PerformClick()
                Assert.True(Find(Of Button)(form, "lgn_btn").Enabled)
                Assert.False(Find(Of Button)(form, "PdfSaveBtn").Enabled)
                Assert.Empty(Items(form, "DoctypeCBX"))
            End Using
        Next
        Using form = rbn.NewSaveForm()
            ' Neither failure left a log-in on the ribbon, so a new dialog still offers the log-in
            ' button.
            Assert.True(Find(Of Button)(form, "lgn_btn").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Open_FillsTheNameAndDoctypesAndStopsAtTheFirstListThatFails()
        ' The current line count is taken (0 when no log exists), so only lines written during
        ' this test are searched later.
        Dim logStart = If(IO.File.Exists(ThisAddIn.LogFile), IO.File.ReadAllLines(ThisAddIn.LogFile).Length, 0)
        Using form = LoggedInRibbon().NewSaveForm()
            form.Show()
            ' The name box holds the workbook's name with its .xlsx extension.
            Assert.Equal(name, Find(Of TextBox)(form, "FIlenameBox").Text)
            Assert.Equal({db.DoctypeID & " : Angebot"}, Items(form, "DoctypeCBX"))
            ' GetRoomList is a T-SQL procedure call that MariaDB refuses: the lists after it stay empty
            Assert.Empty(Items(form, "RaumCBX"))
            Assert.Empty(Items(form, "BoxCBX"))
            ' with no room to choose, both save buttons say so and store nothing
            Using answer = Answering(DialogResult.OK)
                Find(Of Button)(form, "PdfSaveBtn").PerformClick()
                Find(Of Button)(form, "DOCXSaveBtn").PerformClick()
            End Using
            ' The refusals leave the dialog open.
            Assert.True(form.Visible)
        End Using
        Assert.Null(Stored(name & ".pdf").Bytes)
        ' Neither refused save closed the workbook.
        Assert.Equal(1, app.Workbooks.Count)
        Dim log = String.Join(vbLf, IO.File.ReadAllLines(ThisAddIn.LogFile).Skip(logStart))
        Assert.Contains("FEHLER Fehler beim Holen der Räume", log)
        Assert.Contains("FEHLER GUI konnte nicht mit Daten aus der Datenbank gefüllt werden", log)
    End Sub

    ''' <summary>The room, box and case-file lists as PrepareGUI fills them on a server that runs GetRoomList and GetBoxList
    ''' (T-SQL procedures MariaDB has not): "ID : name", with the "Keine Box" and "Keine Akte" entries first.</summary>
    Private Sub FillTheListsTheProceduresWouldFill(form As Form, box As Integer)
        Dim rooms = Find(Of ComboBox)(form, "RaumCBX"), boxes = Find(Of ComboBox)(form, "BoxCBX"), akten = Find(Of ComboBox)(form, "AkteCBX")
        ' Each list gets a selection so the save reads chosen values. Box index 1 picks db.BoxID,
        ' and index 0 picks "Keine Box".
        rooms.Items.Add(db.RoomID & " : Vertrieb") : rooms.SelectedIndex = 0
        boxes.Items.AddRange({"Keine Box", db.BoxID & " : Eingang"}) : boxes.SelectedIndex = box
        akten.Items.Add("Keine Akte") : akten.SelectedIndex = 0
    End Sub

    <Fact>
    Public Sub SavePdf_StoresTheExportedWorkbookInTheChosenBox()
        Using form = LoggedInRibbon().NewSaveForm(), answer = Answering(DialogResult.OK)
            form.Show()
            FillTheListsTheProceduresWouldFill(form, box:=1)
            Find(Of Button)(form, "PdfSaveBtn").PerformClick()
        End Using
        Dim file = Stored(name & ".pdf")
        Assert.Equal(CObj(db.RoomID), file.Room)
        Assert.Equal(CObj(db.BoxID), file.Box)
        ' A stored PDF starts with the "%PDF" signature.
        Assert.StartsWith("%PDF", Text.Encoding.ASCII.GetString(file.Bytes))
        ' The temporary PDF export is removed after the upload, and the workbook stays open.
        Assert.False(IO.File.Exists(Path.Combine(Path.GetTempPath(), name & ".pdf")))
        Assert.Equal(1, app.Workbooks.Count)
    End Sub

    <Fact>
    Public Sub SaveXlsx_AsksThenStoresTheWorkbookAndClosesIt()
        ' "No" to the question stores nothing and keeps the workbook open. The same steps answered
        ' "Yes" below store it and close it.
        Using form = LoggedInRibbon().NewSaveForm(), answer = Answering(DialogResult.No)
            form.Show()
            FillTheListsTheProceduresWouldFill(form, box:=0)
            Find(Of Button)(form, "DOCXSaveBtn").PerformClick()
        End Using
        Assert.Null(Stored(name & ".xlsx").Bytes)
        Assert.Equal(1, app.Workbooks.Count)

        Using form = LoggedInRibbon().NewSaveForm(), answer = Answering(DialogResult.Yes)
            form.Show()
            FillTheListsTheProceduresWouldFill(form, box:=0)
            Find(Of Button)(form, "DOCXSaveBtn").PerformClick()
        End Using
        Dim file = Stored(name & ".xlsx")
        ' "Keine Box" is stored as a NULL box_id_link, which comes back as DBNull.
        Assert.Equal(DBNull.Value, file.Box)
        ' An .xlsx is a zip package, so its bytes start with "PK".
        Assert.StartsWith("PK", Text.Encoding.ASCII.GetString(file.Bytes))
        Assert.Equal(0, app.Workbooks.Count)
    End Sub
End Class
