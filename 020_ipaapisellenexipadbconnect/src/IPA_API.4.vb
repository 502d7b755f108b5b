' Runs account-scoped SQL against the ipa_system schema for user mail and passwords, per-document
' process JSON, and anchor links that map comma-separated keyword sets to view datasets. Every
' query goes through queryWithResult, is filtered by the instance's AccountID, and comes back as
' an OperationalResult(Of String). SetLocalDB or SetCloudDB must run first: they replace the
' shared dbc connector and set localdb. The user and process methods check localdb before querying
' and return an unfilled result when it is False; the anchor-link methods do not check it.
' GetAnkerLinkTrefferListe builds its matches on GetAllAnkerLinks.
Imports pelvozo.logging
Imports pelvozo.extensions
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API


#Region "userhandling"

    Public Function ChangeEmail(newmailaddress As String) As OperationalResult(Of String)
        Dim ret As New OperationalResult(Of String)
        If localdb = True Then
            ' Mode 2 is used throughout this class for statements that change rows, mode 1 for
            ' selects; a database failure is passed back to the caller unchanged.
            Dim loc = queryWithResult("UPDATE ""ipa_system"".account_users SET mail='" & anf(newmailaddress) & "' WHERE accountid=" & AccountID & " and userid=" & UserID, 2)
            If loc.Success = False Then
                ret = loc
                Return ret
            Else
                ret.Success = True
            End If

        End If
        Return ret
    End Function


    Public Function ResetPassword(UserIDtoReset As Integer) As OperationalResult(Of String)
        Dim ret As New OperationalResult(Of String)
        If localdb = True Then
            ' Clears the stored hash rather than deleting the user, and only for a user of the
            ' current account, so a user ID from another account matches no row.
            Dim loc = queryWithResult("update ""ipa_system"".account_users set passwort=null where accountid=" & AccountID & " and userid=" & UserIDtoReset, 2)
            If loc.Success = False Then
                ret = loc
                Return ret
            Else
                ret.Success = True
            End If

        End If
        Return ret
    End Function

    Public Function SetNewPassword(username As String, newpassword As String) As OperationalResult(Of String)
        Dim ret As New OperationalResult(Of String)
        If localdb = True Then
            ' The user is found by matching the surname with LIKE, not by user ID.
            Dim loc = queryWithResult("select userid from ""ipa_system"".account_users where accountid=" & AccountID & " and nachname like '" & anf(username) & "')", 1)
            If loc.Success = False Then
                ret = loc
                Return ret
            Else
                ' Exactly one match is required; zero or several matching surnames both end in the
                ' not-found message, so an ambiguous name never changes any password.
                If loc.ResultList.Count = 1 Then
                    Dim tmpuserid As String = loc.ResultList(0)
                    ' The hash is computed inside the database with pgcrypto's crypt and a fresh
                    ' Blowfish salt from gen_salt('bf'), so the plain password is only sent as
                    ' part of the statement.
                    Dim saveres = queryWithResult("update ""ipa_system"".accountusers set passwort=crypt('" & anfPassword(newpassword) & "', gen_salt('bf')) where accountid=" & AccountID & " and userid=" & tmpuserid, 2)
                    If saveres.Success = False Then
                        ret = saveres
                        Return ret
                    End If
                Else
                    ret.Success = False
                    ret.HasError = True
                    ret.HasException = False
                    ret.ResultMessage = "User nicht gefunden!"
                End If
            End If

        End If
        Return ret
    End Function

#End Region


