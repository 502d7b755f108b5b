' Three endless background loops run on the Windows service class, sharing the `_ipaApi` client
' and `Logger`. The first deactivates misconfigured templates once an hour. The second checks
' every minute and, during 00:01, deletes documents past their doctype date and files a report for
' each returned ID. The third polls every ten seconds for documents marked for server processing.
' It exports each one, with a companion XML built from a base64 template, into the delivery folder
' of the configuration named in its process details. None of the loops returns, so each needs its
' own thread, and each catches exceptions per pass so it keeps running.
Imports ipa_api.sellenex.ipadbconnect.authentication
Imports System.IO
Imports System.Net.Mail
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Security.Cryptography
Imports System.Web
Imports System.Text
Imports System.Xml
Imports System.Threading
Imports ipa_api.ApiHelper
Imports pelvozo.exception
Imports ipa_api.sellenex.logging
Imports ipa_api.sellenex
Imports ipa_api

Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports ipa_api.sellenex.ipadbconnect
Imports Newtonsoft.Json
Imports System.Data.Common

Imports GdPicture14
Imports NLog
Imports System.Web.UI.WebControls
Imports System.Globalization.CultureInfo
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects.ipaControlApiObjects
Imports System.ServiceProcess.ServiceBase

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Private Sub RunTemplateCleanupLoop()
        ' The sleep comes first, so the first deactivation happens one hour (3,600,000 ms) after
        ' the loop starts, not at start-up.
        While (True)
            Thread.Sleep(3600000)
            ' Any exception is logged and swallowed, so one failed run does not end the hourly
            ' loop.
            Try
                _ipaApi.DeactivateMisconfiguredTemplates()
            Catch ex As Exception
                Logger.Error(ex, "DeleteOldTempDeletes()")
                Logger.Trace(ex, "Exception: " + ex.Message)
            End Try
        End While
    End Sub

    Private Sub RunDocDeletionLoop()
        Dim lWaitTime As Integer = 60000 'wait 1 minute
        Dim opres As pelvozo.logging.OperationalResult(Of String)
        Logger.Debug("DeleteDocsAfterDoctypeDate() ACTIVATED")
        While (True)
            Try
                Thread.Sleep(lWaitTime)
                ' This matches only wake-ups that fall between 00:01:00 and 00:01:59. With a
                ' 60-second sleep, a day's run depends on one wake-up landing inside that minute.
                If (DateTime.Now.Hour = 0 And DateTime.Now.Minute = 1) Then
                    Logger.Trace("DeleteDocsAfterDoctypeDate() PASSED HOUR TEST")

                    opres = _ipaApi.DeleteDocsAfterDoctypeDate()
                    ' Entries in ResultList are treated as document IDs unless they contain the
                    ' text "Exception". Only real IDs get a report, with code 1000.
                    For Each lDocId As String In opres.ResultList
                        If Not lDocId.Contains("Exception") Then
                            _ipaApi.AddReportForDocID(lDocId, 1000, False, "")
                        Else
                            Logger.Error("DeleteDocsAfterDoctypeDate(): ")
                        End If
                    Next
                    Logger.Trace(opres.ResultMessage + " RETURNED")
                End If
            Catch ex As Exception
                Logger.Error(ex, "Error: ExecuteDeleteAfterDoctypeDate()")
                Logger.Trace(ex, "Exception: " + ex.Message)
            End Try
        End While
    End Sub

    Private Sub ProcessPendingDocuments()
        Dim lWaitTime As Integer = 10000 'wait 10 seconds

        ' Each pass fetches the current list of marked documents, handles them one by one, then
        ' sleeps ten seconds. The sleep also happens after a failed pass.
        While (True)
            Logger.Debug("START Execute GenerateExternalFoldersViaServiceBus()")
            Try
                Logger.Debug("START Execute GenerateExternalFoldersViaServiceBus() before GetAllDocsWithIpaServerProcess()")
                Dim lOpResp = _ipaApi.GetAllDocsWithIpaServerProcess()
                Logger.Debug("START Execute GenerateExternalFoldersViaServiceBus(), count of GetAllDocsWithIpaServerProcess() = " & lOpResp.ResultList.Count)
                For Each lDoc As String In lOpResp.ResultList
                    Logger.Debug("START Execute GenerateExternalFoldersViaServiceBus(), running for ID: " & lDoc)
                    ' The per-document Try keeps one failing document from stopping the rest of
                    ' the batch. The outer Try covers failures while fetching the list itself.
                    Try
                        Dim lEtRes = _ipaApi.GetProcessDetailsForDocWithIpaServerProcessByDocID(lDoc)
                        ' A document is skipped, and left marked for a later pass, unless exactly
                        ' one process-detail entry comes back.
                        If Not lEtRes.Success OrElse lEtRes.ResultList.Count <> 1 Then
                            Logger.Trace("GenerateExternalFoldersViaServiceBus() ERROR retrieving Process Details for DocID with Message: " & lEtRes.ExceptionMessage)
                            Continue For
                        End If
                        ' Clearing the mark with an empty string stops the next poll from picking
                        ' the document up again. If clearing fails, the document stays marked and
                        ' is retried. Once the mark is cleared, any later exception in this item
                        ' leaves the document unmarked, so it is not retried.
                        Dim lClrRes = _ipaApi.SetDocIpaServerProcess(lDoc, "")
                        If Not lClrRes.Success Then
                            Logger.Debug("GenerateExternalFoldersViaServiceBus() Error Unlocking document. Repating operation in last run")
                            Continue For
                        End If
                        Logger.Debug("GenerateExternalFoldersViaServiceBus() document unlocked")
                        Dim lQueObj As String = lEtRes.ResultList(0)
                        If String.IsNullOrEmpty(lQueObj) Then
                            Continue For
                        End If
                        ' The entry is a JSON object of string pairs. Only the keys ConfigName and
                        ' ConfigXMLbase64 are read, and a missing key leaves its variable empty.
                        Dim lDataset As Dictionary(Of String, String) = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(lQueObj)
                        Dim lConfigName As String = ""
                        Dim lConfigBase64 As String = ""
                        For Each lDsElement In lDataset
                            If lDsElement.Key = "ConfigName" Then
                                lConfigName = lDsElement.Value
                            End If
                            If lDsElement.Key = "ConfigXMLbase64" Then
                                lConfigBase64 = lDsElement.Value
                            End If
                        Next
                        Logger.Debug("ExecuteGenerateExternalFoldersViaServiceBus() lConfigName = " & lConfigName)
                        Logger.Debug("ExecuteGenerateExternalFoldersViaServiceBus() lConfigBase64 = " & lConfigBase64)
                        'ConfigXMLbase64
                        Dim lPDFConfig_Xml_String As String
                        ' The decoded UTF-8 text is the XML template whose #...# placeholders are
                        ' filled in further down.
                        Dim lConfigEncodedBytes As Byte() = System.Convert.FromBase64String(lConfigBase64)
                        lPDFConfig_Xml_String = System.Text.Encoding.UTF8.GetString(lConfigEncodedBytes)
                        Dim lopQueDeliveryFolder As String = ""
                        Dim lAllExchconfs As List(Of C2PDF_Konfig_AltObject) = _ipaApi.GetAllConfigs_alt()
                        ' The default target is the matching config's FolderToWatch plus a
                        ' backslash. If that config has watched folders, the first one is used
                        ' when it is non-empty and exists, and the search stops there. Otherwise
                        ' later matching configs can override the default. If no config matches,
                        ' the folder stays empty and every path built from it is relative to the
                        ' current directory.
                        For Each lExchConf In lAllExchconfs
                            If lExchConf.oneQ_ProcessName = lConfigName Then
                                lopQueDeliveryFolder = lExchConf.FolderToWatch & "\"
                                Dim lWatchedFolders As List(Of String) = _ipaApi.GetAllWatchedFoldersAlt(lExchConf.ID)
                                Logger.Debug("SET lopQueDeliveryFolder = " & lopQueDeliveryFolder)
                                If lWatchedFolders.Count > 0 Then
                                    If Not String.IsNullOrEmpty(lWatchedFolders(0)) AndAlso IO.Directory.Exists(lWatchedFolders(0)) Then
                                        lopQueDeliveryFolder = lWatchedFolders(0) & "\"
                                    End If
                                    Exit For
                                End If
                            End If
                        Next
                        Dim lDocObj As DocObject = _ipaApi.GetDocInfo(lDoc)
                        ' GetTempFileName creates an empty file in the temp directory, which the
                        ' download then fills. The content is copied, overwriting, to the
                        ' document's original name in that same directory, so later steps work
                        ' under the real file name and extension.
                        Dim lManualTempFilePath = IO.Path.GetTempFileName()
                        _ipaApi.GetFileFromCloudDocStore(lDoc, lManualTempFilePath)
                        Dim lFilename As String = IO.Path.GetFileName(lDocObj.originalname)

                        Dim lFilePathMerker As String = IO.Path.GetDirectoryName(lManualTempFilePath) & "\"

                        IO.File.Copy(lManualTempFilePath, lFilePathMerker & lFilename, True)
                        IO.File.Delete(lManualTempFilePath)

                        ' For PDFs, the routine's Result is the path of a new file. That file is
                        ' copied over the working copy and then deleted, so the export carries the
                        ' flag-free version.
                        If IO.Path.GetExtension(lFilename).ToLower() = ".pdf" Then
                            Dim lResult = zalratec.gd_routines.DeletePdfFinishedFlag(
                                lFilePathMerker & lFilename)
                            If lResult.Success Then
                                IO.File.Copy(lResult.Result, lFilePathMerker & lFilename, True)
                                IO.File.Delete(lResult.Result)
                                Logger.Debug("ExecuteGenerateExternalFoldersViaServiceBus() Removed finished flag from pdf document")
                            Else
                                Logger.Debug(
                                    "ExecuteGenerateExternalFoldersViaServiceBus() NO finished flag removed from document, no finished flag found")
                            End If
                        End If

                        Dim lLocalFileName As String
                        lLocalFileName = lFilename
                        ' When a file of that name is already in the delivery folder, date and
                        ' time parts are appended without zero padding. For example, hour 9,
                        ' minute 5, second 7 and millisecond 42 contribute "95742". The new name
                        ' also fills #DOCNAME# and names the companion XML.
                        If IO.File.Exists(lopQueDeliveryFolder & lFilename) Then
                            lLocalFileName =
                                IO.Path.GetFileNameWithoutExtension(lFilename) & Now.Year & Now.Month & Now.Day &
                                Now.Hour & Now.Minute &
                                Now.Second & Now.Millisecond & IO.Path.GetExtension(lFilename)
                        End If
                        Dim lDtyp As String = ""
                        ' The doctype name and room name stay empty when no ID matches. Each is
                        ' looked up by a linear scan over the account's full list.
                        Dim lallDoctypes As List(Of DocTypeObject) = _ipaApi.GetDocTypes()
                        For Each doctyp In lallDoctypes
                            If doctyp.ID = lDocObj.doctypesID Then
                                lDtyp = doctyp.Name
                                Exit For
                            End If
                        Next
                        Dim lroomname = ""
                        For Each roomid In _ipaApi.GetAllRoomsOfAccount()
                            If roomid = lDocObj.isinroom Then
                                lroomname = _ipaApi.GetRoomInfo(roomid).roomname
                                Exit For
                            End If
                        Next
                        Dim l3ColSearchValue As String = ""
                        Dim l4ColSearchValue As String = ""
                        ' The search takes the first view that has a non-empty name and a dataset
                        ' whose IPA_ID equals the document's IsInViewDataset. The check below ends
                        ' the outer loop once a match has been found.
                        Dim lOpRes As pelvozo.logging.OperationalResult(Of String) = _ipaApi.GetAllViewObjectsOfAccount()
                        For Each lViewObj In lOpRes.ResultObjectList
                            Dim inerOpRes = _ipaApi.GetAllViewDatasetsOfViewObject(lViewObj.IPA_ID)
                            For Each lViewDSObj In inerOpRes.ResultObjectList
                                If lViewDSObj.IPA_ID = lDocObj.IsInViewDataset AndAlso Not String.IsNullOrEmpty(lViewObj.ViewName) Then
                                    l3ColSearchValue = lViewObj.ViewName
                                    l4ColSearchValue = lViewDSObj.ViewName
                                    Exit For
                                End If
                            Next
                            If Not String.IsNullOrEmpty(l3ColSearchValue) Then
                                Exit For
                            End If
                        Next

                        ' Each placeholder is replaced everywhere it appears. #FOLDERPATH#
                        ' receives the folder with its trailing backslash, and #DOCNAME# receives
                        ' the possibly renamed file name.
                        lPDFConfig_Xml_String = lPDFConfig_Xml_String.Replace("#DOCNAME#", lLocalFileName)
                        lPDFConfig_Xml_String = lPDFConfig_Xml_String.Replace("#FOLDERPATH#", lopQueDeliveryFolder)
                        lPDFConfig_Xml_String = lPDFConfig_Xml_String.Replace("#DOCTYPE#", lDtyp)
                        lPDFConfig_Xml_String = lPDFConfig_Xml_String.Replace("#ROOMNAME#", lroomname)
                        lPDFConfig_Xml_String = lPDFConfig_Xml_String.Replace("#3COL_SEARCHVALUE#", l3ColSearchValue)
                        lPDFConfig_Xml_String = lPDFConfig_Xml_String.Replace("#4COL_SEARCHVALUE#", l4ColSearchValue)

                        ' The companion XML takes the document's base name with a .xml extension
                        ' and is written before the document is copied. XML documents get no
                        ' companion file, because it would share their path.
                        If Not IO.Path.GetExtension(lLocalFileName).ToLower() = ".xml" Then
                            IO.File.WriteAllText(lopQueDeliveryFolder & IO.Path.ChangeExtension(lLocalFileName, ".xml"),
                                                 lPDFConfig_Xml_String)
                            Logger.Debug("ExecuteGenerateExternalFoldersViaServiceBus() creating pdf details xml for: " &
                                         lopQueDeliveryFolder & IO.Path.ChangeExtension(lLocalFileName, ".xml"))
                        End If

                        ' Copy is called without overwrite, so it throws if the target name
                        ' already exists. The temp working copy is deleted only after a successful
                        ' copy.
                        IO.File.Copy(lFilePathMerker & lFilename, lopQueDeliveryFolder & lLocalFileName)
                        IO.File.Delete(lFilePathMerker & lFilename)

                        Logger.Debug("ExecuteGenerateExternalFoldersViaServiceBus() Exporting file: " & lopQueDeliveryFolder & lLocalFileName)
                        'Finish Execute GenerateExternalFoldersViaServiceBus
                    Catch ex As Exception
                        Logger.Error(ex, "Error processing single item: Execute GenerateExternalFoldersViaServiceBus()")
                        Logger.Trace(ex, "Exception: " + ex.Message)
                    End Try
                Next
            Catch ex As Exception
                Logger.Error(ex, "General Error Fail: ExecuteGenerateExternalFoldersViaServiceBus()")
                Logger.Trace(ex, "Exception: " + ex.Message)
            End Try
            Thread.Sleep(lWaitTime)
        End While
    End Sub

End Class
