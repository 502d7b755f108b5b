' Runs a background loop that, every 30 seconds, rebuilds the shared ListOfFolderToWatch from the
' stored configurations. The rebuild is skipped while either folder watcher flag is set, and
' UpdateListFolderWatcherRunning stays true while the list is cleared and refilled. Each entry
' joins a config's priority, a watched subfolder and that config's FolderToWatch with "<;>".
Imports System.Dynamic
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports GdPicture14.MIME
Imports zalraTec
Imports iTSCOM_Tools
Imports ipa_api.clsCloud.Instance
Imports ipa_api.clsGdrive.Instance
Imports ipa_api.sellenex
Imports ipa_api.sellenex.clsICRSharp.clsICR
Imports ipa_api.sellenex.clsTreeviewClass
Imports ipa_api.sellenex.clsTreeviewClass.Instance
Imports ipa_api.sellenex.clsWebDAV
Imports ipa_api.sellenex.DBConnect
Imports ipa_api.sellenex.generalHelper
Imports ipa_api.sellenex.generalHelper.Instance
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Microsoft.SharePoint.Client
Imports System.Reflection

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Private Sub WatchFolders()

        Dim FirstErr As Boolean = True

        ' Runs until EndAllLoops becomes true; the sleep comes first, so the first rebuild happens
        ' no earlier than 30 seconds after start.
        While EndAllLoops = False
            Try
                Threading.Thread.Sleep(30000)
                If ListFolderWatcherRunning = True Or ListFolderWatcherWebdavRunning = True Then
                    Continue While
                End If
                UpdateListFolderWatcherRunning = True

                Try
                    ' The list is emptied before it is refilled, so a failure below leaves it
                    ' partly filled or empty until the next pass.
                    ListOfFolderToWatch.Clear()

                    Dim AllKonfig = IpaApi.GetAllConfigs_alt()
                    For Each config In AllKonfig
                        Dim folders = IpaApi.GetAllWatchedFoldersAlt(config.ID)
                        For Each subfolder As String In folders
                            If Not subfolder.ToLower.StartsWith("https://") Then
                                If IO.Directory.Exists(subfolder) = True Then
                                    If IO.Directory.Exists(config.FolderToWatch) = True Then
                                        ListOfFolderToWatch.Add(config.FolderPriority + "<;>" + subfolder + "<;>" + config.FolderToWatch)
                                    End If
                                End If
                            Else
                                If IO.Directory.Exists(config.FolderToWatch) = True Then
                                    ListOfFolderToWatch.Add(config.FolderPriority + "<;>" + subfolder + "<;>" + config.FolderToWatch)
                                End If
                            End If
                        Next


                    Next


                Catch ex As Exception
                End Try
                ' Reached even when the rebuild throws, because the inner Catch swallows its
                ' errors.
                UpdateListFolderWatcherRunning = False

            Catch ex As Exception
                ' Only the first outer error is logged, so a repeating failure does not flood the
                ' log.
                If FirstErr = True Then
                    Logging("Error in UpdateListFolderWatcher: " & ex.Message, ERROR_LOG, Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                FirstErr = False
            End Try
        End While

    End Sub

End Class
