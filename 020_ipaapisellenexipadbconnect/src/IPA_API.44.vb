' Account-scoped database operations for a partial class, all run as SQL strings through
' connectBase, which the code calls with 1 for SELECT queries and 2 for INSERT, UPDATE and DELETE
' statements. They cover binding documents to a main document, listing a main document's attached
' documents, reading and writing account settings and debitor data, setting and reading server and
' client limits, and licensing servers by hostname. Every query filters on the shared AccountID.
' SELECT results come back as one flat ResultList of strings, which the readers cut into
' fixed-size rows by index arithmetic.
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports pelvozo.logging
Imports pelvozo.server
Imports connect

Partial Public Class IPA_API

#Region "Bind & Unbind Doc to MainDoc"


    ''' <summary>
    ''' Both existence checks use And rather than AndAlso, so both queries always run. A document
    ''' counts only if it has status 200 under this account. If either is missing, the failure
    ''' carries no message.
    ''' </summary>
    Public Function BindDocToMainDoc(MainDocID As Integer, DocIDToBind As Integer) As OperationalResult(Of String)

        '' -- Check if both DocID exist inside DB
        If connectBase("SELECT ID from metadata_de WHERE status = 200 AND ID = " & MainDocID & " AND accountID = " & AccountID, 1).ResultList.Count > 0 _
            And connectBase("SELECT ID from metadata_de WHERE status = 200 AND ID = " & DocIDToBind & " AND accountID = " & AccountID, 1).ResultList.Count > 0 Then

            '' -- Check if BindDocID already binded
            If connectBase("SELECT * from metadatata_binds WHERE accountID = " & AccountID & " AND main_doc_ID = " & MainDocID & " AND bind_doc_ID = " & DocIDToBind, 1).ResultList.Count > 0 Then
                ' The same main/bind pair already exists for this account, so the call fails with
                ' the already-bound message and nothing is inserted.
                Return New OperationalResult(Of String) With {
                    .Success = False,
                    .HasError = True,
                    .ExceptionMessage = Language.DocAlreadyBindedException,
                    .ResultMessage = Language.DocAlreadyBindedException
                }
            End If

            ' The connectBase result of the insert is returned unchanged, so its success and
            ' messages reach the caller directly.
            Return connectBase("INSERT INTO metadatata_binds (main_doc_ID,bind_doc_ID,accountID)VALUES('" & MainDocID & "','" & DocIDToBind & "','" & AccountID & "')", 2)

        Else

            '' -- if Docs cannot both be found in DB
            Return New OperationalResult(Of String) With {
                .Success = False,
                .HasError = True
            }

        End If

    End Function

    Public Function UnbindDocFromMainDoc(MainDocID As Integer, DocIDToUnbind As Integer) As OperationalResult(Of String)
        ' Only the row matching the exact main/bind pair for this account is removed. The
        ' connectBase result is returned as is.
        Return connectBase("DELETE FROM metadatata_binds WHERE main_doc_ID = " & MainDocID & " AND bind_doc_ID = " & DocIDToUnbind & " AND accountID = " & AccountID, 2)
    End Function

    ''' <summary>
    ''' Returns the same OperationalResult that connectBase produced, with one DocObject per bound
    ''' document added to ResultObjectList. A failed query is returned before any parsing.
    ''' </summary>
    Public Function GetAttachedDocsForDocID(DocID As Integer) As OperationalResult(Of String)
        ' The SELECT names exactly 12 columns in a fixed order, and the index offsets below depend
        ' on that order.
        Dim res = connectBase("Select metadata_de.ID,metadata_de.originalname,metadata_de.createdate,metadata_de.status,metadata_de.createhash,metadata_de.isInBox,metadata_de.isInWorkflow,metadata_de.doctypesID,metadata_de.subfolder,metadata_de.path,metadata_de.thumbnailpath,metadata_de.isInRoom from metadata_de INNER JOIN metadatata_binds ON metadatata_binds.bind_doc_ID = metadata_de.ID where metadatata_binds.main_doc_ID = " & DocID & " AND metadata_de.accountID = " & AccountID & " AND metadata_de.status = 200 AND metadatata_binds.accountID = " & UserID, 1)
        If res.Success = False Then
            Return res
        End If
        Dim strList = res.ResultList
        If strList.Count > 0 Then
                ' Must equal the number of selected columns. Row j occupies ResultList indexes
                ' 12*j through 12*j+11.
                Dim objectsize As Integer = 12

                ' For example, 36 values give 3 rows, and the third row starts at index 24. The
                ' loop variable i only counts iterations, while j supplies the zero-based row
                ' offset.
                Dim count = CInt(strList.Count / objectsize)
                Dim j As Integer = 0
                For i = 1 To count
                    Dim neuesobj As New objects.DocObject
                    neuesobj.ID = CInt(strList(0 + (objectsize * j)))
                    neuesobj.originalname = strList(1 + (objectsize * j))
                    neuesobj.createdate = CStr(strList(2 + (objectsize * j)))
                    neuesobj.status = CInt(strList(3 + (objectsize * j)))
                    neuesobj.createhash = strList(4 + (objectsize * j))
                    ' isinbox, isinworkflow and isinroom are the only fields where an empty string
                    ' is mapped to -1. The other numeric fields go straight through CInt.
                    If strList(5 + (objectsize * j)) <> "" Then
                        neuesobj.isinbox = CInt(strList(5 + (objectsize * j)))
                    Else
                        neuesobj.isinbox = -1
                    End If
                    If strList(6 + (objectsize * j)) <> "" Then
                        neuesobj.isinworkflow = CInt(strList(6 + (objectsize * j)))
                    Else
                        neuesobj.isinworkflow = -1
                    End If
                    neuesobj.doctypesID = CInt(strList(7 + (objectsize * j)))
                    neuesobj.subfolder = CInt(strList(8 + (objectsize * j)))
                    neuesobj.path = strList(9 + (objectsize * j))
                    neuesobj.thumbnailpath = strList(10 + (objectsize * j))
                    If strList(11 + (objectsize * j)) <> "" Then
                        neuesobj.isinroom = CInt(strList(11 + (objectsize * j)))
                    Else
                        neuesobj.isinroom = -1
                    End If

                    ' ResultList still holds the flat strings after parsing, so callers can read
                    ' either form.
                    res.ResultObjectList.Add(neuesobj)

                    j += 1
                Next

            End If

        ' If there are no bound documents, res is returned with an empty ResultObjectList.
        Return res

    End Function

#End Region


#Region "Clients-Related Functions"
    ''' <summary>
    ''' Pairs consecutive values into a dictionary, with even indexes as keys and odd indexes as
    ''' values. For example, four values give two entries. Dictionary.Add throws if the same key
    ''' appears twice.
    ''' </summary>
    Public Function GetAllValuesOfAccount() As OperationalResult(Of String)
        Dim result = connectBase(String.Format("SELECT * FROM settings_key_value_store WHERE accountID = '{0}'", AccountID), 1)
        Dim newdic As New Dictionary(Of String, String)

        If result.Success = False Then
            Return result
        End If

        If result.ResultList.Count > 0 Then
            Dim objectsize As Integer = 2
            Dim count = CInt(result.ResultList.Count / objectsize)

            Dim j As Integer = 0
            For i = 1 To count
                Dim neuesobj As New objects.DocTypeMetadataObject

                newdic.Add(result.ResultList(0 + (objectsize * j)), result.ResultList(1 + (objectsize * j)))

                j += 1
            Next

        End If

        ' Exactly one dictionary is added, and it is empty when the account has no rows.
        result.ResultObjectList.Add(newdic)
        Return result

    End Function

    ''' <summary>
    ''' Only rows that are not disabled are considered. Result receives ResultList(0), the first
    ''' column of the first matching row. With no row, Success is False and HasError is True.
    ''' Exceptions are caught and reported through HasException and ExceptionMessage.
    ''' </summary>
    Public Function GetValueOfAccount(valuename As String) As OperationalResult(Of String)

        Dim oResult As New OperationalResult(Of String)

        Try

            Dim Res = connectBase(String.Format("SELECT * FROM settings_key_value_store WHERE accountID = '{0}' AND keyname = '{1}' AND disabled = 0", AccountID, SqlSanitizeString(valuename)), 1)
            If Res.ResultList.Count > 0 Then
                oResult.Result = Res.ResultList(0)
                oResult.Success = True
            Else
                oResult.Success = False
                oResult.HasError = True
            End If

        Catch ex As Exception
            oResult.Success = False
            oResult.HasException = True
            oResult.ExceptionMessage = ex.Message
        End Try

        Return oResult

    End Function
    ''' <summary>
    ''' First sets disabled = 1 and stamps modifydate on the active row for this key. If that update
    ''' reports success, its result is returned and nothing is inserted. If it reports failure, a
    ''' new row with the value is inserted instead.
    ''' </summary>
    Public Function SetValueOfAccount(valuename As String, value As String) As OperationalResult(Of String)


        Dim res2 = connectBase(String.Format("UPDATE settings_key_value_store SET disabled = 1,modifydate = NOW() WHERE accountID = '{0}' AND keyname = '{1}' AND disabled = 0", AccountID, SqlSanitizeString(valuename), SqlSanitizeString(value)), 2)
        If res2.Success = False Then
            '' --if setting isnt there, add it


            Return connectBase(String.Format("INSERT INTO settings_key_value_store (modifydate,valuecontent,accountID,keyname)VALUES(NOW(),'{0}','{1}','{2}')", SqlSanitizeString(value), AccountID, SqlSanitizeString(valuename)), 2)
        Else

            Return res2
        End If


    End Function
    ''' <summary>
    ''' Result receives only ResultList(0), the first column of the first debitor row. Any failure
    ''' or empty result gives Success False with no message.
    ''' </summary>
    Public Function GetAllDebitorenOfAccount() As OperationalResult(Of String)
        Dim oResult As New OperationalResult(Of String)

        Dim result = connectBase(String.Format("SELECT * FROM debitoren WHERE ipaAccountsID = '{0}'", AccountID), 1)

        If result.Success AndAlso result.ResultList.Count > 0 Then
            oResult.Result = result.ResultList(0)
            oResult.Success = True
        Else
            oResult.Success = False
        End If

        Return oResult

    End Function
    Public Function SetDebitorenOfAccount(debitorjson As String) As OperationalResult(Of String)

        ' Overwrites debitordata on every debitor row of the account with the sanitized JSON text.
        Return connectBase(String.Format("UPDATE debitoren SET debitordata = '{0}' WHERE ipaAccountsID = '{1}'", SqlSanitizeString(debitorjson), AccountID), 2)

    End Function

    ''' <summary>
    ''' Any writeAs other than "system" fails before the database is touched. The returned result
    ''' carries only Success and drops connectBase's messages.
    ''' </summary>
    Public Function SetMaxServer(max_server As Integer, writeAs As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        If writeAs <> "system" Then
            result.Success = False
            Return result
        End If
        Dim res = connectBase("UPDATE accounts SET max_server = " & max_server & " WHERE ID = " & AccountID, 2)
        If res.Success Then
            result.Success = True
            Return result
        Else
            result.Success = False
            Return result
        End If
    End Function

    ''' <summary>
    ''' Same guard and result handling as SetMaxServer, but for the max_clients column.
    ''' </summary>
    Public Function SetMaxClients(max_clients As Integer, writeAs As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        If writeAs <> "system" Then
            result.Success = False
            Return result
        End If
        Dim res = connectBase("UPDATE accounts SET max_clients = " & max_clients & " WHERE ID = " & AccountID, 2)
        If res.Success Then
            result.Success = True
            Return result
        Else
            result.Success = False
            Return result
        End If
    End Function

    Public Function GetMaxServer() As Integer
        ' The first value of the result is converted implicitly to Integer.
        Return connectBase("SELECT max_server FROM accounts WHERE ID = " & AccountID, 1).ResultList(0)
    End Function
    Public Function GetMaxClients() As Integer
        Return connectBase("SELECT max_clients FROM accounts WHERE ID = " & AccountID, 1).ResultList(0)
    End Function


    ''' <summary>
    ''' Returns True for a hostname that is already licensed, comparing case-insensitively.
    ''' Otherwise, while the licensed count is below the max_server limit, it inserts the hostname
    ''' and returns the insert's success. For example, with a limit of 3 and 2 servers licensed, a
    ''' new host is inserted; with 3 licensed, it returns False.
    ''' </summary>
    Public Function CheckServerlicense(hostname As String) As Boolean
        Dim resultset = connectBase("SELECT name from licensed_servers WHERE ipa_accounts_id = " & AccountID, 1)

        '' -- at first check if already licensed
        For Each license In resultset.ResultList
            If hostname.ToLower() = license.ToLower() Then
                Return True
            End If
        Next

        '' --if not licensed, check if it can be licensed
        Dim licensedservers = GetMaxServer()
        Dim existinglicenseds = resultset.ResultList.Count
        If existinglicenseds < licensedservers Then
            Return connectBase("INSERT INTO licensed_servers (ipa_accounts_id,name,createDate)VALUES(" & AccountID & ",'" & SqlSanitizeString(hostname) & "',NOW())", 2).Success
        End If


        Return False
    End Function

    ''' <summary>
    ''' Counts the returned names one by one. Because only one column is selected, this equals the
    ''' number of licensed rows.
    ''' </summary>
    Public Function GetLicensedServerCount() As Integer
        Dim res As Integer = 0
        Dim ress = connectBase("SELECT name from licensed_servers WHERE ipa_accounts_id = " & AccountID, 1)
        For Each license In ress.ResultList
            res += 1
        Next

        Return res
    End Function

#End Region

End Class
