' Reads and maintains per-account document data through RunSql. Its selects return every column
' value of every row in one flat ResultList, which callers regroup into objects by a fixed column
' count. Every query is scoped to AccountID and built on the database names in ipadbname and
' groupdbname. One function loads a document type's metadata fields with each field's stored value
' for a document. Another removes an account's older documents from disk and then from the doc
' table, and two overloads record template hits after checking that the document type and the
' template belong to the account.
Imports sellenex.connect
Imports pelvozo.logging
Imports sellenex.datatypeconverter
Imports sellenex.crypto
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.objects
Imports pelvozo.crypto
Imports System.IO
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports Internal
Imports sellenex.infrastructure.objects
Imports System.Net.Mime.MediaTypeNames
Imports System.Dynamic
Imports Newtonsoft.Json
Imports ipa_api.sellenex.IPA.objects

Partial Public Class IPA_API
    ''' <summary>
    ''' Returns the metadata field definitions of the document type linked to DocID, each with the
    ''' value stored for this document in Wert, or an error result when the account has no such
    ''' type.
    ''' </summary>
    Public Function GetAllWerteForDocID(DocID As Integer) As OperationalResult(Of String)
        Dim result = RunSql("SELECT ID FROM " & ipadbname & ".dbo.DocType WHERE DocID=" & DocID & " AND AccountID=" & AccountID & "", 1)
        If result.ResultList.Count > 0 Then
            Dim DoctypeID = CInt(result.ResultList.Item(0))

            ' The ten columns here fix the stride of ten used below, so adding or reordering a
            ' column means changing anzsplits and the index offsets together.
            Dim metadatas = RunSql("SELECT ID, DocTypeID, Name, Art, Required, aktiv, runcode, digits, CheckDuplicate, NodeNameFromXML FROM " & ipadbname & ".dbo.DocTypeMetadata WHERE DocTypeID=" & DoctypeID & "", 1)
            If metadatas.Success Then
                If metadatas.ResultList.Count > 0 Then
                    Dim anzsplits = 10
                    ' Example: 30 flat values give 3 rows, and for count 2 the ID is read at index
                    ' 20 and NodeNameFromXML at index 29.
                    Dim metanum = CInt(metadatas.ResultList.Count / anzsplits)
                    Dim count As Integer = 0
                    For i = 1 To metanum
                        Dim ndt As New DocTypeMetadataObject
                        ndt.ID = CInt(metadatas.ResultList.Item(0 + anzsplits * count))
                        ndt.DoctypeID = CInt(metadatas.ResultList.Item(1 + anzsplits * count))
                        ndt.name = DirectCast(metadatas.ResultList.Item(2 + anzsplits * count), String)
                        ndt.Typ = CInt(metadatas.ResultList.Item(3 + anzsplits * count))
                        ndt.Required = CBool(metadatas.ResultList.Item(4 + anzsplits * count))
                        ndt.Aktiv = CInt(metadatas.ResultList.Item(5 + anzsplits * count))
                        ndt.RunCode = DirectCast(metadatas.ResultList.Item(6 + anzsplits * count), String)
                        ndt.Digits = CInt(metadatas.ResultList.Item(7 + anzsplits * count))
                        ndt.CheckDuplicate = CBool(metadatas.ResultList.Item(8 + anzsplits * count))
                        ndt.NodeNameFromXML = DirectCast(metadatas.ResultList.Item(9 + anzsplits * count), String)
                        metadatas.ResultObjectList.Add(ndt)
                        count += 1
                    Next

                    ' One extra query runs per field, and only the first value returned is used if
                    ' several rows match.
                    For Each ndt As DocTypeMetadataObject In metadatas.ResultObjectList
                        Dim custommetadata = RunSql("SELECT value FROM " & ipadbname & ".dbo.DocMetadata WHERE DocID=" & DocID & " AND DoctypeMetadataID=" & ndt.ID & "", 1)

                        If custommetadata.ResultList.Count > 0 Then
                            ndt.Wert = custommetadata.ResultList(0)
                        Else
                            ' Fields with no stored value get an empty string rather than Nothing.
                            ndt.Wert = ""
                        End If
                    Next
                End If
                ' Returned whether or not fields were found, so Success with an empty
                ' ResultObjectList means the type has no metadata.
                Return metadatas
            Else
                Return metadatas
            End If
        End If
        ' Reached only when DocID has no document type under this account.
        Return New OperationalResult(Of String) With {
            .HasError = True,
            .Success = False
        }
    End Function


    ''' <summary>
    ''' Deletes the files of each document of the account uploaded before Datum, then the matching
    ''' doc rows.
    ''' </summary>
    Function DeleteDocsOfAccountBefore(Datum As Date) As OperationalResult(Of String)

        'Pfad für Speicherung Images holen
        Dim archivroot = RunSql("SELECT archivroot FROM " & ipadbname & ".dbo.Account WHERE ID='" & AccountID & "'", 1)
        If archivroot.ResultList.Count > 0 Then
            ' Datum is formatted the same way as in the DELETE below, with a 24-hour clock, so
            ' both statements select the same rows.
            Dim docs = RunSql("SELECT path, thumbnailpath, subfolder FROM " & ipadbname & ".dbo.doc WHERE accountID=" & AccountID & " AND uploaddate<'" & Datum.ToString("yyyy-MM-dd HH:mm:ss") & "'", 1)
            If docs.ResultList.Count > 0 Then
                Dim alldocs = New OperationalResult(Of String)
                Dim anzsplits = 3
                Dim docnum = CInt(docs.ResultList.Count / anzsplits)
                Dim count As Integer = 0
                For i = 1 To docnum
                    Dim ndt As New DocObject
                    ndt.path = DirectCast(docs.ResultList.Item(0 + anzsplits * count), String)
                    ndt.thumbnailpath = DirectCast(docs.ResultList.Item(1 + anzsplits * count), String)
                    ndt.subfolder = CInt(docs.ResultList.Item(2 + anzsplits * count))
                    alldocs.ResultObjectList.Add(ndt)
                    count += 1
                Next

                For Each ndt As DocObject In alldocs.ResultObjectList
                    ' Documents with subfolder -1 are skipped here, so only their rows are removed
                    ' at the end.
                    If ndt.subfolder <> -1 Then
                        Try

                            ' The path is root, subfolder number, backslash and file name, with no
                            ' separator added after the root, so archivroot must end in one. Root
                            ' "R\", subfolder 7 and "a.pdf" give "R\7\a.pdf".
                            If File.Exists(archivroot.ResultList.Item(0) & ndt.subfolder & "\" & ndt.path) Then
                                File.Delete(archivroot.ResultList.Item(0) & ndt.subfolder & "\" & ndt.path)
                                ' The thumbnail is removed only when the main file exists. Any
                                ' exception ends the work on this document, and the loop goes on
                                ' with the next.
                                File.Delete(archivroot.ResultList.Item(0) & ndt.subfolder & "\" & ndt.thumbnailpath)
                            End If
                        Catch ex As Exception

                        End Try

                    End If
                Next

            End If


        End If

        ' Runs even when no archive root was found or a file delete threw, so the rows are deleted
        ' in every case.
        Return RunSql("DELETE FROM " & ipadbname & ".dbo.doc WHERE accountID=" & AccountID & " AND uploaddate<'" & Datum.ToString("yyyy-MM-dd HH:mm:ss") & "'", 2)
    End Function

    ''' <summary>
    ''' Records a before/after hit for a template and document type. An existing hit with the same
    ''' texts gets its docorder raised by one, otherwise a new row is added.
    ''' </summary>
    Function AddTemplateDocTypHit(doctypeID As Integer, templateID As Integer, metadataID As Integer, before As String, after As String, regexdescription As String) As OperationalResult(Of String)
        'check if Template and Doctype from account
        Dim checkdoctype = RunSql("SELECT ID FROM " & ipadbname & ".dbo.DocType WHERE id=" & doctypeID & " AND AccountID=" & AccountID & "", 1)
        ' The template is looked up in the group database and the document type in the IPA
        ' database, and both must carry the current AccountID.
        Dim checktemplate = RunSql("SELECT ID FROM " & groupdbname & ".dbo.docdatatemplate WHERE id=" & templateID & " AND AccountID=" & AccountID & "", 1)
        If checkdoctype.ResultList.Count > 0 AndAlso checktemplate.ResultList.Count > 0 Then

            ' metadataID and regexdescription are not part of the match, so a hit with equal texts
            ' is counted even if they differ.
            Dim test = RunSql("SELECT templatedoctypeID, docorder FROM [" & ipadbname & "].[dbo].[templatedoctype] WHERE [before]=" & SqlQuote(before) & " AND [after]=" & SqlQuote(after) & " AND templateID=" & templateID & " AND doctypeID=" & doctypeID & "", 1)
            If test.ResultList.Count > 0 Then
                ' Index 1 is docorder and index 0 the row ID from the select above, so a docorder
                ' of 4 becomes 5.
                Return RunSql("UPDATE [" & ipadbname & "].[dbo].[templatedoctype] SET docorder=" & CDbl(test.ResultList.Item(1)) + 1 & " WHERE templatedoctypeID=" & test.ResultList.Item(0) & "", 2)
            Else
                ' The VALUES list is positional and must follow the column order of
                ' templatedoctype, with six values here.
                Return RunSql("INSERT INTO [" & ipadbname & "].[dbo].[templatedoctype] VALUES (" & doctypeID & "," & templateID & "," & metadataID & "," & SqlQuote(before) & "," & SqlQuote(after) & "," & SqlQuote(regexdescription) & ")", 2)
            End If

        Else
            Return New OperationalResult(Of String) With {
                .Success = False,
                .HasError = True
            }
        End If
    End Function

    ''' <summary>
    ''' Does the same ownership check as the other overload, but always inserts a new row with
    ''' weight as the seventh value and never looks for an existing hit.
    ''' </summary>
    Function AddTemplateDocTypHit(doctypeID As Integer, templateID As Integer, metadataID As Integer, before As String, after As String, regexdescription As String, weight As Integer) As OperationalResult(Of String)
        'check if Template and Doctype from account
        Dim checkdoctype = RunSql("SELECT ID FROM " & ipadbname & ".dbo.DocType WHERE id=" & doctypeID & " AND AccountID=" & AccountID & "", 1)
        Dim checktemplate = RunSql("SELECT ID FROM " & groupdbname & ".dbo.docdatatemplate WHERE id=" & templateID & " AND AccountID=" & AccountID & "", 1)
        If checkdoctype.ResultList.Count > 0 AndAlso checktemplate.ResultList.Count > 0 Then
            Return RunSql("INSERT INTO [" & ipadbname & "].[dbo].[templatedoctype] VALUES (" & doctypeID & "," & templateID & "," & metadataID & "," & SqlQuote(before) & "," & SqlQuote(after) & "," & SqlQuote(regexdescription) & "," & weight & ")", 2)
        Else
            Return New OperationalResult(Of String) With {
                .Success = False,
                .HasError = True
            }
        End If
    End Function

End Class
