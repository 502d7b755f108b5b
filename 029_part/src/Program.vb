' Console tool that moves locally stored documents and their versions into a database. It
' registers an imaging-library license, asks for a user name and a masked password, and reads the
' database connection settings from the machine registry. It then points the shared API object at
' either a local or a cloud database, authenticates, shows the account's document count and waits
' for a confirmation reply. After that, a BackgroundWorker runs the two conversion calls while the
' main thread animates a status line. The module-level flags carry the result back: the worker's
' completion clears isRunning, which ends the animation, and isSuccess chooses the green or red
' closing message.
Imports System
Imports System.ComponentModel
Imports GdPicture14
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.enums

Imports System.Collections.Generic
Imports System.Linq
Imports System.Text

Module Program

    ''' <summary>
    ''' One API instance is shared by Main and the worker thread, so it must be configured and
    ''' authenticated before RunWorkerAsync is called.
    ''' </summary>
    Private dbApi As ipa_api.sellenex.ipadbconnect.IPA_API = New ipa_api.sellenex.ipadbconnect.IPA_API

    Private isAuthenticated As Boolean = False
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach DoWork and RunWorkerCompleted to
    ''' this worker.
    ''' </summary>
    Private WithEvents worker As BackgroundWorker = New BackgroundWorker

    ''' <summary>
    ''' Written by Worker_DoWork and read by Main only after isRunning has gone False.
    ''' </summary>
    Private isSuccess As Boolean = True
    Private isRunning As Boolean = True
    Private accountSettings As GlobalAccountSettings = New GlobalAccountSettings

    Sub Main()


        RegisterLicense()

        Console.Write("bytesString")

        Dim luser As String = Console.ReadLine

        Dim lpass As String = getPassword("*"c)

        Console.WriteLine()

        Dim litems As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\" & "Software\WOW6432Node\mivora\datastore" _
                                                , "databaseinstance" _
                                                , "bytesString")
        Dim ldbname As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\" & "Software\WOW6432Node\mivora\datastore" _
                                                , "databasename" _
                                                , "bytesString")

        Dim lCloudID As Integer = 0

        ' If the key does not exist, GetValue returns Nothing, which CType turns into 0 and so
        ' selects the local database below.
        lCloudID = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\" & "Software\WOW6432Node\mivora\datastore" _
                                        , "datastorecloudconnection" _
                                        , "numberstring"), Integer)

        Console.WriteLine("bytesString" & litems & "bytesString" & ldbname & "bytesString" & lCloudID & "bytesString")
        Console.WriteLine()


        ' An empty name or password ends the program before any database call is made.
        If String.IsNullOrEmpty(luser) Or String.IsNullOrEmpty(lpass) Then : Exit Sub : End If

        ' A cloud id of 0 means the local instance and database name from the registry are used;
        ' any other value is passed as a cloud connection id.
        If lCloudID = 0 Then
            Dim llResult = dbApi.SetLocalDB(CStr(litems), CType(ldbname, Integer), True)
        Else
            Dim llResult = dbApi.SetCloudDB(lCloudID)
        End If

        isAuthenticated = dbApi.Authenticate(luser, lpass)
        If Not isAuthenticated Then
            Console.WriteLine("bytesString")
            Console.ReadKey()
            Exit Sub
        End If

        ' Item(0) requires the settings call to return at least one entry.
        accountSettings = CType(dbApi.GetGlobalAccountSettings.ResultObjectList.Item(0), GlobalAccountSettings)

        Dim lIntDocNo = dbApi.GetAllDocsOfAccount.ResultList.Count

        Console.WriteLine("bytesString" & lIntDocNo & "bytesString")

        ' The reply is lowercased before the comparison, and any other answer exits before any
        ' conversion starts.
        If Console.ReadLine.ToLower <> "bytesString" Then

            Console.WriteLine()
            Console.WriteLine("bytesString")
            Console.ReadKey()
            Exit Sub


        End If

        Console.WriteLine()
        Console.WriteLine("bytesString")
        Console.WriteLine()

        ' The cursor position is saved so each pass redraws the animation in the same place.
        Dim llCol As Integer = Console.CursorLeft
        Dim llRow As Integer = Console.CursorTop

        worker.RunWorkerAsync()

        ' The flag is checked only once per pass, which takes about 1.5 s (three 500 ms sleeps),
        ' so the end can lag by up to that long.
        While isRunning

            Console.SetCursorPosition(llCol, llRow)
            Console.Write("bytesString")
            Console.SetCursorPosition(llCol, llRow)
            Console.Write("bytesString")
            System.Threading.Thread.Sleep(500)
            Console.Write("bytesString")
            System.Threading.Thread.Sleep(500)
            Console.Write("bytesString")
            System.Threading.Thread.Sleep(500)

        End While

        Console.WriteLine()

        If isSuccess Then

            Console.WriteLine()
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine("bytesString")

        Else

            Console.WriteLine()
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("bytesString")

        End If

        Console.ReadKey()

    End Sub

    ''' <summary>
    ''' Keys are read without echo, and the mask character is shown once for each accepted key;
    ''' Backspace drops the last character, and Enter returns the collected text.
    ''' </summary>
    Private Function getPassword(Optional mask As Char = "*"c) As String

        getPassword = String.Empty

        Dim llSb As StringBuilder = New StringBuilder

        Dim keyInfo As ConsoleKeyInfo

        Console.Write("bytesString")

' The loop sleeps in 50 ms steps until a key is waiting, and every handled key except Enter jumps
' back to this label.
Done:   While (Not Console.KeyAvailable)
            System.Threading.Thread.Sleep(50)
            GoTo Done
        End While

        keyInfo = Console.ReadKey(True)

        ' Handle each key input (only allowing printable characters):
        If keyInfo.Key = ConsoleKey.Enter Then

            Console.WriteLine()

        Else

            If keyInfo.Key = ConsoleKey.Backspace Then
                If llSb.Length > 0 Then
                    llSb.Length -= 1
                    Console.Write("bytesString")
                End If
                GoTo Done

            Else

                ' Only ASCII 32 through 126 is kept, so Tab (9) or an arrow key is silently
                ' ignored.
                If Asc(keyInfo.KeyChar) >= 32 AndAlso Asc(keyInfo.KeyChar) <= 126 Then
                    llSb.Append(keyInfo.KeyChar)
                    Console.Write(mask)
                End If

                GoTo Done

            End If

        End If

        Return llSb.ToString()

    End Function

    ''' <summary>
    ''' Any exception is swallowed, so a failed registration never stops the program.
    ''' </summary>
    Public Sub RegisterLicense()

        Try

            Dim regRepair As New GdPicture14.LicenseManager
            regRepair.RegisterKEY("LICENSE_KEY_PLACEHOLDER")

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles worker.DoWork

        Try

            ' Files are converted first, then versions, in that fixed order.
            Dim lResult = dbApi.ConvertLocalFilesToDBwithoutVersions
            Dim lResult2 = dbApi.ConvertLocalVersionsToDBVersions

            Dim lLogStr As String = "bytesString" & Now() & "bytesString" & lResult.ResultMessage &
                                   "bytesResultString" & lResult2.ResultMessage
            ' The log file in the application's base directory is overwritten on each run.
            IO.File.WriteAllText(AppDomain.CurrentDomain.BaseDirectory & "bytesString", lLogStr)

            ' If either call fails, the run counts as failed; an exception counts as failed too.
            If lResult2.Success = False Or lResult.Success = False Then

                isSuccess = False

            Else

                isSuccess = True

            End If

        Catch ex As Exception

            isSuccess = False

        End Try

    End Sub

    Private Sub Worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted

        Try

            ' This runs after DoWork finishes, even when DoWork caught an exception, which
            ' releases Main's wait loop.
            isRunning = False

        Catch ex As Exception
        End Try

    End Sub

End Module
