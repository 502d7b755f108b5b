' Manages per-account document-type metadata definitions and the values those definitions hold for
' single documents, all through SQL strings passed to SendQuerry. Each method first runs a lookup
' restricted to the current AccountID. It sends its write or detail query only when that lookup
' returns at least one entry in ResultList. When the lookup finds nothing, the method returns a
' fresh OperationalResult with HasError True and Success False instead of a query result. Reading
' metadata turns the flat ResultList into DocTypeMetadataObject instances stored in
' ResultObjectList.
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Newtonsoft.Json
Imports connect
Imports zalratec.CacheManagement

Partial Public Class IPA_API

#Region "Doctype-Metadat"

    ''' <summary>
    ''' Overwrites every stored column of one metadata definition at once, so callers must pass the
    ''' current values for any fields they do not mean to change.
    ''' </summary>
    Public Function EditMetadataFromDoctype(doctypemetadataID As Integer, Name As String, Datatyp As Global.ipa_api.sellenex.ipadbconnect.objects.DocTypeMetadataObject.Datentyp, Required As Boolean, Aktiv As Global.ipa_api.sellenex.ipadbconnect.objects.DocTypeMetadataObject.Activity, RunCode As String, Digits As Integer, CheckDuplicate As Boolean) As OperationalResult(Of String)

        'schauen ob die doctypemetadaten-ID überhaupt existiert
        Dim res As OperationalResult(Of String) = SendQuerry("select t.id from dbdoctypes_metadata t where t.AccountID =" & AccountID & " and t.ID = " & doctypemetadataID, 1)
        ' An empty ResultList means the ID is unknown or belongs to another account, and then no
        ' update is sent.
        If res.ResultList.Count > 0 Then 'wenn übergebene doctypemetadaten-ID in der DB existiert -> Daten in DB aktualisieren
            ' Enum parameters are stored as their integer values, which GetAllMetadataFromDoctype
            ' casts back to Datentyp and Activity when reading.
            res = SendQuerry("update dbdoctypes_metadata set Name='" & encode(Name) & "', Datentyp = " & Convert.ToInt32(Datatyp) & ", Required = " & encodeBool(Required) & ", Aktiv = " & Convert.ToInt32(Aktiv) & ", Runcode = '" & encode(RunCode) & "', Digits = " & Digits & ", CheckDuplicate = " & encodeBool(CheckDuplicate) & " where ID = " & doctypemetadataID, 2)
        Else
            ' This replaces the lookup result, so the caller sees only the error flags and not the
            ' empty lookup.
            res = New OperationalResult(Of String) With {.HasError = True, .Success = False}
        End If

        Return res

    End Function

    ''' <summary>
    ''' Removes a metadata definition after confirming it belongs to the current account; rows in
    ''' dbdoctypes_deflink that refer to it are not touched here.
    ''' </summary>
    Public Function DeleteMetadataFromDoctype(doctypemetadataID As Integer) As OperationalResult(Of String)

        'schauen ob die doctypemetadaten-ID überhaupt existiert
        Dim res As OperationalResult(Of String) = SendQuerry("select t.id from dbdoctypes_metadata t where t.AccountID =" & AccountID & " and t.ID = " & doctypemetadataID, 1)
        If res.ResultList.Count > 0 Then 'wenn übergebene doctypemetadaten-ID in der DB existiert -> aus DB löschen
            res = SendQuerry("delete from dbdoctypes_metadata where ID = " & doctypemetadataID, 2)
        Else
            res = New OperationalResult(Of String) With {.HasError = True, .Success = False}
        End If

        Return res

    End Function

    ''' <summary>
    ''' Information der Metadaten, welche einem Doctype zugewiesen sind, wird abgerufen.
    ''' </summary>
    ''' <param name="doctypeID">ID des Doctype von dem die Metadaten geladen werden</param>
    ''' <returns>Result enthält eine Liste mit Objekten (ipa_api.sellenex.ipadbconnect.objects.DocTypeMetadataObject) der Metadaten</returns>
    Public Function GetAllMetadataFromDoctype(doctypeID As Integer) As OperationalResult(Of String)

        'schauen ob die übergebene DoctypeID existiert
        Dim res As OperationalResult(Of String) = SendQuerry("select d.ID from dbdoctypes_metadata d inner join dbdoctypes_deflink l on d.id = l.MetadataID where d.AccountID = " & AccountID & " and DoctypeID = " & doctypeID, 1)
        ' The lookup needs at least one link row in dbdoctypes_deflink for the doctype, so a
        ' doctype without linked metadata gets the error result rather than an empty success.
        If res.ResultList.Count > 0 Then
            'abrufen der Daten der Metadaten, welche dem Doctype zugewiesen sind
            res = SendQuerry("select d.ID,l.DoctypeID,d.Name,d.Datentyp,d.Required,d.Aktiv,d.Runcode,d.Digits,d.CheckDuplicate,d.NodeNameFromXML from dbdoctypes_metadata d inner join dbdoctypes_deflink l on d.id = l.MetadataID where DoctypeID = " & doctypeID, 1)
            ' If the detail query fails, its result is returned as it is, with no objects added.
            If res.Success Then
                If res.ResultList.Count > 0 Then
                    ' Must match the number of columns in the select above; adding or removing a
                    ' column means changing this value and the index offsets below.
                    Dim stepsize = 10 '10 Spalten
                    ' ResultList holds all rows flattened one after another, so dividing by the
                    ' column count gives the row count; for example, 30 entries give 3 objects.
                    Dim count = CInt(res.ResultList.Count() / stepsize)
                    Dim stepnumber = 0
                    For i = 1 To count
                        Dim tmp As New DocTypeMetadataObject
                        ' stepnumber picks the row: for the second row (stepnumber 1), the ID is
                        ' at index 10 and NodeNameFromXML at index 19.
                        tmp.ID = CInt(res.ResultList(0 + stepsize * stepnumber))
                        tmp.DoctypeID = CInt(res.ResultList(1 + stepsize * stepnumber))
                        tmp.name = res.ResultList(2 + stepsize * stepnumber)
                        tmp.Typ = CType(CInt(res.ResultList(3 + stepsize * stepnumber)), DocTypeMetadataObject.Datentyp)
                        tmp.Required = CBool(res.ResultList(4 + stepsize * stepnumber))
                        tmp.Aktiv = CType(CInt(res.ResultList(5 + stepsize * stepnumber)), DocTypeMetadataObject.Activity)
                        tmp.RunCode = res.ResultList(6 + stepsize * stepnumber)
                        tmp.Digits = CInt(res.ResultList(7 + stepsize * stepnumber))
                        tmp.CheckDuplicate = CBool(res.ResultList(8 + stepsize * stepnumber))
                        tmp.NodeNameFromXML = res.ResultList(9 + stepsize * stepnumber)
                        ' The objects are appended to the detail query's result, which is the
                        ' value the method returns.
                        CType(res.ResultObjectList, List(Of Object)).Add(tmp)
                        stepnumber += 1
                    Next
                End If
            End If
        Else
            res = New OperationalResult(Of String) With {.HasError = True, .Success = False}
        End If

        Return res

    End Function

#End Region

#Region "Doctype-Metadatenwert-Doc Link"

    ''' <summary>
    ''' Both lookups always run, even when the first one finds nothing.
    ''' </summary>
    Public Function AddWertForMetadataAndDoc(doctypemetadataID As Integer, DocID As Integer, Wert As String) As OperationalResult(Of String)

        'schauen, ob DoctypeMetadatenID vorhanden
        Dim res1 As OperationalResult(Of String) = SendQuerry("select d.ID from dbdoctypes_metadata d where d.AccountID = " & AccountID & " and d.ID = " & doctypemetadataID, 1)

        'schauen ob die Doc-ID überhaupt existiert
        Dim res2 As OperationalResult(Of String) = SendQuerry("select d.ID from dbdocpool d inner join dbdocumentdoctypelink l on d.ID = l.DocumentID  where d.ID =" & DocID & " and d.AccountID = " & AccountID, 1)

        ' The metadata ID must belong to the account, and the document must exist in dbdocpool for
        ' this account with at least one row in dbdocumentdoctypelink.
        If res1.ResultList.Count > 0 AndAlso res2.ResultList.Count > 0 Then
            ' Nothing checks for an existing value for this pair before the insert;
            ' EditWertForMetadataAndDoc does that check first.
            Dim res = SendQuerry("insert into dbdoctypes_deflink (DocId, MetadataID, Value) values ('" & DocID & "', '" & doctypemetadataID & "', '" & encode(Wert) & "')", 2)
            Return res
        Else
            Return New OperationalResult(Of String) With {.HasError = True, .Success = False}
        End If

    End Function

    Public Function EditWertForMetadataAndDoc(doctypemetadataID As Integer, DocID As Integer, Wert As String) As OperationalResult(Of String)

        'schauen, ob DoctypeMetadatenID vorhanden
        Dim res1 As OperationalResult(Of String) = SendQuerry("select d.ID from dbdoctypes_metadata d where d.AccountID = " & AccountID & " and d.ID = " & doctypemetadataID, 1)

        'schauen ob die Doc-ID überhaupt existiert
        Dim res2 As OperationalResult(Of String) = SendQuerry("select d.ID from dbdocpool d inner join dbdocumentdoctypelink l on d.ID = l.DocumentID  where d.ID =" & DocID & " and d.AccountID = " & AccountID, 1)

        ' Same two preconditions as in AddWertForMetadataAndDoc.
        If res1.ResultList.Count > 0 AndAlso res2.ResultList.Count > 0 Then
            'schauen, ob für das Doc bereits ein Wert in der DB vorhanden, wenn nicht -> in DB einspeichern
            Dim res = SendQuerry("select MetadataID from dbdoctypes_deflink where MetadataID = " & doctypemetadataID & " and DocId = " & DocID, 1)
            ' No row exists yet for this metadata and document pair, so the value is inserted and
            ' the method returns before reaching the update.
            If res.ResultList.Count = 0 Then
                Return SendQuerry("insert into dbdoctypes_deflink (DocId, MetadataID, Value) values ('" & DocID & "', '" & doctypemetadataID & "', '" & encode(Wert) & "')", 2)
            End If

            ' Reached only when a row already exists; the update sets Value on every row that
            ' matches the pair.
            Return SendQuerry("update dbdoctypes_deflink set Value = '" & encode(Wert) & "' where MetadataID = " & doctypemetadataID & " and DocId = " & DocID, 2)
        Else
            Return New OperationalResult(Of String) With {.HasError = True, .Success = False}
        End If

    End Function

    Public Function DeleteWertForMetadataAndDoc(doctypemetadataID As Integer, DocID As Integer) As OperationalResult(Of String)

        'schauen, ob DoctypeMetadatenID vorhanden
        Dim res1 As OperationalResult(Of String) = SendQuerry("select d.ID from dbdoctypes_metadata d where d.AccountID = " & AccountID & " and d.ID = " & doctypemetadataID, 1)

        'schauen ob die Doc-ID überhaupt existiert
        Dim res2 As OperationalResult(Of String) = SendQuerry("select d.ID from dbdocpool d inner join dbdocumentdoctypelink l on d.ID = l.DocumentID  where d.ID =" & DocID & " and d.AccountID = " & AccountID, 1)

        If res1.ResultList.Count > 0 AndAlso res2.ResultList.Count > 0 Then
            ' Runs after the same two account-scoped lookups; the delete is sent even if no value
            ' row exists for the pair.
            Return SendQuerry("delete from dbdoctypes_deflink where DocId = " & DocID & " and MetadataID = " & doctypemetadataID, 2)
        Else
            Return New OperationalResult(Of String) With {.HasError = True, .Success = False}
        End If

    End Function

#End Region

End Class
