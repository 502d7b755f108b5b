' Reads and checks admin tokens and users for the current account and creates or deletes users,
' rooms and boxes in it. Every query is built as a string from the instance's AccountID and UserID
' and passed to ExecuteCommand or db, with text inputs run through nonstr or pwstr first. Query
' results come back as a flat ResultList of column values, so callers read them by position. A
' successful AuthAsUserWithToken or AuthAsUser writes UserID and, for the token path, AccountID.
' The account-scoped calls therefore depend on those values being set first.
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports pelvozo.logging
Imports Newtonsoft.Json
Imports pelvozo.logging.INTERNALS_LOGGER
Imports pelvozo

Partial Public Class IPA_API


    ''' <summary>
    ''' Fetches every admin token of the current AccountID and regroups the flat ResultList, three
    ''' values per row, into Admintoken_Object items in ResultObjectList.
    ''' </summary>
    Public Function GetAdminTokensOfAccount() As OperationalResult(Of String)
        Dim GetAdmintokensResult As OperationalResult(Of String)
        'lediglich mit dem accountname arbeite hier
        GetAdmintokensResult = ExecuteCommand("Select AdmintokenID,Admintokens.Token,Admintokens.UserID From Admintokens where Admintokens.AccountID = " & AccountID & "", 1)

        If GetAdmintokensResult.ResultList.Count > 0 Then
            Dim elements = 3
            ' "/" yields a Double that is converted to Integer, so 6 values give 2 parts.
            Dim parts As Integer = GetAdmintokensResult.ResultList.Count / elements
            Dim datacount As Integer = 0
            For i As Integer = 1 To parts
                Dim partObject As New Global.ipa_api.sellenex.ipadbconnect.objects.Admintoken_Object
                ' Each row starts at elements * datacount, so the second row (datacount 1) reads
                ' items 3, 4 and 5.
                partObject.AdmintokenID = GetAdmintokensResult.ResultList.Item(0 + elements * datacount)
                partObject.Token = GetAdmintokensResult.ResultList.Item(1 + elements * datacount)
                ' An empty UserID column becomes -1, which AuthAsUserWithToken treats as a token
                ' not bound to a single user.
                If GetAdmintokensResult.ResultList.Item(2 + elements * datacount) = "" Then
                    partObject.UserID = -1
                Else
                    partObject.UserID = GetAdmintokensResult.ResultList.Item(2 + elements * datacount)
                End If
                GetAdmintokensResult.ResultObjectList.Add(partObject)
                datacount = datacount + 1
            Next
        End If

        ' The raw values are cleared so the caller only sees the built objects in
        ' ResultObjectList.
        GetAdmintokensResult.ResultList.Clear()

        Return GetAdmintokensResult

    End Function


    ''' <summary>
    ''' Returns the token only when exactly one row matches both AccountID and UserID. Zero or
    ''' several rows return the marker string "=_ACCESSDENIED_=" instead of a token.
    ''' </summary>
    Public Function GetLoggedInUserAdmintoken() As String

        Dim GetAdmintokenResult = ExecuteCommand("Select Admintokens.Token From Admintokens where Admintokens.AccountID = " & AccountID & " AND Admintokens.UserID = " & UserID & "", 1)
        If GetAdmintokenResult.ResultList.Count = 1 Then
            Return GetAdmintokenResult.ResultList(0).ToString
        Else
            Return "=_ACCESSDENIED_="
        End If
    End Function

    Public Function CheckToken(ByVal token As String) As Boolean
        Dim CheckTokenResult = ExecuteCommand("Select UserID from Admintokens where Admintokens.Token = '" & nonstr(token) & "'", 1)

        ' Requires a successful query and exactly one matching row, so a token stored twice also
        ' returns False.
        If CheckTokenResult.Success AndAlso CheckTokenResult.ResultList.Count = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Resolves the token to its UserID and AccountID, then looks the user up in that account's
    ''' branch. On success it takes over that user and account for this instance.
    ''' </summary>
    Public Function AuthAsUserWithToken(ByVal username As String, ByVal password As String, token As String) As Boolean
        Dim getadmintokenresult = ExecuteCommand("Select Admintokens.UserID,Admintokens.AccountID From Admintokens where Admintokens.Token = '" & nonstr(token) & "'", 1)
        If getadmintokenresult.Success = False Then
            ' A failed lookup is retried once with the same query. A second failure returns False.
            getadmintokenresult = ExecuteCommand("Select Admintokens.UserID,Admintokens.AccountID From Admintokens where Admintokens.Token = '" & nonstr(token) & "'", 1)
        End If
        If getadmintokenresult.Success = False Then Return False

        Dim adminid As Integer
        Dim accountadminid
        ' Exactly two values mean one token row. No row or several rows are rejected.
        If getadmintokenresult.ResultList.Count = 2 Then

            If getadmintokenresult.ResultList(0) = "" Then
                adminid = -1
            Else
                adminid = getadmintokenresult.ResultList(0)
            End If
            accountadminid = getadmintokenresult.ResultList(1)

        Else
            Return False
        End If


        Dim authresult

        ' An empty or Nothing password drops the password condition, so only username and branch
        ' must match.
        If String.IsNullOrEmpty(password) = False Then
            authresult = db("Select Users.Usercode,ifnull(Users.Status,0) From Users Where Username = '" & nonstr(username) & "' AND Users.Password = '" & pwstr(password) & "' AND Users.Branch = '" & accountadminid & "'", 1)
        Else
            authresult = db("Select Users.Usercode,ifnull(Users.Status,0) From Users Where Username = '" & nonstr(username) & "' AND Users.Branch = '" & accountadminid & "'", 1)
        End If

        ' authresult(0) is the user's Usercode and authresult(1) its Status.
        If authresult.Count > 0 Then

            'Der Benutzer ist mit der gewünschten branch assoziert
            If adminid = -1 Then
                'der eingeloggte Benutzer ist ein Jedermann-Admin

                db("Select UserCode,ADMINACCOUNTS.AdminCode From UserAccounts INNER JOIN ADMINACCOUNTS on UserAccounts.AccountCode = ADMINACCOUNTS.AccountCode where UserAccounts.AccountCode = (Select AdminCode From ADMINACCOUNTS where ADMINACCOUNTS.AccountName = '" & authresult(0) & "') AND UserAccounts.UserCode = (Select users.usercode From users where users.username = '" & nonstr(token) & "'", 2)

                ' Only Status 1 passes; ifnull turns a null Status into 0, which fails. On success
                ' the instance's UserID and AccountID are overwritten with the user's code and the
                ' token's account.
                If authresult(1) = 1 Then
                    UserID = authresult(0)
                    'accountname of branchname
                    Me.AccountID = accountadminid
                    Return True
                End If

            ElseIf adminid = authresult(0) Then
                'der eingeloggte Admin ist ein Einzel-Admin

                If authresult(1) = 1 Then
                    UserID = authresult(0)
                    'accountname of branchname
                    Me.AccountID = accountadminid
                    Return True
                End If
            Else
                ' A token bound to a different user is refused whatever the credentials are.
                Return False
            End If
        End If

        ' Reached when no user row matched or the Status was not 1.
        Return False

    End Function

    ''' <summary>
    ''' Only runs when localdb is True and a password is given. Every other case falls through to
    ''' the reset at the end.
    ''' </summary>
    Public Function AuthAsUser(ByVal username As String, ByVal password As String) As Boolean
        Dim authresult
        If localdb = True AndAlso String.IsNullOrEmpty(password) = False Then
            If String.IsNullOrEmpty(password) = False Then
                authresult = db("Select UserCode,ifnull(Status,0) From USERS where username = '" & nonstr(username) & "' AND Password = '" & pwstr(password) & "' AND Users.Branch = '" & AccountID & "'", 1)
            Else
                authresult = db("Select UserCode,ifnull(Status,0) From USERS where username = '" & nonstr(username) & "' AND Users.Branch = '" & AccountID & "'", 1)
            End If

            ' If no row matched, the same query is run once more before giving up.
            If authresult.Count = 0 Then

                If String.IsNullOrEmpty(password) = False Then
                    authresult = db("Select UserCode,ifnull(Status,0) From USERS where username = '" & nonstr(username) & "' AND Password = '" & pwstr(password) & "' AND Users.Branch = '" & AccountID & "'", 1)
                Else
                    authresult = db("Select UserCode,ifnull(Status,0) From USERS where username = '" & nonstr(username) & "' AND Users.Branch = '" & AccountID & "'", 1)
                End If

            End If

            If authresult.Count > 0 Then
                ' As in AuthAsUserWithToken, the user must have Status 1 to log in.
                If authresult(1) = 1 Then
                    UserID = (authresult(0))
                    Return True
                End If
            End If

        End If

        ' Each failure path clears UserID to -1, so an earlier login does not survive a failed
        ' attempt.
        UserID = -1
        Return False

    End Function





    ''' <summary>
    ''' Refuses to add a user once the Connected_User rows of the account reach GetMaxClients. For
    ''' example, with a maximum of 5 and 5 rows it returns Success False without running the insert.
    ''' </summary>
    Public Function CreateUser(ByVal username As String, ByVal email As String, Optional awayUntil As System.DateTime = Nothing) As OperationalResult(Of String)
        Dim maxClients As Integer
        Dim Result As New OperationalResult(Of String)


        maxClients = GetMaxClients()
        If ExecuteCommand("Select UserID From Connected_User where AccountID = '" & AccountID & "'", 1).ResultList.Count >= maxClients Then
            Result.Success = False
            Return Result
        End If


        ' Without localdb no insert runs and the new Result is returned as created.
        If localdb = True Then
            Dim addUser As OperationalResult(Of String)

            ' An omitted awayUntil is the DateTime default, which compares equal to Nothing. In
            ' that case the Awayuntil column is left out of the insert.
            If awayUntil = Nothing Then
                addUser = ExecuteCommand("INSERT INTO Users (Username,Email,Branch) VALUES ('" & nonstr(username) & "','" & nonstr(email) & "','" & AccountID & "')", 2)

                If Not addUser.Success Then
                    ' The failed insert result is returned unchanged so the caller receives its
                    ' error details.
                    Result = addUser
                    Return Result
                Else
                    Result.Success = True
                End If
            Else

                ' The date is written in the "yyyy-MM-dd HH:mm:ss" text form inside the quoted
                ' value list.
                addUser = ExecuteCommand("INSERT INTO Users (Username,Email,Branch,Awayuntil) VALUES ('" & nonstr(username) & "','" & nonstr(email) & "','" & AccountID & "','" & awayUntil.ToString("yyyy-MM-dd HH:mm:ss") & "')", 2)


                If Not addUser.Success Then
                    Result = addUser
                    Return Result
                Else
                    Result.Success = True
                End If

            End If

        End If

        Return Result

    End Function

    Public Function DeleteUser(ByVal UserID As Integer) As OperationalResult(Of String)
        ' The Branch condition limits deletion to the current account, so a Usercode from another
        ' branch matches no row. The UserID parameter hides the instance field of the same name
        ' here.
        Return ExecuteCommand("Delete From Users where Branch = '" & AccountID & "' AND Users.Usercode = '" & UserID & "'", 2)

    End Function

    ''' <summary>
    ''' Same pattern as CreateUser: it inserts only when localdb is True and passes back the insert
    ''' result on failure.
    ''' </summary>
    Public Function CreateRoom(ByVal roomname As String) As OperationalResult(Of String)
        Dim Result As New OperationalResult(Of String)


        If localdb = True Then

            Dim addroom As OperationalResult(Of String)
            addroom = ExecuteCommand("INSERT INTO ROOMS (ROOMS.ROOMNAME,ROOMS.BRANCH) VALUES ('" & nonstr(roomname) & "','" & AccountID & "')", 2)
            If Not addroom.Success Then
                Result = addroom
                Return Result
            Else
                Result.Success = True
            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Each permission flag is converted with btos before insertion, and MailAccount is always
    ''' stored as 0. The box belongs to the current AccountID as its branch.
    ''' </summary>
    Public Function CreateBox(ByVal Boxname As String, ByVal Inputpath As String, ByVal outputpath As String, ByVal view As Boolean, ByVal changeMeta As Boolean, ByVal editDoc As Boolean, ByVal sendDoc As Boolean, ByVal changeDoctype As Boolean, ByVal createWF As Boolean) As OperationalResult(Of String)


        Dim Result As New OperationalResult(Of String)

        If localdb = True Then
            Dim addBox As OperationalResult(Of String)
            addBox = ExecuteCommand("INSERT INTO BOXES (Boxes.Boxname,Boxes.Inputpath,Boxes.outputpath,Boxes.Branch,boxes.view,boxes.changeMeta,boxes.editDoc,boxes.sendDoc,boxes.changeDoctype,boxes.createWF,boxes.MailAccount) VALUES ('" & nonstr(Boxname) & "','" & nonstr(Inputpath) & "','" & nonstr(outputpath) & "','" & AccountID & "','" & btos(view) & "','" & btos(changeMeta) & "','" & btos(editDoc) & "','" & btos(sendDoc) & "','" & btos(changeDoctype) & "','" & btos(createWF) & "',0)", 2)

            If Not addBox.Success Then
                Result = addBox
                Return Result
            Else
                Result.Success = True
            End If
        End If
        Return Result

    End Function

End Class
