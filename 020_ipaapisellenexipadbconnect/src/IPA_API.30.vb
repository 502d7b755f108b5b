' Checks that an Akte belongs to the current account and that the current user may open it, then
' lists its document IDs; it also adds metadata field definitions to a document type of the
' current account. Each step is a SQL string built by concatenation and run through _doQuery,
' using the AccountID and UserID of the surrounding IPA_API instance. Refused checks return an
' OperationalResult with Success False. The four AddMetadataToDoctype overloads follow one
' pattern: confirm the DOCTYPELEVEL row belongs to AccountID, then insert into METADATA_DOCTYPE,
' differing only in whether STELLEN, AKTIV and RUNCODE are written.
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Partial Public Class IPA_API
    Public Function GetDocsOfAkte(AkteID) As OperationalResult(Of String)
        Dim akteKey As Long
        ' AkteID is untyped, so it is parsed to Long first; input such as "12a" or Nothing stops
        ' here with Success False before any query runs.
        If Not Long.TryParse(CStr(AkteID), akteKey) Then
            Return New OperationalResult(Of String) With {.Success = False}
        End If
        ' Writing the parsed number back means every later SQL string embeds plain digits, so "
        ' 42" becomes 42.
        AkteID = akteKey

        ' Limits the Akte to the current AccountID; an Akte of another account is refused the same
        ' way as one that does not exist.
        Dim rOO = _doQuery("SELECT AKTEN_ID FROM AKTE WHERE ACCOUNT_ID = " & AccountID & " AND AKTEN_ID = " & AkteID & "", 1)
        If rOO.ResultList.Count <= 0 Then
            Dim res = New OperationalResult(Of String)
            res.Success = False
            Return res
        End If

        ' The first result entry is read as the access mode and picks the permission check below;
        ' the group checks also read a second entry as ACCESS_TYPE.
        Dim Akterdefine = _doQuery("SELECT MODE_ FROM AKTE WHERE AKTEN_ID = " & AkteID & "", 1)
        Select Case CType(Akterdefine.ResultList(0), AkteObject.Accessmode)
            Case AkteObject.Accessmode.UserOnly
                Dim aka = _doQuery("SELECT AKTEN_ID FROM AKTEN_ACCESS WHERE USER_ID = " & UserID & " AND AKTEN_ID = " & AkteID & "", 1)
                'Check if User has Access to this Akte
                If aka.ResultList.Count <= 0 Then
                    Dim res = New OperationalResult(Of String)
                    res.Success = False
                    Return res
                End If
            ' Mode 0 grants access only through a group: the user needs at least one GROUPDEFINE
            ' whose ACCESS_TYPE matches.
            Case 0
                Dim akgp = _doQuery("SELECT TOP(1) GROUP_ID FROM USER_GROUPDEFINE  INNER JOIN GROUPDEFINE ON USER_GROUPDEFINE.GROUPDEFINE_ID = GROUPDEFINE.ID" &
                                         " WHERE USER_ID = " & UserID & " AND ACCESS_TYPE = " & _escapeString(CStr(Akterdefine.ResultList(1))), 1)
                If akgp.ResultList.Count <= 0 Then
                    Dim res = New OperationalResult(Of String)
                    res.Success = False
                    Return res
                End If
            ' Any other mode accepts either a direct AKTEN_ACCESS row or a matching group; AndAlso
            ' runs the group query only when the direct check found nothing.
            Case Else
                Dim aka = _doQuery("SELECT AKTEN_ID FROM AKTEN_ACCESS WHERE USER_ID = " & UserID & " AND AKTEN_ID = " & AkteID & "", 1)
                'Check if User has Access to this Akte
                If aka.ResultList.Count <= 0 AndAlso _doQuery("SELECT TOP(1) GROUP_ID FROM USER_GROUPDEFINE  INNER JOIN GROUPDEFINE ON USER_GROUPDEFINE.GROUPDEFINE_ID = GROUPDEFINE.ID" &
                                         " WHERE USER_ID = " & UserID & " AND ACCESS_TYPE = " & _escapeString(CStr(Akterdefine.ResultList(1))), 1).ResultList.Count <= 0 Then
                    Dim res = New OperationalResult(Of String)
                    res.Success = False
                    Return res
                End If
        End Select

        ' Reached only after the checks pass; the query's own result is returned, so the document
        ' IDs are in ResultList.
        Dim query = _doQuery("SELECT ID FROM DOKUMENTE WHERE AKTEN_ID = " & AkteID & "", 1)
        Return query
    End Function

    Public Function AddMetadataToDoctype(doctypeID As Integer, Name As String, Datatyp As DocTypeMetadataObject.Datentyp, Required As Boolean, Optional CheckDuplicate As Boolean = False) As OperationalResult(Of String)
        ' The DOCTYPELEVEL lookup ties doctypeID to AccountID, and the same value is then stored
        ' as DOCTYPELEVEL_ID.
        Dim ff = _doQuery("SELECT NAME FROM DOCTYPELEVEL WHERE ACCOUNT_ID = " & AccountID & " AND DOCTYPE_ID = " & doctypeID & "", 1)
        If ff.ResultList.Count > 0 Then
            Dim q = _doQuery("INSERT INTO METADATA_DOCTYPE(DOCTYPELEVEL_ID, NAME, DATENTYP, REQUIRED, CHECK_DUPLICATE_VALUES) VALUES (" & doctypeID & ", " & _escapeString(Name) & ", " & Convert.ToInt32(Datatyp) & ", " & _boolToSql(Required) & ", " & _boolToSql(CheckDuplicate) & ")", 1)
            ' Copies the first entry of the insert's result into Result so callers can read it
            ' directly.
            q.Result = q.ResultList(0)
            Return q
        End If
        ' Unlike the access failures above, this sets HasError as well as Success False.
        Return New OperationalResult(Of String) With {.HasError = True, .Success = False}
    End Function

    ''' <summary>
    ''' Same as the first overload, but also writes Digits into the STELLEN column.
    ''' </summary>
    Public Function AddMetadataToDoctype(doctypeID As Integer, Name As String, Datatyp As DocTypeMetadataObject.Datentyp, Required As Boolean, Digits As Integer, Optional CheckDuplicate As Boolean = False) As OperationalResult(Of String)
        Dim ff = _doQuery("SELECT NAME FROM DOCTYPELEVEL WHERE ACCOUNT_ID = " & AccountID & " AND DOCTYPE_ID = " & doctypeID & "", 1)
        If ff.ResultList.Count > 0 Then
            Dim q = _doQuery("INSERT INTO METADATA_DOCTYPE(DOCTYPELEVEL_ID, NAME, DATENTYP, REQUIRED, STELLEN, CHECK_DUPLICATE_VALUES) VALUES (" & doctypeID & ", " & _escapeString(Name) & ", " & Convert.ToInt32(Datatyp) & ", " & _boolToSql(Required) & ", " & Digits & ", " & _boolToSql(CheckDuplicate) & ")", 1)
            q.Result = q.ResultList(0)
            Return q
        End If
        Return New OperationalResult(Of String) With {.HasError = True, .Success = False}
    End Function

    ''' <summary>
    ''' Writes AKTIV as the integer value of the Activity enum and RunCode as an escaped string.
    ''' </summary>
    Public Function AddMetadataToDoctype(doctypeID As Integer, Name As String, Datatyp As DocTypeMetadataObject.Datentyp, Required As Boolean, Aktiv As DocTypeMetadataObject.Activity, RunCode As String, Optional CheckDuplicate As Boolean = False) As OperationalResult(Of String)
        Dim ff = _doQuery("SELECT NAME FROM DOCTYPELEVEL WHERE ACCOUNT_ID = " & AccountID & " AND DOCTYPE_ID = " & doctypeID & "", 1)
        If ff.ResultList.Count > 0 Then
            Dim q = _doQuery("INSERT INTO METADATA_DOCTYPE(DOCTYPELEVEL_ID, NAME, DATENTYP, REQUIRED, AKTIV, RUNCODE, CHECK_DUPLICATE_VALUES) VALUES (" & doctypeID & ", " & _escapeString(Name) & ", " & Convert.ToInt32(Datatyp) & ", " & _boolToSql(Required) & ", " & Convert.ToInt32(Aktiv) & ", " & _escapeString(RunCode) & ", " & _boolToSql(CheckDuplicate) & ")", 1)
            q.Result = q.ResultList(0)
            Return q
        End If
        Return New OperationalResult(Of String) With {.HasError = True, .Success = False}
    End Function

    ''' <summary>
    ''' Combines both variants, writing AKTIV, RUNCODE and STELLEN in that column order.
    ''' </summary>
    Public Function AddMetadataToDoctype(doctypeID As Integer, Name As String, Datatyp As DocTypeMetadataObject.Datentyp, Required As Boolean, Aktiv As DocTypeMetadataObject.Activity, RunCode As String, Digits As Integer, Optional CheckDuplicate As Boolean = False) As OperationalResult(Of String)
        Dim ff = _doQuery("SELECT NAME FROM DOCTYPELEVEL WHERE ACCOUNT_ID = " & AccountID & " AND DOCTYPE_ID = " & doctypeID & "", 1)
        If ff.ResultList.Count > 0 Then
            Dim q = _doQuery("INSERT INTO METADATA_DOCTYPE(DOCTYPELEVEL_ID, NAME, DATENTYP, REQUIRED, AKTIV, RUNCODE, STELLEN, CHECK_DUPLICATE_VALUES) VALUES (" & doctypeID & ", " & _escapeString(Name) & ", " & Convert.ToInt32(Datatyp) & ", " & _boolToSql(Required) & ", " & Convert.ToInt32(Aktiv) & ", " & _escapeString(RunCode) & ", " & Digits & ", " & _boolToSql(CheckDuplicate) & ")", 1)
            q.Result = q.ResultList(0)
            Return q
        End If
        Return New OperationalResult(Of String) With {.HasError = True, .Success = False}
    End Function

End Class
