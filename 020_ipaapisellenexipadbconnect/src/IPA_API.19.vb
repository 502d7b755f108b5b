' Appointment and template data access for one account: each method builds a SQL statement scoped
' by AccountID and runs it through LoadFullLine, passing 1 for SELECT queries and 2 for INSERT and
' UPDATE statements. The readers take the flat string list that LoadFullLine returns and walk it
' in fixed-width row blocks. Each block becomes an appointment, document or template object that
' is added to ResultObjectList. The appointment and template readers then clear ResultList, so
' callers see only the objects. Failures, including caught exceptions, are reported through the
' Success, HasError, HasException and ResultMessage flags of the same OperationalResult.
Imports pelvozo.logging
Imports Newtonsoft.Json
Imports System.Dynamic
Partial Public Class IPA_API

#Region "Appointment Manegament"
    ''' <summary>
    ''' Loads this account's appointments for one document. The flat result is read row by row, and
    ''' row z starts at index 8*z. For z=2 the comment is at 5+16=21 and the user at 6+16=22; index
    ''' 7+8*z is not read.
    ''' </summary>
    Public Function GetAllAppointmentsForDoc(DocID As Integer) As OperationalResult(Of String)
        Dim hr As New OperationalResult(Of String)

        Try
            hr = LoadFullLine("SELECT [ID], [docID], [Timestamp], [Wiederkehr],[Grund], [Kommentar], [User] FROM _Appointments WHERE Account=" & AccountID & " AND docID=" & DocID, 1)
            ' On a failed query the result is returned as it is, which skips the ResultList.Clear
            ' at the end.
            If hr.Success = False Then Return hr
            Dim liste As List(Of String) = hr.ResultList
            If liste.Count > 0 Then
                Dim Width As Integer = 8 'Breite der Datentabelle
                ' Dividing with / gives a Double, which CType rounds to the nearest integer; 16
                ' strings give 2 rows.
                Dim Count As Integer = CType(liste.Count / Width, Integer)
                Dim z As Integer = 0
                For i As Integer = 1 To Count Step 1
                    Dim AppObj As New ipadbconnect.objects.Appointments_Object
                    AppObj.AppointmentID = liste(0 + 8 * z)
                    AppObj.docID = liste(1 + 8 * z)
                    AppObj.Timestamp = liste(2 + 8 * z)
                    AppObj.Wiederkehr = liste(3 + 8 * z)
                    AppObj.Grund = liste(4 + 8 * z)
                    AppObj.Kommentar = liste(5 + 8 * z)
                    AppObj.UserID = liste(6 + 8 * z)

                    hr.ResultObjectList.Add(AppObj)
                    z += 1
                Next
            End If

        Catch ex As Exception
            ' The catch keeps whatever hr held at that moment, sets the failure flags and stores
            ' the exception message as ResultMessage.
            hr.HasError = True
            hr.Success = False
            hr.HasException = True
            hr.ResultMessage = ex.Message
        End Try
        ' This runs on success and after a caught exception, so callers get only ResultObjectList
        ' and the raw strings are dropped.
        hr.ResultList.Clear()
        Return hr
    End Function
    ''' <summary>
    ''' Uses the same mapping as GetAllAppointmentsForDoc, but covers every appointment in the
    ''' account.
    ''' </summary>
    Public Function GetAllAppointments() As OperationalResult(Of String)
        Dim hr As New OperationalResult(Of String)
        Try
            hr = LoadFullLine("SELECT [ID], [docID], [Timestamp], [Wiederkehr],[Grund], [Kommentar], [User] FROM _Appointments WHERE Account=" & AccountID, 1)
            If hr.Success = False Then Return hr
            Dim liste As List(Of String) = hr.ResultList
            If liste.Count > 0 Then
                Dim Width As Integer = 8 'Breite der Datentabelle
                Dim Count As Integer = CType(liste.Count / Width, Integer)
                Dim z As Integer = 0
                For i As Integer = 1 To Count Step 1
                    Dim AppObj As New ipadbconnect.objects.Appointments_Object
                    AppObj.AppointmentID = liste(0 + 8 * z)
                    AppObj.docID = liste(1 + 8 * z)
                    AppObj.Timestamp = liste(2 + 8 * z)
                    AppObj.Wiederkehr = liste(3 + 8 * z)
                    AppObj.Grund = liste(4 + 8 * z)
                    AppObj.Kommentar = liste(5 + 8 * z)
                    AppObj.UserID = liste(6 + 8 * z)
                    hr.ResultObjectList.Add(AppObj)
                    z += 1
                Next
            End If
        Catch ex As Exception
            hr.HasError = True
            hr.Success = False
            hr.HasException = True
            hr.ResultMessage = ex.Message
        End Try
        hr.ResultList.Clear()
        Return hr
    End Function
    ''' <summary>
    ''' Uses the same mapping, filtered on the [User] column, which is bracketed because USER is a
    ''' reserved word in SQL Server.
    ''' </summary>
    Public Function GetAllAppointmentsForUser(localUserID As Integer) As OperationalResult(Of String)
        Dim hr As New OperationalResult(Of String)
        Try
            hr = LoadFullLine("SELECT [ID], [docID], [Timestamp], [Wiederkehr],[Grund], [Kommentar], [User] FROM _Appointments WHERE Account=" & AccountID & " AND [User]=" & localUserID, 1)
            If hr.Success = False Then Return hr
            Dim liste As List(Of String) = hr.ResultList
            If liste.Count > 0 Then
                Dim Width As Integer = 8 'Breite der Datentabelle
                Dim Count As Integer = CType(liste.Count / Width, Integer)
                Dim z As Integer = 0
                For i As Integer = 1 To Count Step 1
                    Dim AppObj As New ipadbconnect.objects.Appointments_Object
                    AppObj.AppointmentID = liste(0 + 8 * z)
                    AppObj.docID = liste(1 + 8 * z)
                    AppObj.Timestamp = liste(2 + 8 * z)
                    AppObj.Wiederkehr = liste(3 + 8 * z)
                    AppObj.Grund = liste(4 + 8 * z)
                    AppObj.Kommentar = liste(5 + 8 * z)
                    AppObj.UserID = liste(6 + 8 * z)

                    hr.ResultObjectList.Add(AppObj)
                    z += 1
                Next
            End If
        Catch ex As Exception
            hr.HasError = True
            hr.Success = False
            hr.HasException = True
            hr.ResultMessage = ex.Message
        End Try
        hr.ResultList.Clear()
        Return hr
    End Function
    Public Function EditAppointment(AppObj As ipadbconnect.objects.Appointments_Object) As OperationalResult(Of String)
        ' Writes all editable fields back in one UPDATE. The row must match both its ID and this
        ' account, so an appointment of another account is left unchanged. The timestamp is
        ' written as yyyy-MM-dd text, so only the date part is stored. Kommentar is the only value
        ' passed through Secure and quoted.
        Return LoadFullLine("UPDATE _Appointments SET [docID]=" & AppObj.docID & ", [Timestamp]='" & AppObj.Timestamp.ToString("yyyy-MM-dd") & "', [Wiederkehr]=" & AppObj.Wiederkehr & ", Grund=" & AppObj.Grund & ", Kommentar='" & Secure(AppObj.Kommentar) & "', [User]=" & AppObj.UserID & " WHERE ID=" & AppObj.AppointmentID & " AND [Account]=" & AccountID, 2)
    End Function
#End Region

#Region "Template Management "
    Public Function GetAllDocsOfAccount() As OperationalResult(Of String)
        ' Returns the raw ResultList of IDs, one string per document, limited to documents whose
        ' status is above zero. No objects are built.
        Return LoadFullLine("SELECT ID FROM _Docs WHERE Account=" & AccountID & " AND status >0", 1)
    End Function
    Public Function GetAllDocsInAccount() As OperationalResult(Of String)
        ' Unlike the appointment readers, there is no Try block and ResultList is not cleared.
        ' Callers therefore receive both the raw strings and the DocObject list, and any exception
        ' reaches the caller.
        Dim hr As OperationalResult(Of String) = LoadFullLine("SELECT ID, originalname, createdate, status FROM [_Docs] WHERE Account=" & AccountID, 1)
        If hr.Success = True Then
            If hr.ResultList.Count > 0 Then
                Dim Width As Integer = 4 'Breite der Datentabelle
                ' Each row is four columns wide; for z=1 the ID is at index 4 and the status at
                ' index 7.
                Dim Count As Integer = CType(hr.ResultList.Count / Width, Integer)
                Dim z As Integer = 0
                For i As Integer = 1 To Count Step 1
                    Dim DocObj As New ipadbconnect.objects.DocObject
                    DocObj.ID = hr.ResultList(0 + 4 * z)
                    DocObj.originalname = hr.ResultList(1 + 4 * z)
                    DocObj.createdate = hr.ResultList(2 + 4 * z)
                    DocObj.status = hr.ResultList(3 + 4 * z)
                    hr.ResultObjectList.Add(DocObj)
                    z += 1
                Next
            End If
            Return hr
        Else
            Return hr
        End If
    End Function
    Public Function AddTemplate(Template As ipadbconnect.objects.Template_Object) As OperationalResult(Of String)
        ' Stays an empty new result when the insert fails, so the insert's own failure details are
        ' not passed back.
        Dim hr As New OperationalResult(Of String)

        Dim RefFulltext As String = Secure(Template.RefFulltext)
        Dim RefHeadertext As String = Secure(Template.RefHeadertext)
        ' Name, anchors and both texts go through Secure. Active is stored as BoolAsInt's result,
        ' and the account comes from AccountID rather than from the template.
        Dim Query = LoadFullLine("INSERT INTO [_Templates] ([Name], [Headertext], [Fulltext], [Anker1], [Anker2], [active], [doctypeid], [Account]) VALUES ('" & Secure(Template.Name) & "', '" & RefHeadertext & "', '" & RefFulltext & "', '" & Secure(Template.anker1) & "', '" & Secure(Template.anker2) & "', '" & BoolAsInt(Template.active) & "', '" & Template.doctypeID & "', '" & AccountID & "')", 2)
        If Query.Success = True Then
            ' The new ID is looked up by name alone, without an account filter, so ResultList
            ' holds every template ID with that name.
            hr = LoadFullLine("SELECT ID FROM _Templates WHERE Name='" & Secure(Template.Name) & "'", 1)
        End If
        Return hr
    End Function
    Public Function EditTemplate(Template As ipadbconnect.objects.Template_Object) As OperationalResult(Of String)
        Dim RefFulltext As String = Secure(Template.RefFulltext)
        Dim RefHeadertext As String = Secure(Template.RefHeadertext)
        ' Overwrites every editable column of the template with the given ID in this account.
        ' doctypeID and the BoolAsInt value are placed in the statement unquoted.
        Dim hr As OperationalResult(Of String) = LoadFullLine("UPDATE [_Templates] SET [Name]='" & Secure(Template.Name) & "', [Headertext]='" & RefHeadertext & "', [Fulltext]='" & RefFulltext & "', [Anker1]='" & Secure(Template.anker1) & "', [Anker2]='" & Secure(Template.anker2) & "', [Active]=" & BoolAsInt(Template.active) & ", [doctypeid]=" & Template.doctypeID & " WHERE Account=" & AccountID & " AND ID=" & Template.ID, 2)
        Return hr
    End Function
    Public Function DeleteTemplate(TemplateID As Integer) As OperationalResult(Of String)
        'Templates werden nicht gelöscht. Ungewollt deaktivierte Vorlagen müssen über den Backoffice wieder aktiviert werden
        Dim hr As OperationalResult(Of String) = LoadFullLine("UPDATE [_Templates] SET active=0 WHERE Account=" & AccountID & " AND [ID]=" & TemplateID, 2)
        Return hr
    End Function
    ''' <summary>
    ''' Deactivates active templates of this account in two passes. The second UPDATE runs only if
    ''' the first succeeded, and hr then holds the second pass's result. A caller therefore sees the
    ''' first pass's outcome only when that pass fails.
    ''' </summary>
    Public Function DeactivateMisconfiguredTemplates() As OperationalResult(Of String)
        Dim hr As New OperationalResult(Of String)
        Try
            hr = LoadFullLine("UPDATE [_Templates] SET [active]=0 WHERE [active]=1 AND [Account]=" & AccountID & " AND (RIGHT(Headertext,6)='%EOT%' OR RIGHT(Fulltext,6)='%EOT%')", 2)
            If hr.Success = True Then
                ' Rows already switched off by the first pass no longer match active=1 here.
                hr = LoadFullLine("UPDATE [_Templates] SET [active]=0 WHERE [active]=1 AND [Account]=" & AccountID & " AND (Headertext LIKE '%[^%EOT%]%' OR Fulltext LIKE '%[^%EOT%]%')", 2)
            End If
        Catch ex As Exception
            hr.HasError = True
            hr.Success = False
            hr.HasException = True
            hr.ResultMessage = ex.Message
        End Try

        Return hr
    End Function
    ''' <summary>
    ''' OnlyActive=True adds Active=1, which hides templates switched off by DeleteTemplate or
    ''' DeactivateMisconfiguredTemplates.
    ''' </summary>
    Public Function GetAllTemplates(OnlyActive As Boolean) As OperationalResult(Of String)
        Dim hr As New OperationalResult(Of String)
        Try
            If (OnlyActive = False) Then
                hr = LoadFullLine("SELECT [ID], [Name], [Headertext], [Fulltext], [Anker1], [Anker2], [Active],[doctypeid] FROM [_Templates] WHERE Account=" & AccountID, 1)
            Else
                hr = LoadFullLine("SELECT [ID], [Name], [Headertext], [Fulltext], [Anker1], [Anker2], [Active],[doctypeid] FROM [_Templates] WHERE Account=" & AccountID & " AND Active=1", 1)
            End If
            If hr.Success = False Then Return hr
            Dim liste As List(Of String) = hr.ResultList
            If liste.Count > 0 Then
                Dim Width As Integer = 9 'Breite der Datentabelle
                ' Rows are read as 9 strings wide; for z=1 the ID is at index 9 and doctypeID at
                ' index 16, and index 8+9*z is not read.
                Dim Count As Integer = CType(liste.Count / Width, Integer)
                Dim z As Integer = 0
                For i As Integer = 1 To Count Step 1
                    Dim TempObj As New ipadbconnect.objects.Template_Object
                    TempObj.ID = liste(0 + 9 * z)
                    TempObj.Name = liste(1 + 9 * z)
                    TempObj.RefHeadertext = liste(2 + 9 * z)
                    TempObj.RefFulltext = liste(3 + 9 * z)
                    TempObj.anker1 = liste(4 + 9 * z)
                    TempObj.anker2 = liste(5 + 9 * z)
                    TempObj.active = liste(6 + 9 * z)
                    TempObj.doctypeID = liste(7 + 9 * z)

                    hr.ResultObjectList.Add(TempObj)
                    z += 1
                Next
            End If
        Catch ex As Exception
            hr.HasError = True
            hr.Success = False
            hr.HasException = True
            hr.ResultMessage = ex.Message
        End Try
        ' As in the appointment readers, only ResultObjectList is left for the caller.
        hr.ResultList.Clear()
        Return hr
    End Function
#End Region
End Class
