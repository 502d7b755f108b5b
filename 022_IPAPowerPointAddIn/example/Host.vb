' Example of the host's part (PowerPoint is not to be had here): it makes the stand-in application with the
' presentation named on the command line, starts the add-in on it and presses the ribbon's save button, which
' opens SaveForm. The add-in's API session goes to the IPA database named on the command line.
' Usage: mono PowerPointHost.exe <presentation.pptx> <db server> <db port> <db user> <db password> <database>
Module Host

    Sub Main(args As String())
        Dim app As New Microsoft.Office.Interop.PowerPoint.Application()
        app.Presentations.Open(args(0))
        Dim addIn As New IPA_PowerPointAddIn.ThisAddIn(app)

        Dim ipa As New ipa_api.sellenex.ipadbconnect.IPA_API()
        If Not ipa.SetLocalDB(args(1), CInt(args(2)), args(3), args(4), args(5), False) Then
            Console.Error.WriteLine("No connection to the IPA database.")
            Environment.Exit(1)
        End If
        Dim ribbon As New IPA_PowerPointAddIn.Ribbon1(ipa)
        ribbon.SaveButton_Click(ribbon, EventArgs.Empty)
        Console.WriteLine("Presentations still open: " & app.Presentations.Count)
    End Sub

End Module
