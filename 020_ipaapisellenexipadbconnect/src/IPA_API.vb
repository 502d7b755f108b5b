' Runs account-scoped database operations: Authenticate looks up the account and stores its id in
' AccountID, and every later query or delete filters on that stored id. All SQL is built as
' strings, passed through Encoder.EncryptData and handed to dbc. Commands go either through db,
' which returns raw field lists, or through dbLogging, which returns an OperationalResult and
' turns exceptions into a failed result. Calls depend on order: until Authenticate succeeds,
' AccountID stays -1, so queries match only rows with accountid -1. Account creation and the
' selective wipe require a fixed key string in their hidden parameter.
Imports System.Threading
Imports connect.sellenex.connect
Imports pelvozo.logging
Partial Public Class IPA_API

    ''' <summary>
    ''' Set by Authenticate to the matched account id and reset to -1 on failure. Every query below
    ''' embeds it as the accountid filter, so calling them before a successful login targets id -1.
    ''' </summary>
    Private AccountID As Integer = -1
    Dim dbc As connect.sellenex.connect.DBConnector
    ''' <summary>
    ''' Gates Authenticate: while False the lookup is skipped and authentication fails.
    ''' </summary>
    Private localdb = False

    ''' <summary>
    ''' Applied to every command string in db and dbLogging before it reaches dbc.
    ''' </summary>
    Private Encoder As New Cryptography("<ENCODER_KEY_PLACEHOLDER>", "<SHARED_IV_PLACEHOLDER>")
    Private ExportImportDecoder As New Cryptography("<EXPORT_IMPORT_KEY_PLACEHOLDER>", "<SHARED_IV_PLACEHOLDER>")

    Private UserID As Integer = -1

    ''' <summary>
    ''' exec selects the call: 1 returns the fields dbc yields, and 2 executes and returns an empty
    ''' list. Any other value returns an empty list without touching dbc.
    ''' </summary>
    Private Function db(ByVal command As String, ByVal exec As Integer) As List(Of String)
        Dim d As New List(Of String)
        Select Case exec
            Case 1
                d = dbc.GetAllFields(Encoder.EncryptData(command))
            Case 2
                dbc.Execute(Encoder.EncryptData(command))

        End Select

        Return d

    End Function

    ''' <summary>
    ''' Uses the same exec codes as db but returns dbc's OperationalResult. An exception becomes a
    ''' result with Success False, HasException True and the exception message, so callers inspect
    ''' the result rather than catching. Any other exec value returns a fresh default result.
    ''' </summary>
    Private Function dbLogging(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Dim d As New OperationalResult(Of String)
        Try


            Select Case exec
                Case 1
                    d = dbc.GetAllFieldsLogging(Encoder.EncryptData(command))
                Case 2
                    d = dbc.ExecuteLogging(Encoder.EncryptData(command))

            End Select
        Catch ex As Exception
            d.ExceptionMessage = ex.Message
            d.Success = False
            d.HasException = True
        End Try
        Return d
    End Function
    Sub New()
    End Sub

    ''' <summary>
    ''' On a miss, it waits one second and repeats the same lookup once before giving up, so a
    ''' failed attempt takes at least a second. The first returned id is converted with CInt into
    ''' AccountID.
    ''' </summary>
    Public Function Authenticate(ByVal username As String, password As String) As Boolean
        If localdb = True Then
            Dim t = db("SELECT id FROM accounts WHERE accountname = " & sqlize(username) & " and password = " & sqlizePassword(password) & " LIMIT 1", 1)

            If t.Count > 0 Then
                AccountID = CInt(t(0))
                Return True
            Else
                Thread.Sleep(1000)
                t = db("SELECT id FROM accounts WHERE accountname = " & sqlize(username) & " and password = " & sqlizePassword(password) & " LIMIT 1", 1)
                If t.Count > 0 Then
                    AccountID = CInt(t(0))
                    Return True
                End If
            End If
        End If
        ' Reached when localdb is False or both lookups return no row. Clearing AccountID here
        ' stops an earlier login from staying in effect.
        AccountID = -1
        Return False
    End Function


    Public Function CreateAccount(ByVal Accountname As String, ByVal Accountemail As String, ByVal Password As String, ByVal hidden As String) As OperationalResult(Of String)
        ' If hidden differs from the fixed key, a result with Success False and HasError True is
        ' returned and no SQL runs.
        If hidden <> "<ADMIN_KEY_CREATE_PLACEHOLDER>" Then
            Dim returnOR = New OperationalResult(Of String)()
            returnOR.Success = False
            returnOR.HasError = True
            Return returnOR
        End If
        ' InsertCommand must end just before the values list: the name, email and password are
        ' appended comma-separated and closed with ");".
        Return dbLogging(InsertCommand & sqlize(Accountname) & "," & sqlize(Accountemail) & "," & sqlizePassword(Password) & ");", 2)


    End Function


    ''' <summary>
    ''' Deletes the current account's rows from ten tables in a fixed order, returning one result
    ''' per statement. Unlike the overload, it takes no key or flags and leaves pagesforppts
    ''' untouched.
    ''' </summary>
    Public Function WipeDatabaseForAccount() As List(Of OperationalResult(Of String))
        Dim returnORList = New List(Of OperationalResult(Of String))
        returnORList.Add(dbLogging("DELETE FROM Tokens WHERE accountid = " & CStr(AccountID) & ";", 1))

        returnORList.Add(dbLogging("DELETE FROM akten WHERE accountid = " & CStr(AccountID) & ";", 1))

        returnORList.Add(dbLogging("DELETE FROM appointments WHERE accountid = " & CStr(AccountID) & ";", 1))
        returnORList.Add(dbLogging("DELETE FROM boxes WHERE accountid = " & CStr(AccountID) & ";", 1))

        returnORList.Add(dbLogging("DELETE FROM c2pdfkonfigs WHERE accountid = " & CStr(AccountID) & ";", 1))

        returnORList.Add(dbLogging("DELETE FROM docs WHERE accountid = " & CStr(AccountID) & ";", 1))
        returnORList.Add(dbLogging("DELETE FROM doctypes WHERE accountid = " & CStr(AccountID) & ";", 1))
        returnORList.Add(dbLogging("DELETE FROM templates WHERE accountid = " & CStr(AccountID) & ";", 1))

        returnORList.Add(dbLogging("DELETE FROM rooms WHERE accountid = " & CStr(AccountID) & ";", 1))
        returnORList.Add(dbLogging("DELETE FROM users WHERE accountid = " & CStr(AccountID) & ";", 1))

        Return returnORList
    End Function
    ''' <summary>
    ''' A wrong hidden key returns a one-item list holding a failed result and deletes nothing.
    ''' Otherwise each true flag adds its DELETE, giving one entry per statement in the order of the
    ''' checks; all flags false yields an empty list.
    ''' </summary>
    Public Function WipeDatabaseForAccount(ByVal hidden As String, ByVal DeleteTokens As Boolean, ByVal DeleteAkten As Boolean, ByVal DeleteAppointments As Boolean, ByVal DeleteBoxes As Boolean, ByVal DeleteC2PDFKonfigs As Boolean, ByVal DeleteDocs As Boolean, ByVal DeleteDoctypes As Boolean, ByVal DeleteRooms As Boolean, ByVal DeleteTemplates As Boolean, ByVal DeleteUsers As Boolean) As List(Of OperationalResult(Of String))
        Dim returnORList = New List(Of OperationalResult(Of String))
        If hidden <> "<ADMIN_KEY_WIPE_PLACEHOLDER>" Then
            Dim ni = New OperationalResult(Of String)
            ni.Success = False
            ni.HasError = True
            returnORList.Add(ni)
            Return returnORList
        End If
        If DeleteTokens Then
            returnORList.Add(dbLogging("DELETE FROM Tokens WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If
        If DeleteAkten Then

            returnORList.Add(dbLogging("DELETE FROM akten WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If
        If DeleteAppointments Then

            returnORList.Add(dbLogging("DELETE FROM appointments WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If
        If DeleteBoxes Then

            returnORList.Add(dbLogging("DELETE FROM boxes WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If
        If DeleteC2PDFKonfigs Then

            returnORList.Add(dbLogging("DELETE FROM c2pdfkonfigs WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If

        ' Also clears pagesforppts for the account, so DeleteDocs adds two results.
        If DeleteDocs Then
            returnORList.Add(dbLogging("DELETE FROM docs WHERE accountid = " & CStr(AccountID) & ";", 1))
            returnORList.Add(dbLogging("DELETE FROM pagesforppts WHERE accountid = " & CStr(AccountID) & ";", 1))

        End If
        If DeleteDoctypes Then

            returnORList.Add(dbLogging("DELETE FROM doctypes WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If
        If DeleteRooms Then
            returnORList.Add(dbLogging("DELETE FROM rooms WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If
        If DeleteTemplates Then

            returnORList.Add(dbLogging("DELETE FROM templates WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If
        If DeleteUsers Then
            returnORList.Add(dbLogging("DELETE FROM users WHERE accountid = " & CStr(AccountID) & ";", 1))
        End If


        Return returnORList
    End Function

    ''' <summary>
    ''' Marks the row with deleted = 1 instead of removing it, then counts the remaining undeleted
    ''' matches. Returns True only when that count query yields no result entries; the update's own
    ''' result is not checked.
    ''' </summary>
    Public Function DeleteDocByID(ByVal DocID As Integer) As Boolean
        Dim ni = dbLogging("Update docs Set deleted = 1 WHERE [id] = " & CStr(DocID) & " And accountid = " & CStr(AccountID) & " And deleted != 1;", 2)
        Dim gg = dbLogging("SELECT count(1) FROM docs WHERE [id] = " & CStr(DocID) & " And accountid = " & CStr(AccountID) & " And deleted != 1;", 1)
        If gg.ResultList.Count = 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Rewrites each listed document's webaddress under a "delme/" prefix. Ids with no matching row
    ''' for the account are skipped without a message.
    ''' </summary>
    Public Function DeleteDocToRecylceBin(ByVal listOfDocIDs As List(Of Integer)) As OperationalResult(Of String)
        Dim returnOr = New OperationalResult(Of String)
        Try
            For Each currentDoc In listOfDocIDs
                ' The SQL substring starts at character 25, and Substring(1) below drops one more
                ' character. For example, a returned value "/a/b.pdf" becomes "delme/a/b.pdf".
                Dim getStringFromDocID = dbLogging("SELECT substring(webaddress, 25) from docs WHERE [id] = " & currentDoc & " And accountid = " & AccountID & ";", 1)
                If getStringFromDocID.ResultList.Count > 0 Then
                    Dim substr = "delme/" & getStringFromDocID.ResultList(0).Substring(1)
                    Dim ori = dbLogging("Update docs Set webaddress = " & sqlize(substr.ToString) & " WHERE [id] = " & currentDoc & " And accountid = " & CStr(AccountID) & ";", 2)
                    returnOr.ResultMessages.Add("Verify objectmove docid: " & currentDoc & " result: " & ori.Success)
                End If
            Next
            ' Success is set only after every id is processed. An exception leaves it unset, sets
            ' HasError and HasException, and keeps any messages already added.
            returnOr.Success = True
        Catch ex As Exception
            returnOr.HasError = True
            returnOr.HasException = True
        End Try
        Return returnOr
    End Function
    Public Function GetMyAccountName() As String
        ' Takes the first result entry, so it expects the account row to exist.
        Return dbLogging("SELECT accountname FROM accounts WHERE id = " & CStr(AccountID) & " LIMIT 1;", 1).ResultList(0).ToString
    End Function
    Function ChangeAccountPassword(ByVal newpassword As String) As OperationalResult(Of String)
        ' Updates only the row of the current AccountID; the returned result carries success or
        ' any caught exception message.
        Return dbLogging("Update accounts Set password = " & sqlizePassword(newpassword) & " WHERE id = " & CStr(AccountID) & ";", 2)
    End Function
End Class