#Region "Prozesse"
    Public Function SetDocIpaServerProcess(docID As Integer, json As String) As OperationalResult(Of String)
        Dim ret As New OperationalResult(Of String)
        If localdb = True Then
            ' A document counts as having a server process once process_data is non-null; the two
            ' getters below rely on that test.
            Dim loc = queryWithResult("UPDATE ""ipa_system"".documents SET process_data='" & anf(json) & "' WHERE accountid=" & AccountID & " and docid=" & docID, 2)
            If loc.Success = False Then
                ret = loc
                Return ret
            Else
                ret.Success = True
            End If
        End If
        Return ret
    End Function

    Public Function GetAllDocsWithIpaServerProcess() As OperationalResult(Of String)
        Dim ret As New OperationalResult(Of String)
        If localdb = True Then
            ' Returns only document IDs, one per entry in ResultList; the JSON itself is fetched
            ' per document with the next method.
            ret = queryWithResult("select docid from ""ipa_system"".documents where not(process_data is null) and accountid=" & AccountID, 1)
        End If
        Return ret
    End Function

    Public Function GetProcessDetailsForDocWithIpaServerProcessByDocID(docID As Integer) As OperationalResult(Of String)
        Dim ret As New OperationalResult(Of String)
        If localdb = True Then
            ' Repeats the non-null test, so a document without process data yields an empty
            ' ResultList rather than a null entry.
            ret = queryWithResult("select process_data from ""ipa_system"".documents where not(process_data is null) and docid=" & docID & " and accountid=" & AccountID, 1)
        End If
        Return ret
    End Function


#End Region

