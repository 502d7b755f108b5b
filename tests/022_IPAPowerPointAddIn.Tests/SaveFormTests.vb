Imports DocumentFormat.OpenXml.Packaging
Imports IPA_PowerPointAddIn
Imports P = DocumentFormat.OpenXml.Presentation
Imports A = DocumentFormat.OpenXml.Drawing

''' <summary>The add-in as PowerPoint runs it: the host's application with an open presentation, ThisAddIn started,
''' the ribbon opening SaveForm on a database of this run; the form driven through its own buttons.</summary>
Public Class SaveFormTests
    Implements IClassFixture(Of AddInDb)

    Private ReadOnly db As AddInDb
    Private ReadOnly app As New Microsoft.Office.Interop.PowerPoint.Application()

    Public Sub New(fixture As AddInDb)
        db = fixture
        Dim file = Path.Combine(Path.GetTempPath(), "Vortrag" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".pptx")
        Using doc = PresentationDocument.Create(file, DocumentFormat.OpenXml.PresentationDocumentType.Presentation)
            Dim part = doc.AddPresentationPart()
            Dim slide = part.AddNewPart(Of SlidePart)("rId2")
            slide.Slide = New P.Slide(New P.CommonSlideData(New P.ShapeTree(New P.Shape(New P.TextBody(New A.Paragraph(New A.Run(New A.Text("Quartalszahlen"))))))))
            part.Presentation = New P.Presentation(New P.SlideIdList(New P.SlideId() With {.Id = 256UI, .RelationshipId = "rId2"}))
        End Using
        app.Presentations.Open(file)
        Dim addIn As New ThisAddIn(app)
    End Sub

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Answers every message box the form shows with the given button.</summary>
    Private Shared Function Answering(answer As DialogResult) As Timer
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                   f.DialogResult = answer
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Private Shared Sub SetToken(token As String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\IT-SCom\IPA-Suite\DesktopClient", "1", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(token, "<TOKEN_DECRYPTION_KEY>"))
    End Sub

    <Fact>
    Public Sub Probe()
        Dim rbn As New Ribbon1(db.Api())
        SetToken(db.Token)
        Using form = rbn.NewSaveForm(), t = Answering(DialogResult.OK)
            form.Show()
            Find(Of TextBox)(form, "user_txbx").Text = "anna"
            Find(Of TextBox)(form, "passwd_txbx").Text = "pw-anna"
            Find(Of Button)(form, "lgn_btn").PerformClick()
            Console.WriteLine(Find(Of Button)(form, "PdfSaveBtn").Enabled)
            For Each c In {"DoctypeCBX", "RaumCBX", "BoxCBX", "AkteCBX"}
                Console.WriteLine(c & ": " & String.Join("|", Find(Of ComboBox)(form, c).Items.Cast(Of Object)))
            Next
            Console.WriteLine(File.ReadAllText(ThisAddIn.LogFile))
        End Using
    End Sub
End Class
