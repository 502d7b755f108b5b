' Registers a GdPicture license, then loads server settings from the registry and from an INI file
' in the given folder into shared fields and the folder tree. ConfigLoadStartIni reads database
' and cloud settings from the registry first. It then renames a legacy INI file if one exists, and
' reads the watch settings from server_config.ini.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    Public Sub LicenseGD()

        ' Any exception raised while registering is discarded, so the caller continues without
        ' knowing whether registration succeeded.
        Try

            Dim GDlicense As New GdPicture14.LicenseManager
            GDlicense.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")

        Catch ex As Exception

        End Try

    End Sub

    Public Sub ConfigLoadStartIni(Foldername As String)
        Try

            'DB Verbindung ermitteln
            DB_IP = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\SELLENEX AG\iPA Server", "DB_IP2", vbNullString)
            Dim portValue As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\SELLENEX AG\iPA Server", "DB_Port", vbNullString)
            ' A missing or empty value falls back to port 3308. A non-numeric value makes
            ' Convert.ToSingle throw, which jumps to the outer Catch and skips all INI loading.
            If Not String.IsNullOrEmpty(portValue) Then
                DB_Port = Convert.ToSingle(portValue)
            Else
                DB_Port = 3308
            End If

            isCloud = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\SELLENEX AG\iPA Server", "isCloud", vbNullString)

            ' The legacy file takes precedence: an existing server_config.ini is deleted first
            ' because File.Move throws when the destination already exists.
            If System.IO.File.Exists(Foldername & "savsettings.ini") = True Then
                '******* this part to correct the mistake in the past where the ini file was in Umlauts
                If System.IO.File.Exists(Foldername & "server_config.ini") = True Then
                    File.Delete(Foldername & "server_config.ini")
                End If
                System.IO.File.Move(Foldername & "savsettings.ini", Foldername & "server_config.ini")

            End If

            Dim ini As New iniFileClass.INIDatei
            ini.Pfad = Foldername & "server_config.ini"

            If System.IO.File.Exists(Foldername & "server_config.ini") Then

                ' Failures here are logged, but the registry values already assigned stay in
                ' place.
                Try
                    FolderToWatch = ini.WertLesen("DesktopEntry", "FolderToWatch", "", 1024)
                    subfolders = ini.WertLesen("DesktopEntry", "Subfolders", "", 1024)
                    fileFilterOCR = ini.WertLesen("DesktopEntry", "FileFilterOCR", "", 1024)
                    IsMasterServer = ini.WertLesen("DesktopEntry", "IsMasterServer", "", 1024)

                    IsSlaveServer = ini.WertLesen("DesktopEntry", "IsSlaveServer", "", 1024)

                    loglevel = ini.WertLesen("DesktopEntry", "LogLevel", "", 1024)
                    txbRootfolder.Text = FolderToWatch
                    chbWatchSubfolder.Visible = True
                    ' Clearing first keeps repeated calls from adding a second root node; an empty
                    ' FolderToWatch leaves the tree empty.
                    tvwFolder.Nodes.Clear()
                    If FolderToWatch <> "" Then
                        tvwFolder.ExpandAll()
                        Dim myNode As TreeNode

                        myNode = tvwFolder.Nodes.Add(FolderToWatch)

                        tvwFolder.SelectedNode = myNode
                        ' The selected root node is passed on so its subfolders are loaded beneath
                        ' it.
                        LoadSubfolders(myNode)
                    End If
                Catch ex As Exception
                    Logging(ex.Message, ErrorLogging, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End Try
            End If
        Catch ex As Exception
            Logging(ex.Message, ErrorLogging, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
End Class
