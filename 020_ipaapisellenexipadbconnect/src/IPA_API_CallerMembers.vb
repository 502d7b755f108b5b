' Members that other parts call on IPA_API and that stood nowhere, written from their callers
' and the members beside them: SetLocalDB with credentials (024), SetConfig_Alt (013 Form1.5),
' ReadCustomerContacts (013 form1.48), ConvertFileDocStoreToDBDocStore (024).

Partial Public Class IPA_API

    ''' <summary>
    ''' Connects like SetLocalDB(server, port, ssl), with the database user, password and database given by the caller
    ''' (the connect token DBConnector reads is "user_pass_database", encrypted with its connect-token key).
    ''' </summary>
    Public Function SetLocalDB(servername As String, port As Integer, dbuser As String, dbpassword As String, database As String, Optional use_ssl As Boolean = True) As Boolean
        Dim token As String = New connect.sellenex.connect.Cryptography("CONNECT_TOKEN_KEY_PLACEHOLDER", "1").EncryptFile(dbuser & "_" & dbpassword & "_" & database)
        dbc = New connect.sellenex.connect.DBConnector(servername, port, token)
        If use_ssl Then
            localdb = dbc.TestConnectionSSL()
        Else
            localdb = dbc.TestConnectionTCP()
        End If
        Return localdb
    End Function

    ''' <summary>
    ''' Stores a changed scan-job configuration: the stored one of the same ID is replaced by the given one.
    ''' </summary>
    Public Sub SetConfig_Alt(ByVal config As objects.C2PDF_Konfig_AltObject)
        DeleteConfigAlt(config.ID)
        AddConfigAlt(config)
    End Sub

    ''' <summary>
    ''' Reads one stored value of the account (kind "Setting": the account's key/value store).
    ''' ResultObjectList(0)("Value") holds the value; an unknown name gives an empty value and Success = False.
    ''' </summary>
    Public Function ReadCustomerContacts(ByVal kind As String, ByVal name As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Dim entry As New Dictionary(Of String, Object) From {{"Name", name}, {"Value", ""}}
        If kind = "Setting" Then
            Dim res = connectBase(String.Format("SELECT valuecontent FROM settings_key_value_store WHERE accountID = '{0}' AND keyname = '{1}' AND disabled = 0", AccountID, SqlSanitizeString(name)), 1)
            If res.Success AndAlso res.ResultList.Count > 0 Then
                entry("Value") = res.ResultList(0)
                result.Success = True
            Else
                result.HasError = Not res.Success
                result.ExceptionMessage = res.ExceptionMessage
            End If
        End If
        result.ResultObjectList.Add(entry)
        Return result
    End Function

    ''' <summary>
    ''' Moves the file docstore of the account into the database docstore: the files, then their versions.
    ''' </summary>
    Public Function ConvertFileDocStoreToDBDocStore() As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Dim files = ConvertLocalFilesToDBwithoutVersions()
        Dim versions = ConvertLocalVersionsToDBVersions()
        result.Success = files.Success AndAlso versions.Success
        result.HasError = files.HasError OrElse versions.HasError
        result.ResultMessages.AddRange(files.ResultMessages)
        result.ResultMessages.AddRange(versions.ResultMessages)
        result.ResultMessage = files.ResultMessage & versions.ResultMessage
        Return result
    End Function
End Class
