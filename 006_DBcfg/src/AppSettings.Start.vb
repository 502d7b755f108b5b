Imports System.Management

Partial Friend Module AppSettings

    ' Start: the menu, then the job named on the command line with its folder or file:
    '   migrate <dir> | repair <dir> | install | backup <serverFolder> [backupFolder] | restore <dumpPath> [binPath]
    ' -server, -port, -user and -password set the connection in place of the defaults.
    Sub Main()
        Dim jobArgs As New List(Of String)
        For i As Integer = 1 To _commandLineArgs.Length - 1
            Select Case _commandLineArgs(i).ToLower()
                Case "-server" : i += 1 : ServerName = _commandLineArgs(i)
                Case "-port" : i += 1 : PortNumber = CInt(_commandLineArgs(i))
                Case "-user" : i += 1 : UserId = _commandLineArgs(i)
                Case "-password" : i += 1 : Password = _commandLineArgs(i)
                Case Else : jobArgs.Add(_commandLineArgs(i))
            End Select
        Next
        PrintBanner()
        If jobArgs.Count = 0 Then Return
        Select Case jobArgs(0).ToLower()
            Case "migrate" : StartSetupLocal(jobArgs(1))
            Case "repair" : StartSetup(jobArgs(1))
            Case "install" : RunFullInstall()
            Case "backup" : If jobArgs.Count > 2 Then RunBackup(jobArgs(1), jobArgs(2)) Else RunBackup(jobArgs(1))
            Case "restore" : If jobArgs.Count > 2 Then RestoreDatabase(jobArgs(1), jobArgs(2)) Else RestoreDatabase(jobArgs(1))
        End Select
    End Sub

    ' Full path of the running program with this file name (WMI Win32_Process), Nothing when none runs.
    Private Function ReadWmiValue(name As String) As String
        Try
            Using searcher As New ManagementObjectSearcher("SELECT ExecutablePath FROM Win32_Process WHERE Name = '" & name.Replace("'", "''") & "'")
                For Each item As ManagementObject In searcher.Get()
                    If item("ExecutablePath") IsNot Nothing Then Return CStr(item("ExecutablePath"))
                Next
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Module
