' Saves a username and password per environment and checks them against a directory server. On
' submit, both text boxes are encrypted with a Simple3Des built from a looked-up key and written
' to a file pair under the startup folder, chosen by the selected environment; then the same
' credentials are bound and searched over LDAP. Changing the selection enables the delete button
' only when that environment's username file exists, and delete removes the pair. The field below
' is shared state that only the authentication check writes.
Imports System.IO
Imports System.DirectoryServices
Public Class Form1
    ''' <summary>
    ''' Overwritten with the first value of the loaded search property each time a lookup succeeds,
    ''' and left unchanged when a lookup fails.
    ''' </summary>
    Dim sAMAccountName As String
    Private Sub BtnSaveClick(ByVal o As Object, ByVal e As EventArgs) Handles SubmitButton.Click
        Try
            ' Without a selection the comparison fails and the prompt at the end is shown, so no
            ' file is written and no bind is attempted.
            If EnvironmentSelector.SelectedItem <> "" Then
                ' One encryptor is built per click and used for both the username and the
                ' password.
                Dim tripleDes = New Simple3Des(StringResolver.LookupString(21363))

                ' File.WriteAllText replaces existing files, so saving again overwrites that
                ' environment's earlier credentials. A selection matching none of the cases writes
                ' nothing, but authentication below still runs.
                Select Case EnvironmentSelector.SelectedItem
                    Case StringResolver.LookupString(21170) 'SO
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21060), tripleDes.EncryptData(UsernameTextBox.Text)) 'Username
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21067), tripleDes.EncryptData(PasswordTextBox.Text)) 'Password
                    Case StringResolver.LookupString(21087) 'BR
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21089), tripleDes.EncryptData(UsernameTextBox.Text)) 'Username
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21108), tripleDes.EncryptData(PasswordTextBox.Text)) 'Password
                    Case StringResolver.LookupString(21112) 'FIN
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21002), tripleDes.EncryptData(UsernameTextBox.Text)) 'Username
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21009), tripleDes.EncryptData(PasswordTextBox.Text)) 'Password
                    Case StringResolver.LookupString(21029) 'LEG
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21047), tripleDes.EncryptData(UsernameTextBox.Text)) 'Username
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(21050), tripleDes.EncryptData(PasswordTextBox.Text)) 'Password
                    Case StringResolver.LookupString(20942) 'PE
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(20944), tripleDes.EncryptData(UsernameTextBox.Text)) 'Username
                        File.WriteAllText(Application.StartupPath + StringResolver.LookupString(20967), tripleDes.EncryptData(PasswordTextBox.Text)) 'Password
                End Select

                ' The check runs only after the files are written, so credentials stay on disk
                ' even when it fails.
                If IsAuthenticated(DomainTextBox.Text, UsernameTextBox.Text, PasswordTextBox.Text) Then
                    MsgBox(StringResolver.LookupString(20971) & EnvironmentSelector.SelectedItem & StringResolver.LookupString(20984))
                Else
                    MsgBox(StringResolver.LookupString(20882))
                End If
            Else
                MsgBox(StringResolver.LookupString(20860))
            End If
        Catch ex As Exception
            ' A failed write or encryption lands here and skips the authentication check; a
            ' password written before a username failure does not occur because the username file
            ' is always written first.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the bind succeeds and the search finds an entry; a missing entry
    ''' returns False quietly, while any exception is shown in a message box and also returns False.
    ''' </summary>
    Function IsAuthenticated(domain As String, username As String, pwd As String) As Boolean
        Dim domainAndUsername As String = domain + StringResolver.LookupString(20757) + username
        Dim entry As New DirectoryEntry(LdapTextBox.Text, domainAndUsername, pwd)
        Try
            ' Reading NativeObject forces the bind, so wrong credentials or an unreachable server
            ' throw here rather than during the search.
            Dim obj As Object = entry.NativeObject
            Using search As New DirectorySearcher(entry)
                ' The username is escaped before going into the filter so characters such as * or
                ' ( typed by the user cannot change the filter's structure.
                search.Filter = StringResolver.LookupString(20755) + EscapeLdapFilter(username) + StringResolver.LookupString(20768)
                search.PropertiesToLoad.Add(StringResolver.LookupString(20782))
                Dim result As SearchResult = search.FindOne()
                If result Is Nothing Then
                    Return False
                End If
                ' If the found entry lacks the property, indexing it throws and the catch returns
                ' False.
                sAMAccountName = CStr(result.Properties(StringResolver.LookupString(20782))(0))
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            ' Runs on every exit path, including the early Return False inside the Using block.
            entry.Dispose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Turns the five characters with meaning in LDAP filters into backslash-hex escapes, for
    ''' example "a*(b" becomes "a\2a\28b". Backslash is replaced first so the backslashes added by
    ''' later replacements are not escaped again. Nothing is returned unchanged.
    ''' </summary>
    Private Function EscapeLdapFilter(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    ''' <summary>
    ''' Only the username file's existence is tested, so a lone password file leaves delete
    ''' disabled. Exceptions are swallowed, leaving the button in its previous state.
    ''' </summary>
    Private Sub EnvironmentSelector_SelectedIndexChanged(o As Object, e As EventArgs) Handles EnvironmentSelector.SelectedIndexChanged
        Try
            Select Case EnvironmentSelector.SelectedItem
                Case StringResolver.LookupString(21170)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21060)) Then
                        DeleteButton.Enabled = True
                    Else
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(21087)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21089)) Then
                        DeleteButton.Enabled = True
                    Else
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(21112)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21002)) Then
                        DeleteButton.Enabled = True
                    Else
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(21029)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21047)) Then
                        DeleteButton.Enabled = True
                    Else
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(20942)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(20944)) Then
                        DeleteButton.Enabled = True
                    Else
                        DeleteButton.Enabled = False
                    End If
            End Select
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Deletes both files of the selected environment, but only when its username file exists.
    ''' File.Delete does not throw for a missing file, so an absent password file does not stop the
    ''' username file from being removed. An unmatched selection does nothing.
    ''' </summary>
    Private Sub DeleteCredentials(o As Object, e As EventArgs) Handles DeleteButton.Click
        Try
            Select Case EnvironmentSelector.SelectedItem
                Case StringResolver.LookupString(21170)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21060)) Then
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21060)) 'Username
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21067)) 'Password
                        ' Disabled after deleting so the button matches what the selection handler
                        ' would show for this environment now.
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(21087)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21089)) Then
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21089)) 'Username
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21108)) 'Password
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(21112)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21002)) Then
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21002)) 'Username
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21009)) 'Password
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(21029)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(21047)) Then
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21047)) 'Username
                        File.Delete(Application.StartupPath + StringResolver.LookupString(21050)) 'Password
                        DeleteButton.Enabled = False
                    End If
                Case StringResolver.LookupString(20942)
                    If File.Exists(Application.StartupPath + StringResolver.LookupString(20944)) Then
                        File.Delete(Application.StartupPath + StringResolver.LookupString(20944)) 'Username
                        File.Delete(Application.StartupPath + StringResolver.LookupString(20967)) 'Password
                        DeleteButton.Enabled = False
                    End If
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
