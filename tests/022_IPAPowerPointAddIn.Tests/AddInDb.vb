Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, ipa), made from 020's schema file, with an
''' account, a user with a log-in token, and a doctype, room, box and case file (Akte) for the save dialog's lists.</summary>
Public Class AddInDb
    Implements IDisposable

    Public ReadOnly Name As String = "tadd" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Public ReadOnly Secret As String = Guid.NewGuid().ToString("N")
    Public ReadOnly Token As String = Guid.NewGuid().ToString("N")
    Public AccountID, UserID, DoctypeID, RoomID, BoxID, AkteID As Integer

    Public Sub New()
        Run(Nothing, "CREATE DATABASE `" & Name & "`",
            "CREATE USER '" & Name & "'@'%' IDENTIFIED BY '" & Secret & "'", "CREATE USER '" & Name & "'@'localhost' IDENTIFIED BY '" & Secret & "'",
            "GRANT ALL ON `" & Name & "`.* TO '" & Name & "'@'%'", "GRANT ALL ON `" & Name & "`.* TO '" & Name & "'@'localhost'")
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ipadb_schema.sql"))
        Run(Name, schema.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(s) String.Join(vbLf, s.Split(ControlChars.Lf).Where(Function(l) Not l.TrimStart().StartsWith("--")))).
            Where(Function(s) s.Trim() <> "" AndAlso Not s.Trim().StartsWith("CREATE DATABASE") AndAlso Not s.Trim().StartsWith("USE ") AndAlso Not s.Contains(" docs.")).ToArray())
        AccountID = Insert("INSERT INTO accounts (accountname, password) VALUES ('acc', 'x')")
        UserID = Insert("INSERT INTO Users (Username, Password, Branch, Status) VALUES ('anna', 'pw-anna', '" & AccountID & "', 1)")
        Insert("INSERT INTO Admintokens (Token, UserID, AccountID) VALUES ('" & Token & "', '" & UserID & "', " & AccountID & ")")
        DoctypeID = Insert("INSERT INTO doctypes (name, DeleteAfter, accountsID) VALUES ('Angebot', '0', " & AccountID & ")")
        RoomID = Insert("INSERT INTO rooms (roomname, accountid) VALUES ('Vertrieb', " & AccountID & ")")
        BoxID = Insert("INSERT INTO boxes (Boxname, accountid) VALUES ('Eingang', " & AccountID & ")")
        AkteID = Insert("INSERT INTO akten (accountid, OwnerID, Name) VALUES (" & AccountID & ", " & UserID & ", 'Kunde A')")
        Run(Name, "INSERT INTO partner (accountid, passphrase) VALUES (" & AccountID & ", 'k7')")
        Run(Name, "INSERT INTO akten_accounts (ObjectID, AccountID) VALUES (" & AkteID & ", " & AccountID & ")")
    End Sub

    ''' <summary>An API connected to this database, as the host hands it to the ribbon.</summary>
    Public Function Api() As ipa_api.sellenex.ipadbconnect.IPA_API
        Dim ipa As New ipa_api.sellenex.ipadbconnect.IPA_API()
        Assert.True(ipa.SetLocalDB("127.0.0.1", 3306, Name, Secret, Name, False))
        Return ipa
    End Function

    Public Function Scalar(sql As String) As Object
        Using con As New MySqlConnection(ConnectionString(Name)), cmd As New MySqlCommand(sql, con)
            con.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Function Insert(sql As String) As Integer
        Return CInt(Scalar(sql & "; SELECT LAST_INSERT_ID()"))
    End Function

    Private Shared Function ConnectionString(database As String) As String
        Return "Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test" & If(database Is Nothing, "", ";Database=" & database)
    End Function

    Private Shared Sub Run(database As String, ParamArray sql As String())
        Using con As New MySqlConnection(ConnectionString(database))
            con.Open()
            For Each s In sql
                Using cmd As New MySqlCommand(s, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Run(Nothing, "DROP USER IF EXISTS '" & Name & "'@'%'", "DROP USER IF EXISTS '" & Name & "'@'localhost'", "DROP DATABASE IF EXISTS `" & Name & "`")
    End Sub
End Class
