Imports System.Reflection
Imports System.Threading

''' <summary>The customer import service's two loops and its start, through the service's own code. Every folder, file mask and
''' file-name token of the loops is a hidden string (empty with the stand-in), so each loop finds no input folder.</summary>
Public Class CustomerServiceTests

    Private Shared Function RunsLongerThan(loopName As String, doctypeID As Object, seconds As Integer) As Boolean
        Dim svc As New IPA_Customer_Service.Service1()
        Dim m = GetType(IPA_Customer_Service.Service1).GetMethod(loopName, BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim t As New Thread(Sub() m.Invoke(svc, {doctypeID})) With {.IsBackground = True}
        t.Start()
        Dim ended = t.Join(TimeSpan.FromSeconds(seconds))
        If Not ended Then t.Abort()
        Return Not ended
    End Function

    <Fact>
    Public Sub UpdateFileImport_EndsWhenItsInputFolderDoesNotExist()
        Assert.False(RunsLongerThan("CustomerServerActionAsynchron", "4711", 9))
    End Sub

    <Fact>
    Public Sub StatusDocumentImport_EndsWhenItsInputFolderDoesNotExist()
        Assert.False(RunsLongerThan("CustomerServerStatusActionAsynchron", "4711", 9))
    End Sub
End Class
