''' <summary>
''' Supplies database settings: a fixed database name, plus a user name and password decrypted
''' through one shared Cryptography instance. GetUid and GetPassword also write the selected mode
''' into MainWindow.IsCloud, so calling them changes shared state. Every getter turns an exception
''' into an empty string.
''' </summary>
Public Class SettingsManager

    Dim isCloud As Integer
    Dim crypto As New Cryptography("ENCRYPT_KEY")

    ''' <summary>
    ''' The mode defaults to 0. A value other than 0 or 1 matches no Case, so GetUid and GetPassword
    ''' return Nothing rather than a string.
    ''' </summary>
    Sub New(Optional _isCloud As Integer = 0)
        isCloud = _isCloud
    End Sub
    Public Function GetDatabase() As String

        Try
            Dim db = "DB_NAME_CLOUD"
            Return db
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Function GetUid() As String
        Try
            Select Case isCloud
                Case 0
                    MainWindow.IsCloud = 0
                    Dim DB_USER_CLOUD = "DB_USER_CLOUD"
                    ' If DecryptData throws, the Catch returns an empty string, so callers cannot
                    ' tell a failure from an empty credential.
                    Return crypto.DecryptData(DB_USER_CLOUD)
                Case 1
                    MainWindow.IsCloud = 1
                    Dim DB_USER_CLOUD2 = "DB_USER_CLOUD"
                    Return crypto.DecryptData(DB_USER_CLOUD2)
            End Select
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetPassword() As String
        Try
            Select Case isCloud
                Case 0
                    MainWindow.IsCloud = 0
                    Dim db_pass_cloud = "DB_PASS_CLOUD"
                    Return crypto.DecryptData(db_pass_cloud)
                Case 1
                    MainWindow.IsCloud = 1
                    Dim db_pass_cloud2 = "DB_PASS_CLOUD"
                    Return crypto.DecryptData(db_pass_cloud2)
            End Select
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' The two values are encrypted one at a time and returned in argument order: index 0 holds
    ''' val1 and index 1 holds val2.
    ''' </summary>
    Public Function _encrypt(val1 As String, val2 As String) As List(Of String)

        Dim a As New List(Of String)
        a.Add(crypto.EncryptData(val1))
        a.Add(crypto.EncryptData(val2))
        Return a

    End Function

End Class
