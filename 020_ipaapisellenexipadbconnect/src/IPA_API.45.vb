' Manages an account's client-activation and license data through SQL statements passed to
' DataControl, each scoped to the current AccountID. The activation methods count the account's
' active apichestclients rows and compare that count with GetMaxClients before enabling or
' disabling clients. The license methods read and write columns of the account's partner row.
' Private helpers handle string escaping, id-based de-duplication, SHA-512 hex hashing, key
' derivation and XML round-tripping.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography

Imports System.IO
Imports System.Xml.Serialization
Imports pelvozo.logging


Partial Public Class IPA_API

#Region "APIServerAccesscommand"
    Public Function ResetServerlicenses() As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        ' The statement's outcome is ignored, so this method reports success even when the delete
        ' fails.
        Dim id = DataControl("Delete from apiserverlic where accountid =" & AccountID & ";", 1).Success
        result.Success = True
        Return result
    End Function

    ''' <summary>
    ''' Disables active clients that exceed the maximum number of licensed clients.
    ''' </summary>
    Public Function DisableUnlicensedClients() As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        Dim maxclients As Integer = GetMaxClients()
        Dim id = DataControl("SELECT id FROM apichestclients WHERE accountid =" & AccountID & " AND active = '1'", 1)
        Dim cnt As Integer = id.ResultList.Count
        ' Example: with 7 active clients and a limit of 5, the loop runs i = 0 to 1 and
        ' deactivates the first two ids returned by the query.
        If cnt > maxclients Then
            For i As Integer = 0 To id.ResultList.Count - maxclients - 1
                DataControl("UPDATE apichestclients SET active = '0' WHERE id = " & id.ResultList(i) & ";", 2)
            Next
            ' Success is set without checking the individual UPDATE results.
            result.Success = True
            Return result
        Else
            result.Success = True
            Return result
        End If
    End Function

    Public Function EnableUser(userID As Integer) As Boolean
        Dim max = GetMaxClients()
        Dim cur = DataControl("SELECT * FROM apichestclients AS aclient WHERE aclient.accountid=" & AccountID & " AND active='1'", 1)
        ' The limit is checked before the update, so a client is enabled only while fewer than the
        ' maximum are active. Example: limit 5 and 4 active allows it, while 5 active returns
        ' False without any write.
        If cur.ResultList.Count < max Then
            Return DataControl("UPDATE apichestclients SET active='1' WHERE id=" & userID & " AND accountid =" & AccountID & ";", 2).Success
        Else
            Return False
        End If
    End Function

    Public Function DisableUser(userID As Integer) As OperationalResult(Of String)
        Return DataControl("UPDATE apichestclients SET active='0' WHERE id=" & userID & " AND accountid =" & AccountID & ";", 2)
    End Function


    Public Function SetLicenseFunction(licensefunction As String, writeAs As String) As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        ' The caller must pass this exact access string, otherwise the method fails before
        ' touching the database.
        If writeAs <> "<WRITE_ACCESS_KEY>" Then
            result.Success = False
            Return result
        End If

        If (DataControl("UPDATE partner Set license_function = '" & Replace_Escapespace(licensefunction) & "' WHERE accountid = " & AccountID & ";", 2).Success) Then
            result.Success = True
            Return result
        Else
            result.Success = False
            Return result
        End If
    End Function
    Public Function GetLicenseFunction() As String
        ' Only the first value of the result list is returned, so the account is expected to have
        ' a partner row.
        Return DataControl("SELECT license_function FROM partner WHERE accountid = " & AccountID & ";", 1).ResultList.Item(0)
    End Function

    Public Function GetLicenseKeyFromAccount() As OperationalResult(Of String)
        Return DataControl(String.Format("SELECT Licensekey FROM partner WHERE accountid = {0}", AccountID), 1)
    End Function

    Public Function EditLicenseKeyToAccount(Licensekey As String) As OperationalResult(Of String)
        ' Only the key is inserted through the format placeholder, and AccountID is appended after
        ' formatting.
        Return DataControl(String.Format("UPDATE partner SET licensekey = '{0}' WHERE accountid = ", Replace_Escapespace(Licensekey)) & AccountID & ";", 2)
    End Function

    Public Function DeleteLicenseKeyToAccount() As OperationalResult(Of String)
        Return DataControl("UPDATE partner SET licensekey = NULL WHERE accountid =" & AccountID & ";", 2)
    End Function


#End Region

#Region "api filter"
    ''' <summary>
    ''' Keeps the first object seen for each id and preserves input order. Example: ids 3, 5, 3 give
    ''' 3, 5. The id member is late-bound, so any object exposing id is accepted.
    ''' </summary>
    Private Function SortDistinctByID(Of T0)(ificrObject As List(Of Object)) As List(Of Object)
        Dim resultList As List(Of Object) = New List(Of Object)
        For Each ificrobject0 In ificrObject
            If Not CheckifId(resultList, ificrobject0.id) Then
                resultList.Add(ificrobject0)
            End If
        Next
        Return resultList
    End Function

    Private Function CheckifId(ificrObject As List(Of Object), id As Integer) As Boolean
        Try
            ' Any exception during the late-bound lookup is treated as "not found", so such an
            ' element is added to the result.
            Dim tmp As Object = ificrObject.Find(Function(match) match.id = id)
            If IsNothing(tmp) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

#Region "Commen Functions"
    Private Function Replace_Escapespace(s As String) As String
        If IsNothing(s) Then
            Return s
        Else
            ' Backslashes are escaped first so that the backslashes added for quotes are not
            ' doubled again. Example: O'Brien becomes O\'Brien.
            Return New StringBuilder(s).Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").ToString()
        End If
    End Function

    ''' <summary>
    ''' Returns the SHA-512 digest of the value's UTF-8 bytes as 128 lowercase hex characters, or an
    ''' empty string if any step throws.
    ''' </summary>
    Private Function GetSHA512Hash(Ico As Object) As String
        Try
            Dim hasher As SHA512 = SHA512.Create()
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(Ico)
            Dim hash As Byte() = hasher.ComputeHash(bytes)
            Dim hashStr As StringBuilder = New StringBuilder()
            For i As Integer = 0 To hash.Length - 1
                hashStr.Append(hash(i).ToString("x2"))
            Next
            Return hashStr.ToString()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function CreateFixKey() As String
        Dim Loginkey = "<FIX_KEY_SALT>"
        Dim apiacclicid = DataControl("SELECT CONCAT(id,passphrase) AS inhalt FROM partner WHERE accountid=" & AccountID & ";", 1)
        ' The digit-mapped id and passphrase are placed before the salt and cut to 8 characters.
        ' Substring throws if the combined text is shorter than 8.
        Loginkey = FilterSignsAndLetters(apiacclicid.ResultList(0)) & Loginkey
        Loginkey = Loginkey.Substring(0, 8)
        Return Loginkey
    End Function

    Private Function FilterSignsAndLetters(En As Object) As String
        ' Every non-digit is removed first, and the replacement table is then applied in order to
        ' what remains.
        Dim rgx As Regex = New Regex("[^0-9]")
        Dim cleanText As String = rgx.Replace(En.ToString().ToUpper(), "")

        Return cleanText.ToString().
            Replace("0", "O").
            Replace("2", "x").
            Replace("3", "U").
            Replace("4", "5").
            Replace("6", "m").
            Replace("7", "d").
            Replace("8", "C").
            Replace("9", "q").
            Replace("/", "U").
            Replace("\", "A").
            Replace("(", "2").
            Replace(")", "9").
            Replace("’", "6").
            Replace("=", "T").
            Replace("?", "e").
            Replace("&", "E").
            Replace("%", "8").
            Replace("#", "Z").
            Replace("+", "X").
            Replace("~", "S").
            Replace("<", "F").
            Replace(">", "b").
            Replace("-", "e").
            Replace("⁄", "A").
            Replace("‹", "n").
            Replace("›", "v")
    End Function

    ''' <summary>
    ''' Any nonzero value maps to True, for example -1 or 2.
    ''' </summary>
    Private Function intToBoolean(ByVal value As Integer) As Boolean
        If value = 0 Then
            Return False
        End If
        Return True
    End Function

    Private Function BooleanToint(ByVal value As Boolean) As Integer
        If value Then
            Return 1
        End If
        Return 0
    End Function

    Private Function SerializeObject(ObjectIn As Object) As String
        Dim s As New XmlSerializer(ObjectIn.GetType)
        Dim ms As New MemoryStream
        s.Serialize(ms, ObjectIn)

        Dim tr As New StreamReader(ms)
        ' Serialization leaves the stream position at the end, so it is rewound before reading or
        ' the result would be empty.
        tr.BaseStream.Seek(0, SeekOrigin.Begin)
        Return tr.ReadToEnd
    End Function

    Private Function DeSerializeObject(objectType As Type, sText As String) As Object
        Dim ms As New IO.MemoryStream
        Dim sw As New StreamWriter(ms)

        sw.BaseStream.Seek(0, SeekOrigin.End)
        sw.WriteLine(sText)
        ' Closing the writer flushes the text into the memory stream. ToArray still works on the
        ' closed stream and yields a fresh readable stream that starts at position 0.
        sw.Close()

        ms = New MemoryStream(ms.ToArray)
        Dim s As New XmlSerializer(objectType)
        Dim t = s.Deserialize(ms)
        ms.Close()

        Return t
    End Function
#End Region


End Class
