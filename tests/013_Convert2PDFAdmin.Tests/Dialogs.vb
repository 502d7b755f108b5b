' Answers the modal dialogs the admin program opens, as a user would: the given texts are typed, one per dialog, into
' a file dialog's name box or an input box, then the dialog's confirming button is pressed (message boxes: OK / Yes).
Imports System.Reflection
Imports System.Windows.Forms

Friend Class DialogAnswers
    Implements IDisposable

    Private ReadOnly tick As New Timer With {.Interval = 300}
    Private ReadOnly texts As New Queue(Of String)
    Public Property Answered As Integer
    ''' <summary>The texts of the message boxes answered (Mono's message box keeps it in msgbox_text).</summary>
    Public ReadOnly Property Shown As New List(Of String)

    Public Sub New(ParamArray typed() As String)
        For Each t In typed
            texts.Enqueue(t)
        Next
        AddHandler tick.Tick, AddressOf Answer
        tick.Start()
    End Sub

    Private Shared Function AllControls(c As Control) As List(Of Control)
        Dim l As New List(Of Control)
        For Each k As Control In c.Controls
            l.Add(k)
            l.AddRange(AllControls(k))
        Next
        Return l
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not f.Modal OrElse Not f.Visible Then Continue For
            Dim cs = AllControls(f)
            Dim box As Control = cs.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            If box Is Nothing Then box = cs.OfType(Of TextBox)().FirstOrDefault()
            If box IsNot Nothing AndAlso texts.Count > 0 Then box.Text = texts.Dequeue()
            Dim ok = cs.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Open" OrElse b.Text = "OK" OrElse b.Text = "Yes")
            If ok Is Nothing Then Continue For
            Answered += 1
            Dim msg = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If msg IsNot Nothing Then Shown.Add(CStr(msg.GetValue(f)))
            GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ok, {EventArgs.Empty})
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tick.Stop()
        tick.Dispose()
    End Sub

End Class

Friend Module Program013
    ''' <summary>The program's default Form1 (My.Forms.Form1), which the dialogs write their results into.</summary>
    Public Function DefaultForm1() As Convert2PDF_Admin.Form1
        Dim asm = GetType(Convert2PDF_Admin.Form1).Assembly
        Dim forms = asm.GetType("Convert2PDF_Admin.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty("Form1").GetValue(forms), Convert2PDF_Admin.Form1)
    End Function

    ''' <summary>A file name inside the program folder as the dialogs build it (Application.StartupPath &amp; "\name").</summary>
    Public Function BesideProgram(name As String) As String
        Return Application.StartupPath & "\" & name
    End Function
End Module
