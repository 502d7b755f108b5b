' Runs as an endless background worker that every five seconds looks for documents whose status
' lies in one of three ranges and resets them. IDs from the three ranges are merged into one list
' and each document is checked on its own. Documents that are locked, or that have no document
' type, are skipped. For the rest, the status digit at index 3 is replaced with zero, or the
' status is set to 1000000 if the document text cannot be read. Each change is written back
' through EditDoc.
Imports System.ServiceProcess
Imports System.Timers
Imports System.Configuration
Imports NLog
Imports Microsoft.VisualBasic.FileIO
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect
Imports Newtonsoft.Json
Imports LicenseSpring
Imports System.Management
Imports System.Net.Http
Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Private Sub ProcessDocuments()
        ' The sleep time is in milliseconds. actdoc keeps the ID of the document being handled so
        ' the outer catch can name it in the error log.
        Dim sleeptime As Integer = 5000
        Dim actdoc As Integer = 0

        ' The outer loop only exists to recover from errors. Any exception that escapes a pass is
        ' logged, and then the inner polling loop starts again, so the worker never returns.
        While True
            Try
                Logger.Debug("cleanLockedAwaitingStatus will sleep for " + sleeptime.ToString)
                While True
                    Threading.Thread.Sleep(sleeptime)
                    Logger.Trace("start cleanLockedAwaitingStatus -------------------")

                    Dim docList As List(Of Integer) = New List(Of Integer)

                    ' In each of the three ranges the digit at index 3 is 0 or 1. For example,
                    ' 1220000–1221999 covers 122 0xxx and 122 1xxx.
                    docList = _ipaApi.GetAllDocsWithStatus(1220000, 1221999)

                    Dim docList2 As List(Of Integer) = New List(Of Integer)
                    docList2 = _ipaApi.GetAllDocsWithStatus(2220000, 2221999)
                    docList.AddRange(docList2)

                    Dim docList3 As List(Of Integer) = New List(Of Integer)
                    docList3 = _ipaApi.GetAllDocsWithStatus(3220000, 3221999)
                    docList.AddRange(docList3)

                    Logger.Trace("cleanLockedAwaitingStatus - overall docs in to check: " & CStr(docList.Count))

                    For Each docID In docList
                        Try
                            Dim doc As New ipa_api.sellenex.ipadbconnect.objects.DocObject
                            doc = _ipaApi.GetDocInfo(docID)
                            actdoc = doc.ID

                            ' The locked list is fetched again for every document, and it holds
                            ' IDs as strings, so the ID is converted before the lookup.
                            If _ipaApi.GetAllLockedDocs().ResultList.Contains(CStr(doc.ID)) Then
                                Continue For
                            End If

                            Logger.Trace("cleanLockedAwaitingStatus - Processing doc with id = " & CStr(doc.ID) & " - " & doc.originalname)

                            ' Documents with a doctypesID of zero or below are left as they are.
                            If doc.doctypesID > 0 Then
                                Dim doctextO As New ipa_api.sellenex.ipadbconnect.objects.DocTextObject
                                Try
                                    doctextO = _ipaApi.GetDocText(doc.ID)
                                Catch ex As Exception
                                    ' If the text cannot be read, the document is saved with
                                    ' status 1000000 and an empty header and text, and the status
                                    ' rewrite below is skipped.
                                    Logger.Trace("cleanLockedAwaitingStatus unable to lock doc " + doc.ID.ToString + ", setting status to 1000000.")
                                    doc.status = 1000000
                                    doctextO.headertext = ""
                                    doctextO.text = ""
                                    _ipaApi.EditDoc(doc.ID, doc, doctextO)
                                    Continue For
                                End Try
                                ' The status 1221500 gives leading "122" and trailing "500", since
                                ' Substring(4) drops the digit at index 3. The new status is
                                ' "122"+"0"+"500" = 1220500. This relies on the status having at
                                ' least five digits, which holds for the queried ranges.
                                Dim leadingnum As String = doc.status.ToString.Substring(0, 3)
                                Dim trailingnum As String = doc.status.ToString.Substring(4)
                                doc.status = CInt(leadingnum + "0" + trailingnum)

                                Try
                                    Dim result As OperationalResult(Of String) = _ipaApi.EditDoc(doc.ID, doc, doctextO)
                                    ' A failed result is only logged, and it is not retried within
                                    ' this pass.
                                    If result.Success Then
                                        Logger.Trace("cleanLockedAwaitingStatus Documentupdate result = " & CStr(result.Success))
                                    Else
                                        Logger.Trace("cleanLockedAwaitingStatus Documentupdate result = " & CStr(result.Success))
                                        Logger.Trace("cleanLockedAwaitingStatus Documentupdate has error = " & CStr(result.HasError))
                                        Logger.Trace("cleanLockedAwaitingStatus Documentupdate has exception = " & CStr(result.HasException))
                                        Logger.Trace("cleanLockedAwaitingStatus Documentupdate exception message = " + result.ExceptionMessage)
                                    End If
                                Catch ex As Exception
                                    Logger.Trace("cleanLockedAwaitingStatus unable to update doc status " + CStr(docID) + " / error " + ex.Message)
                                End Try
                            End If
                        Catch ex As Exception
                            ' This per-document catch keeps one failing document from ending the
                            ' pass, so the remaining IDs are still processed.
                            Logger.Trace("cleanLockedAwaitingStatus skipping document " + CStr(docID) + " / error " + ex.Message)
                        End Try

                        Logger.Trace("cleanLockedAwaitingStatus Documentupdate / last doc = " + CStr(docID))
                    Next
                    Logger.Trace("end cleanLockedAwaitingStatus -------------------")
                End While

            Catch ex As Exception
                Logger.[Error](ex, "cleanLockedAwaitingStatus Document-Processing failed with lastdoc: " + CStr(actdoc) + " error ")
                Logger.Trace(ex, "cleanLockedAwaitingStatusDocument-Processing failed with lastdoc: " + CStr(actdoc) + " error " + ex.Message)
            End Try
        End While
    End Sub
End Class
