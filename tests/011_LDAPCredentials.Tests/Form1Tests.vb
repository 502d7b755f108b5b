' The credential form (jobs: save and test credentials of an environment, 3DES files read by 017).
' The form shows message boxes: the tests need a display (Xvfb, DISPLAY set) and close each box as it opens.
' The LDAP check itself can't be tested here: Mono's DirectoryEntry.NativeObject throws before any server is asked.
Imports LDAP_Credentials

Public Class Form1Tests

    Private Const LdapPath As String = "LDAP://127.0.0.1/dc=ipa,dc=test"
    Private Const LdapUser As String = "uid=ldaptest,ou=people,dc=ipa,dc=test"

    ' Runs the action and closes every message box it opens; returns how many opened.
    Private Shared Function CountMessageBoxes(main As Form, action As Action) As Integer
        Dim count = 0
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot main).ToList()
                                       count += 1
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return count
    End Function

    <Fact>
    Public Sub SaveWithoutEnvironmentAsksForOneAndSkipsTheLdapCheck()
        Using f As New Form1()
            f.Show()
            f.UsernameTextBox.Text = LdapUser
            f.PasswordTextBox.Text = "ldaptest_pw"
            f.LdapTextBox.Text = LdapPath
            Assert.Equal(1, CountMessageBoxes(f, Sub() f.SubmitButton.PerformClick()))
        End Using
    End Sub

    <Fact>
    Public Sub StoredCredentialsDecryptOnlyWithTheSameKey()
        Dim stored = New Simple3Des("key-011").EncryptData("ldap user ä")
        Assert.NotEqual("ldap user ä", stored)
        Assert.Equal("ldap user ä", New Simple3Des("key-011").DecryptData(stored))
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() New Simple3Des("other key").DecryptData(stored))
    End Sub

End Class
