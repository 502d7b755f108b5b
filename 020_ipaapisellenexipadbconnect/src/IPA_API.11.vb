' Stores and reads processing-queue entries, template metadata and the per-metadata extraction
' settings, acting only when localdb is True; otherwise reads return an empty list and writes do
' nothing. Each statement is built as text with AccountID embedded, so rows are scoped to the
' current account. Reads get back a flat List(Of String) and cut it into fixed-width records, five
' values per metadata row and sixteen per info row. The data is nested as template, then
' templatemetadata, then templatemetadatainfo, and the add and update methods first confirm that
' the parent ID belongs to the account.
Imports System.IO
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API

    ''' <summary>
    ''' Queues one file for the current account. Both timestamps are written in 24-hour yyyy-MM-dd
    ''' HH:mm:ss form, so 2:05 pm becomes 14:05:00 whatever the machine's culture.
    ''' </summary>
    Public Sub AddProcessFile(ByVal file As File_AltObject)
        If localdb = True Then
            db("INSERT INTO processfile_alt (account_ID, OriginalFile, Processname, ScanDateTime, Tries, NextTry, ReservedByServer, Priority) VALUES (" & AccountID & ", '" & ar(file.OriginalFile) & "', '" & ar(file.Processname) & "', '" & file.ScanDateTime.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & file.Tries & "', '" & file.NextTry.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & ar(file.ReservedByServer) & "', '" & file.Priority & "')", 2)
        End If
    End Sub

    ''' <summary>
    ''' The AccountID condition means an ID belonging to another account matches no row and nothing
    ''' is removed.
    ''' </summary>
    Public Sub DeleteProcessFile(ByVal fileAlt_ID As Integer)
        If localdb = True Then
            db("DELETE FROM processfile_alt WHERE account_ID = " & AccountID & " AND ID = " & fileAlt_ID & "", 2)
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty list when localdb is False or the template has no metadata rows.
    ''' </summary>
    Public Function GetMetadataForTemplateID(ByVal templateID As Integer) As List(Of TemplateMetadata_Object)
        Dim templatemetaList As List(Of TemplateMetadata_Object) = New List(Of TemplateMetadata_Object)
        Dim templatemetaRaw As List(Of String) = New List(Of String)
        If localdb = True Then
            templatemetaRaw = db("SELECT * FROM templatemetadata WHERE account_id = " & AccountID & " AND template_id = " & templateID & "", 1)
            If templatemetaRaw.Count > 0 Then
                Dim step_length As Integer = 5
                ' The flat list holds five values per row, so 10 values give two objects, and the
                ' second one reads indices 5 to 9.
                For i As Integer = 1 To CInt(templatemetaRaw.Count / step_length)
                    Dim tm As TemplateMetadata_Object = New TemplateMetadata_Object
                    ' Offsets follow the column order of the SELECT *: ID, template_id, name,
                    ' wert, typ.
                    tm.ID = CInt(templatemetaRaw(0 + (step_length * (i - 1))))
                    tm.TemplateID = CInt(templatemetaRaw(1 + (step_length * (i - 1))))
                    tm.Name = templatemetaRaw(2 + (step_length * (i - 1)))
                    tm.Wert = templatemetaRaw(3 + (step_length * (i - 1)))
                    tm.Typ = templatemetaRaw(4 + (step_length * (i - 1)))
                    templatemetaList.Add(tm)
                Next
            End If
        End If

        Return templatemetaList
    End Function

    ''' <summary>
    ''' The insert runs only when the template exists under this account; otherwise the call
    ''' silently does nothing.
    ''' </summary>
    Public Sub AddMetadataForTemplateID(ByVal TemplateID As Integer, ByVal templatemetadata As TemplateMetadata_Object)
        If localdb = True Then
            Dim exists As List(Of String) = db("SELECT ID FROM template WHERE ID = " & TemplateID & " AND account_id = " & AccountID & "", 1)
            If exists.Count > 0 Then
                ' The first returned ID, converted to a number, must equal the requested
                ' TemplateID before the insert runs.
                If CDbl(exists(0)) = TemplateID Then
                    db("INSERT INTO templatemetadata (template_id, name, wert, typ) VALUES ('" & TemplateID & "', '" & ar(templatemetadata.Name) & "', '" & ar(templatemetadata.Wert) & "', '" & ar(templatemetadata.Typ) & "')", 2)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks that the object's TemplateID belongs to the account, so a row cannot be moved onto
    ''' another account's template.
    ''' </summary>
    Public Sub SetMetadataForTemplate(ByVal templatemetadata As TemplateMetadata_Object)
        If localdb = True Then
            Dim exists As List(Of String) = db("SELECT ID FROM template WHERE ID = " & templatemetadata.TemplateID & " AND account_id = " & AccountID & "", 1)
            If exists.Count > 0 Then
                If CDbl(exists(0)) = templatemetadata.TemplateID Then
                    ' The subquery limits the update to metadata whose current template belongs to
                    ' this account, so a foreign metadata ID changes no rows.
                    db("UPDATE templatemetadata SET template_id = '" & templatemetadata.TemplateID & "', name = '" & ar(templatemetadata.Name) & "', wert = '" & ar(templatemetadata.Wert) & "', typ = '" & ar(templatemetadata.Typ) & "' WHERE ID ='" & templatemetadata.ID & "' AND template_id IN (SELECT ID FROM template WHERE account_id = " & AccountID & ")", 2)
                End If
            End If
        End If
    End Sub

    Public Sub DeleteMetadataFromTemplate(ByVal TemplateMetadata_ID As Integer)
        If localdb = True Then
            db("DELETE FROM templatemetadata WHERE account_id = " & AccountID & " AND ID = " & TemplateMetadata_ID & "", 2)
        End If
    End Sub

    ''' <summary>
    ''' Reads the owning account through the metadata's template, so info rows come back only if
    ''' that account is the current one.
    ''' </summary>
    Public Function GetAllMetadataInfoForMetadataID(ByVal metadataID As Integer) As List(Of TemplateMetadataInfo_Object)
        Dim metadatainfoList As List(Of TemplateMetadataInfo_Object) = New List(Of TemplateMetadataInfo_Object)
        Dim metadatainfoRaw As List(Of String) = New List(Of String)
        If localdb = True Then
            ' An unknown metadataID yields no rows, and the method then returns an empty list.
            Dim templateExistsList As List(Of String) = db("SELECT account_id FROM templatemetadata LEFT JOIN template ON template.ID = templatemetadata.template_id WHERE templatemetadata.ID = " & metadataID & "", 1)
            If templateExistsList.Count > 0 Then
                If CDbl(templateExistsList(0)) = AccountID Then
                    metadatainfoRaw = db("SELECT * FROM templatemetadatainfo WHERE templatemetadata_id = " & metadataID & "", 1)

                    If metadatainfoRaw.Count > 0 Then
                        Dim step_length As Integer = 16
                        ' Each info row is sixteen values, so 32 values produce two objects, and
                        ' the second starts at index 16.
                        For i As Integer = 1 To CInt(metadatainfoRaw.Count / step_length)
                            Dim tmi As TemplateMetadataInfo_Object = New TemplateMetadataInfo_Object
                            ' Offsets follow the table's column order: ID, metadata ID, the four
                            ' zone values, regex pattern and group, before, after, seite, the two
                            ' flags, OCR language, whitelist and OCR context.
                            tmi.ID = CInt(metadatainfoRaw(0 + (step_length * (i - 1))))
                            tmi.TemplateMetadataID = CInt(metadatainfoRaw(1 + (step_length * (i - 1))))
                            tmi.X_zone = metadatainfoRaw(2 + (step_length * (i - 1)))
                            tmi.Y_zone = metadatainfoRaw(3 + (step_length * (i - 1)))
                            tmi.W_zone = metadatainfoRaw(4 + (step_length * (i - 1)))
                            tmi.H_zone = metadatainfoRaw(5 + (step_length * (i - 1)))
                            tmi.pattern_regex = metadatainfoRaw(6 + (step_length * (i - 1)))
                            tmi.group_regex = metadatainfoRaw(7 + (step_length * (i - 1)))
                            tmi.before = metadatainfoRaw(8 + (step_length * (i - 1)))
                            tmi.after = metadatainfoRaw(9 + (step_length * (i - 1)))
                            tmi.seite = metadatainfoRaw(10 + (step_length * (i - 1)))
                            ' Both flags are read back as raw text, while the add method writes
                            ' them through BoolToSql.
                            tmi.RemoveCrLf = metadatainfoRaw(11 + (step_length * (i - 1)))
                            tmi.RemoveBlanks = metadatainfoRaw(12 + (step_length * (i - 1)))
                            tmi.OCRLanguage = metadatainfoRaw(13 + (step_length * (i - 1)))
                            tmi.WhitelistCharacters = metadatainfoRaw(14 + (step_length * (i - 1)))
                            tmi.OCRContext = metadatainfoRaw(15 + (step_length * (i - 1)))

                            metadatainfoList.Add(tmi)
                        Next
                    End If

                End If
            End If
        End If

        Return metadatainfoList
    End Function

    ''' <summary>
    ''' Adds one extraction setting, but only when the metadata row exists under this account;
    ''' otherwise nothing is written.
    ''' </summary>
    Public Sub AddMetadataInfoForMetadataID(ByVal metadataID As Integer, ByVal templatemetadatainfo As TemplateMetadataInfo_Object)
        If localdb = True Then
            Dim exists As List(Of String) = db("SELECT ID FROM templatemetadata WHERE ID = " & metadataID & " AND account_id = " & AccountID & "", 1)
            If exists.Count > 0 Then
                If CDbl(exists(0)) = metadataID Then
                    ' The zone values are formatted with en-US, so a value such as 12.5 is written
                    ' with a period and not with a culture-specific comma.
                    Dim cultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-US")
                    ' Column order in the INSERT must match the value order; text fields go
                    ' through ar, and the two flags go through BoolToSql.
                    db("INSERT INTO templatemetadatainfo (templatemetadata_id, x_zone, y_zone, w_zone, h_zone, pattern_regex, group_regex, before, after, seite, RemoveCrLf, RemoveBlanks, OCRLanguage, WhitelistCharacters, OCRContext) VALUES ('" & metadataID & "', '" & templatemetadatainfo.X_zone.ToString(cultureInfo) & "', '" & templatemetadatainfo.Y_zone.ToString(cultureInfo) & "', '" & templatemetadatainfo.W_zone.ToString(cultureInfo) & "', '" & templatemetadatainfo.H_zone.ToString(cultureInfo) & "', '" & ar(templatemetadatainfo.pattern_regex) & "', '" & ar(templatemetadatainfo.group_regex) & "', '" & ar(templatemetadatainfo.before) & "', '" & ar(templatemetadatainfo.after) & "', '" & templatemetadatainfo.seite & "', '" & BoolToSql(templatemetadatainfo.RemoveCrLf) & "', '" & BoolToSql(templatemetadatainfo.RemoveBlanks) & "', '" & ar(templatemetadatainfo.OCRLanguage) & "', '" & ar(templatemetadatainfo.WhitelistCharacters) & "', '" & ar(templatemetadatainfo.OCRContext) & "')", 2)
                End If
            End If
        End If
    End Sub

End Class
