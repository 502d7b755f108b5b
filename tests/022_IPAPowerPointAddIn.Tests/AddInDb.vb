Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, ipa), made from 020's schema file, with an
''' account, a user with a log-in token, and a doctype, room, box and case file (Akte) for the save dialog's lists.
''' The add-in's API logs in to it as ipatoken.</summary>
Public Class AddInDb
    Implements IDisposable

    Public ReadOnly Name As String = "tadd" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Public ReadOnly Token As String = Guid.NewGuid().ToString("N")
    Public AccountID, UserID, DoctypeID, RoomID, BoxID, AkteID As Integer

    Public Sub New()
        Run(Nothing, "CREATE DATABASE `" & Name & "`")
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ipadb_schema.sql"))
        Run(Name, schema.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(s) String.Join(vbLf, s.Split(ControlChars.Lf).Where(Function(l) Not l.TrimStart().StartsWith("--")))).
            Where(Function(s) s.Trim() <> "" AndAlso Not s.Trim().StartsWith("CREATE DATABASE") AndAlso Not s.Trim().StartsWith("USE ") AndAlso Not s.Contains(" docs.")).ToArray())
        AccountID = Insert("INSERT INTO accounts (accountname, password) VALUES ('acc', 'x')")
        UserID = Insert("INSERT INTO Users (Username, Password, Branch, Status) VALUES ('anna', 'pw-anna', @p0, 1)", AccountID)
        Insert("INSERT INTO Admintokens (Token, UserID, AccountID) VALUES (@p0, @p1, @p2)", Token, UserID, AccountID)
        DoctypeID = Insert("INSERT INTO doctypes (name, DeleteAfter, accountsID) VALUES ('Angebot', '0', @p0)", AccountID)
        RoomID = Insert("INSERT INTO rooms (roomname, accountid) VALUES ('Vertrieb', @p0)", AccountID)
        BoxID = Insert("INSERT INTO boxes (Boxname, accountid) VALUES ('Eingang', @p0)", AccountID)
        AkteID = Insert("INSERT INTO akten (accountid, OwnerID, Name) VALUES (@p0, @p1, 'Kunde A')", AccountID, UserID)
        Insert("INSERT INTO partner (accountid, passphrase) VALUES (@p0, 'k7')", AccountID)
        Insert("INSERT INTO akten_accounts (ObjectID, AccountID) VALUES (@p0, @p1)", AkteID, AccountID)
    End Sub

    ''' <summary>An API connected to this database, as the host hands it to the ribbon.</summary>
    Public Function Api() As ipa_api.sellenex.ipadbconnect.IPA_API
        Dim ipa As New ipa_api.sellenex.ipadbconnect.IPA_API()
        Assert.True(ipa.SetLocalDB("127.0.0.1", 3306, "ipatoken", "ipatoken", Name, False))
        Return ipa
    End Function

    ''' <summary>The first value the statement returns; the values go in as its parameters @p0, @p1, ...</summary>
    Public Function Scalar(sql As String, ParamArray values As Object()) As Object
        Using con As New MySqlConnection(ConnectionString(Name)), cmd As New MySqlCommand(sql, con)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            con.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Function Insert(sql As String, ParamArray values As Object()) As Integer
        Return CInt(Scalar(sql & "; SELECT LAST_INSERT_ID()", values))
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
        Run(Nothing, "DROP DATABASE IF EXISTS `" & Name & "`")
    End Sub
End Class