#Region "AnkerLinks"

    Public Function AddAnkerLinkForViewdatasetID(vdsID As Integer, Anker As String) As OperationalResult(Of String)
        'erst schauen ob ID vorhanden
        Dim resid = queryWithResult(String.Format("select vdsid from ""ipa_system"".viewdatensets where vdsid={0} and accountid ={1}", vdsID, AccountID), 1)
        ' The link is only inserted when the view dataset belongs to the current account; a
        ' missing or foreign vdsid fails without touching ankerlinks.
        If resid.ResultList.Count = 1 Then ' ok vdsid ist vom account
            Return queryWithResult("insert into ""ipa_system"".ankerlinks (Anker,linked_viewdatasetid,accountid) values (" & "'" & anf(Anker) & "'," & AccountID & "," & vdsID & ")", 2)
        Else
            Return New OperationalResult(Of String) With {.Success = False, .HasError = True}
        End If

    End Function


    Public Function GetAllAnkerLinks() As OperationalResult(Of String)
        Dim res = queryWithResult(String.Format("select ankerlinkid,anker,linked_viewdatasetid from ""ipa_system"".ankerlinks where accountid={0}", AccountID), 1)
        If res.Success = False Then Return res
        ' ResultList holds the selected columns flattened row by row, three values per row in
        ' select order.
        If res.ResultList.Count > 0 Then
            Dim fieldsno As Integer = 3
            Dim obj As AnkerLink_Object
            ' Example: six values give loopcnt 2; the second pass reads indices 3, 4 and 5 as ID,
            ' anchor text and linked dataset.
            Dim loopcnt As Integer = res.ResultList.Count / fieldsno
            Dim cnt As Integer = 0
            For i = 1 To loopcnt
                obj = New AnkerLink_Object
                obj.AnkerLinkID = res.ResultList(0 + fieldsno * cnt)
                obj.Anker = res.ResultList(1 + fieldsno * cnt)
                obj.linked_viewdatasetID = res.ResultList(2 + fieldsno * cnt)
                res.ResultObjectList.Add(obj)
                cnt += 1
            Next
        End If
        Return res
    End Function

    Public Function EditAnkerLink(AnkerLinkID As String, newAnker As String, linked_viewdatasetID As Integer) As OperationalResult(Of String)
        Dim linkID As Integer
        ' A non-numeric ID fails before any query is sent.
        If Not Integer.TryParse(AnkerLinkID, linkID) Then Return New OperationalResult(Of String) With {.Success = False, .HasError = True}
        'erst schauen ob ID vorhanden
        Dim resid = queryWithResult(String.Format("select vdsid from ""ipa_system"".viewdatensets where vdsid={0} and accountid ={1}", linked_viewdatasetID, AccountID), 1)
        ' Same ownership check as in AddAnkerLinkForViewdatasetID, applied to the new target
        ' dataset.
        If resid.ResultList.Count = 1 Then ' ok vdsid ist vom account
            Return queryWithResult(String.Format("update ""ipa_system"".ankerlinks set anker='{0}',linked_viewdatasetid={1} where accountid ={2} and ankerlinkid={3}", anf(newAnker), linked_viewdatasetID, AccountID, linkID), 2)
        Else
            Return New OperationalResult(Of String) With {.Success = False, .HasError = True}
        End If

    End Function

    Public Function DeleteAnkerLink(AnkerlinkID As String) As OperationalResult(Of String)
        Dim linkID As Integer
        If Not Integer.TryParse(AnkerlinkID, linkID) Then Return New OperationalResult(Of String) With {.Success = False, .HasError = True}
        ' The accountid filter limits deletion to the current account's links; a foreign ID
        ' deletes nothing and still reaches the database.
        Return queryWithResult(String.Format("delete from ""ipa_system"".ankerlinks where accountid ={0} and ankerlinkid={1}", AccountID, linkID), 2)
    End Function


    Public Function GetAnkerLinkTrefferListe(volltext As String) As OperationalResult(Of String)
        Try
            Dim res = GetAllAnkerLinks()
            If res.Success = False Then Return res
            Dim ret As New List(Of String)
            Dim tmp As New List(Of AnkerLink_Object)
            ' Copies the untyped result objects so the loop below can treat each one as an
            ' AnkerLink_Object.
            For Each o In res.ResultObjectList
                tmp.Add(o)
            Next
            For Each te As AnkerLink_Object In tmp
                ' A link matches only if every comma-separated term, trimmed, occurs in the text;
                ' the comparison is case-sensitive. Example: anchor "Rechnung, Mahnung" matches a
                ' text containing both words; if the first term is missing, the loop stops at
                ' once.
                Dim suchtexte = te.Anker.Split(",").ToList
                Dim cnt As Integer = 0
                For Each stx In suchtexte
                    ' An empty term always counts as contained, so an empty anchor matches every
                    ' text.
                    If volltext.Contains(stx.Trim) Then
                        cnt += 1
                    Else
                        Exit For
                    End If
                Next
                ' cnt equals the term count only when no term was missing.
                If cnt = suchtexte.Count Then
                    Dim resz As OperationalResult(Of String)
                    ' Resolves the display name in two steps: the dataset's mvdsid from
                    ' viewdatensets, then its mvdsaname from metaviewdatensetzuordnung.
                    resz = queryWithResult(String.Format("select mvdsaname from ""ipa_system"".metaviewdatensetzuordnung where mvdsnr=(select mvdsid from ""ipa_system"".viewdatensets where accountid={1} and vdsid={0});", te.linked_viewdatasetID, AccountID), 1)
                    ' Each hit is a display string such as "IDL=12  (name)", not an object.
                    ret.Add(String.Format("IDL={0}  ({1})", te.linked_viewdatasetID, resz.ResultList(0)))
                End If
            Next

            Return New OperationalResult(Of String) With {.Success = True, .HasError = False, .HasException = False, .ResultList = ret}
        Catch ex As Exception
            ' Any exception, including a failed lookup above, ends the whole search and is
            ' returned as an error result with no partial hits.
            Return New OperationalResult(Of String) With {.Success = False, .HasError = True, .HasException = True, .Exception = ex, .ExceptionMessage = ex.Message}
        End Try
    End Function


#End Region


#Region "Database calls"

    Public Function SetLocalDB(servername As String, port As Integer, Optional use_ssl As Boolean = True) As Boolean

        ' The connector is replaced before testing, so a failed test still leaves the new,
        ' unreachable connector in dbc.
        dbc = New connect.sellenex.connect.DBConnector(servername, port, "ipa_system")
        If use_ssl Then
            If dbc.TestConnectionSSL() = True Then
                localdb = True
            Else
                localdb = False
            End If
        Else
            If dbc.TestConnectionTCP() = True Then
                localdb = True
            Else
                localdb = False
            End If
        End If

        ' The return value matches localdb, so callers can test the connection with this call
        ' alone.
        Return localdb
    End Function

    Public Function SetCloudDB(Optional server As Integer = 1)
        ' Only server 1 is defined; any other number sets localdb to False and leaves dbc as it
        ' was.
        If server = 1 Then
            dbc = New connect.sellenex.connect.DBConnector("db-cloud01.example", 30161, "ipa_system")
            ' The cloud connection is always tested over SSL.
            If dbc.TestConnectionSSL() = True Then
                localdb = True
            Else
                localdb = False
            End If
        Else
            localdb = False
        End If

        Return localdb
    End Function

#End Region


End Class
