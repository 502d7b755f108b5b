Imports System.ComponentModel
Imports System.Text
Imports GdPicture14
Imports ipa_api.sellenex.ipadbconnect

Module DocStoreMigrator

    ''' <summary>
    ''' One API instance is shared by Main, which configures and authenticates it, and by the
    ''' background work, which later runs the conversion on it.
    ''' </summary>
    Dim ipa_api_ As New ipa_api.sellenex.ipadbconnect.IPA_API
    Dim isAuthenticated As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach DoWork and RunWorkerCompleted to
    ''' this worker.
    ''' </summary>
    Private WithEvents dobackgroundworker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Starts True and only DoWork ever sets it to False, so one failed result or exception is
    ''' enough to show the incomplete message.
    ''' </summary>
    Dim bIsOK As Boolean = True
    Dim isRunning As Boolean = True
    Sub Main()

        Dim t = "Ingrese el usuario: "
        Console.Write(t)
        Dim usuario = Console.ReadLine()
        Dim username As String = usuario
        Dim r As String = ReadPassword()
        Dim pass As String = r
        Console.WriteLine()
        ' GetValue returns the given default, such as "1433" for the port, when the value name is
        ' missing under an existing key.
        Dim user = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ZentaTix\CloudDcumentsStore", "UserDB", "itscom")
        Dim puerto = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ZentaTix\CloudDcumentsStore", "Port", "1433")
        Dim server = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ZentaTix\CloudDcumentsStore", "serverName", "")
        Console.WriteLine("DB = " & user & " en servidor local puerto " & puerto)

        Console.WriteLine()

        ' Runs after the registry reads, so those lines print even for empty input. An empty user
        ' or password ends the program without a message.
        If String.IsNullOrEmpty(username) Or String.IsNullOrEmpty(pass) Then
            Return
        End If

        ' CInt turns the port value into an integer. A non-numeric registry value throws here,
        ' before authentication.
        ipa_api_.SetLocalDB(user, CInt(puerto), "itscom", "itscom", "itscom.local", False)
        isAuthenticated = ipa_api_.Authenticate(username, pass)

        If Not isAuthenticated Then
            Console.WriteLine("Usuario o clave incorrecta")
            Console.ReadKey()
            Return
        End If

        ' The count is only shown to the user. The conversion below does not receive it.
        Dim count = ipa_api_.GetAllDocsOfAccount.ResultList.Count

        Console.WriteLine(count & " documentos en file system" & vbNewLine & "Desea iniciar copia a base de datos? (si para aceptar)")
        ' The answer is lowercased, so "SI" or "Si" also start the copy. Any other answer,
        ' including an empty line, cancels.
        Dim empezar = Console.ReadLine().ToLower
        If empezar <> "si" Then
            Console.WriteLine()
            Console.WriteLine("Cancelado por el usuario")
            Console.ReadKey()
            Return
        End If
        Console.WriteLine()
        Console.WriteLine("Copiando: Porfavor espere...")
        Console.WriteLine()
        ' The position is saved so each pass of the loop below redraws its dots at the same spot.
        Dim currentCursorLeft = Console.CursorLeft
        Dim currentCursorTop = Console.CursorTop
        dobackgroundworker.RunWorkerAsync()


        ' Each pass takes about 1.5 seconds (three 500 ms sleeps), and isRunning is checked only
        ' at the top, so the result can appear up to 1.5 seconds after the worker finishes.
        While isRunning
            Console.SetCursorPosition(currentCursorLeft, currentCursorTop)
            Console.Write("   ")
            Console.SetCursorPosition(currentCursorLeft, currentCursorTop)
            Console.Write(".")
            Threading.Thread.Sleep(500)
            Console.Write(".")
            Threading.Thread.Sleep(500)
            Console.Write(".")
            Threading.Thread.Sleep(500)
        End While

        Console.WriteLine()

        If bIsOK Then
            Console.WriteLine()
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine("Copia terminada con exito, presione cualquir tecla")
        Else
            Console.WriteLine()
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("Proceso Incompleto")

        End If

        Console.ReadKey()

    End Sub
    ''' <summary>
    ''' Polls every 50 ms for a key without echoing it and returns the text on Enter. Only character
    ''' codes 32 to 126 are kept, each shown as replacementCharacter, so a key such as 'ñ' (241) is
    ''' silently dropped.
    ''' </summary>
    Private Function ReadPassword(Optional replacementCharacter As Char = "*"c) As String

        ' Variables
        Dim password As String = String.Empty
        Dim pressedKey As ConsoleKeyInfo

        ' Store Key in Variable
        Dim builder As New StringBuilder()

        ' Tell the User
        Console.Write("Enter Password: ")

        ' Loop Until Enter is Pressed
        Do

            ' Loop Until Key is Pressed
            While Not Console.KeyAvailable
                ' Wait 50ms
                Threading.Thread.Sleep(50)
            End While

            ' Store Key Info in Variable
            pressedKey = Console.ReadKey(True)

            ' Handle Key Presses
            If pressedKey.Key = ConsoleKey.Enter Then ' Done
                Console.WriteLine()

                Return builder.ToString()

            ElseIf pressedKey.Key = ConsoleKey.Backspace Then ' Remove last character

                ' This guard stops Backspace on an empty entry from erasing prompt text.
                If builder.Length > 0 Then

                    builder.Length -= 1

                    ' The first backspace moves left, the space blanks the mask character, and the
                    ' second backspace leaves the cursor there for the next key.
                    Console.Write(vbBack + " " + vbBack)

                End If

            ElseIf Asc(pressedKey.KeyChar) < 32 Then ' Exclude control characters

            ElseIf Asc(pressedKey.KeyChar) > 126 Then ' Exclude non-ASCII characters

            Else ' If none of the if statements returned, append character

                ' Append Character to StringBuilder
                builder.Append(pressedKey.KeyChar)

                ' Output Replacement Character
                Console.Write(replacementCharacter)

            End If

        Loop
    End Function

    Sub RegisterLicense()
        Try
            Dim oLicenseManager As GdPicture14.LicenseManager
            oLicenseManager = New GdPicture14.LicenseManager()

            oLicenseManager.RegisterKEY("YOUR_GDPICTURE_LICENSE_KEY")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. A result with Success False or an exception both mark the copy as
    ''' failed through bIsOK.
    ''' </summary>
    Private Sub dobackgroundworker_DoWork(sender As Object, e As DoWorkEventArgs) Handles dobackgroundworker.DoWork

        Try
            Try
                Dim aux = ipa_api_.ConvertFileDocStoreToDBDocStore()
                If Not aux.Success Then
                    bIsOK = False
                End If

            Catch ex As Exception
                bIsOK = False
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Raised after DoWork returns, whatever its outcome. Clearing isRunning lets Main's loop exit
    ''' and print the result.
    ''' </summary>
    Private Sub dobackgroundworker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles dobackgroundworker.RunWorkerCompleted
        Try
            isRunning = False
        Catch ex As Exception
        End Try
    End Sub

End Module
