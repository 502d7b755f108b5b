' Fills the cloud settings drop-downs on demand and keeps dependent controls of the settings form
' consistent. Each drop-down is cleared and refilled on its Enter event, so opening it again after
' credentials change queries the server anew instead of stacking entries. Folder lookups go
' through the garnodex client classes and return pelvozo OperationalResult wrappers, and failures
' are written through Logging rather than shown. Other handlers open help targets, pick files and
' folders into text boxes, and start the external template manager with the four configured paths.
Imports System.IO
Imports GdPicture14
Imports System.Net.Mail
Imports System.ServiceProcess
Imports garnodex
Imports System.Security.AccessControl
Imports System.Security
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' PRIVATE variables

    Private Sub LoadFtpBaseFolders(ByVal c As Object, ByVal e As EventArgs) Handles ddlCloudFtpBasefolder.Enter
        ' Stays Nothing when both the FTPS and the SFTP attempts throw, which the check further
        ' down uses to stop quietly with an empty list.
        Dim vResult As pelvozo.logging.OperationalResult(Of String)

        Try
            ddlCloudFtpBasefolder.Items.Clear()

            ' The match is case-sensitive, so only addresses containing lowercase "sharepoint" go
            ' straight to SFTP; an exception here skips every fallback and lands in the outer
            ' Catch.
            If txbCloudFtpServerAddress.Text.Contains("sharepoint") Then
                Logging("Starting SFTP-Connection", "Form1.vb SETTINGS CLOUD FTP", System.Reflection.MethodBase.GetCurrentMethod().Name)

                vResult = New garnodex.SFTPServer.FtpServer(txbCloudFtpUsername.Text, txbCloudFtpPassword.Text,
                                                                                 txbCloudFtpServerAddress.Text).GetRootFolders

            Else

                ' Protocol fallback chain: FTPS first, SFTP when FTPS throws, SFTP again when a
                ' result reports an error, and plain FTP when the result is still unsuccessful.
                ' For example, an FTPS result with HasError leads to an SFTP call, and if that
                ' returns Success False, a third call through garnodex.FtpServer.
                Try
                    Logging("Starting FTP-Connection", "Form1.vb SETTINGS CLOUD FTP", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    vResult = New garnodex.FTPsServer.FtpServer(txbCloudFtpUsername.Text, txbCloudFtpPassword.Text,
                                                                                     txbCloudFtpServerAddress.Text).GetRootFolders
                Catch ex As Exception
                    Try
                        Logging("Attempting SFTP-Connection", "Form1.vb SETTINGS CLOUD FTP", System.Reflection.MethodBase.GetCurrentMethod().Name)

                        vResult = New garnodex.SFTPServer.FtpServer(txbCloudFtpUsername.Text, txbCloudFtpPassword.Text,
                                                                                         txbCloudFtpServerAddress.Text).GetRootFolders
                    Catch exx As Exception
                        Logging("SFTP-Connection failed!", "Form1.vb SETTINGS CLOUD FTP", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try
                End Try

            End If

            ' The drop-down was already cleared, so the user sees an empty list when no client
            ' returned anything.
            If IsNothing(vResult) Then Exit Sub

            Try
                ' Or evaluates both flags; any reported exception or error replaces the result
                ' with a fresh SFTP attempt, even when SFTP produced it.
                If vResult.HasException Or vResult.HasError Then

                    Logging("Attempting SFTP-Connection", "Form1.vb SETTINGS CLOUD FTP", System.Reflection.MethodBase.GetCurrentMethod().Name)

                    vResult = New garnodex.SFTPServer.FtpServer(txbCloudFtpUsername.Text, txbCloudFtpPassword.Text,
                                                                                     txbCloudFtpServerAddress.Text).GetRootFolders
                End If
            Catch ex As Exception
                Logging("SFTP-Connection failed!", "Form1.vb SETTINGS CLOUD FTP", System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try


            If vResult.Success Then
                For Each vFolder In vResult.ResultList
                    ddlCloudFtpBasefolder.Items.Add(vFolder)
                Next
            End If

            ' A second, separate check so that the plain FTP client is tried after SFTP or FTPS
            ' returned without Success; its folders are added only when it succeeds.
            If vResult.Success = False Then
                vResult = New garnodex.FtpServer.FtpServer(txbCloudFtpUsername.Text, txbCloudFtpPassword.Text,
                                                                                 txbCloudFtpServerAddress.Text).GetRootFolders
                If vResult.Success Then
                    For Each vFolder In vResult.ResultList
                        ddlCloudFtpBasefolder.Items.Add(vFolder)
                    Next
                End If
            End If

        Catch ex As Exception
            Logging("GETTING baseFolder failed! - Error: " + ex.Message, "Form1.vb SETTINGS CLOUD FTP", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Shared by every variable drop-down; c is late-bound, so c.Items works only because each
    ''' handled control exposes an Items collection.
    ''' </summary>
    Private Sub ProcessConfigLists(ByVal c As Object, ByVal e As EventArgs) Handles ddlCloudGdriveVariablesFilename.Enter, ddlCloudGdriveVariablesFoldername.Enter,
            ddlCloudSharePointVariablesFilename.Enter, ddlCloudSharePointVariablesFoldername.Enter,
            ddlCloudDropboxVariablesFilename.Enter, ddlCloudDropboxVariablesFoldername.Enter,
            ddlCloudFtpVariablesFilename.Enter, ddlCloudFtpVariablesFoldername.Enter,
            ddlLoggedInUserFromVar.Enter, ddlCloudOneDriveVariablesFilename.Enter
        Try

            ' Sharepoint/OneDrive/Gdrive/Dropbox/FTP - Parts
            c.Items.Clear()

            '; Variables allowed
            For Each vari In varlstBasic
                ' Entries are added in a fixed order, basic variables first, then varlst, then
                ' varsOmr, with no de-duplication across the three lists.
                c.Items.Add(vari)
            Next

            '; Variables allowed
            For Each vari In varlst
                c.Items.Add(vari)
            Next

            '; Variables allowed
            For Each vari In varsOmr
                c.Items.Add(vari)
            Next

        Catch ex As Exception
            Logging("fill variable-combobox failed! - Error: " + ex.Message, "Form1.vb SETTINGS CLOUD", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub LoadSharepointBaseFolders(ByVal c As Object, ByVal e As EventArgs) Handles ddlCloudSharepointBaseFolder.Enter
        ' The Online branch keeps the whole result, while the 2013 branch takes only its Result
        ' list; in either case a Nothing list makes For Each throw, and the outer Catch logs it.
        Dim SelleNexSharepointOauthResult As pelvozo.logging.OperationalResult(Of List(Of String))
        Dim syncFolders As List(Of String)

        Try
            ddlCloudSharepointBaseFolder.Items.Clear()

            ' The checkbox selects the client: SharePoint Online authenticates with OAuth2 and
            ' needs the tenant ID, while the other client uses only user, password and URI.
            If chbCloudSharepointOnline.Checked = True Then
                SelleNexSharepointOauthResult = New garnodex.SelleNexSharepoint.SharePointOnlineOAuth2(txbCloudSharepointUseremail.Text, txbCloudSharepointUserpassword.Text,
                                                                                     txbCloudSharePointTenantID.Text, txbCloudSharepointURI.Text, "").GetMyDriveFolder()

                '; ADD FOLDERS TO LIST
                For Each folder As String In SelleNexSharepointOauthResult.Result
                    ddlCloudSharepointBaseFolder.Items.Add(folder)
                Next
            Else '; old Sharepoint (Sharepoint authentification for application)
                syncFolders = New garnodex.SelleNexSharepoint.SharepointService2013(txbCloudSharepointUseremail.Text, txbCloudSharepointUserpassword.Text,
                                                                          txbCloudSharepointURI.Text, "").GetMyDriveFolder.Result

                '; ADD FOLDERS TO LIST
                For Each folder As String In syncFolders
                    ddlCloudSharepointBaseFolder.Items.Add(folder)
                Next
            End If

        Catch ex As Exception
            Logging("FetchCloudSharepointOnlineDriveFolder failed! - Error: " + ex.Message, "Form1.vb SETTINGS CLOUD", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    Private Sub OpenFirstLink(ByVal c As Object, ByVal e As EventArgs) Handles OpenASupportTicketToolStripMenuItem.Click
        Try
            ' Failures to start the browser or target are swallowed silently, as in the other two
            ' link handlers.
            Process.Start("https://support.example/support/")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub OpenSecondLink(ByVal c As Object, ByVal e As EventArgs) Handles RemoteSupportToolStripMenuItem.Click
        Try
            Process.Start("https://support.example/support/remotesupport/")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OpenThirdLink(ByVal c As Object, ByVal e As EventArgs) Handles AdministratorGuideToolStripMenuItem.Click
        Try
            ' Relative path, resolved against the process working directory.
            Process.Start("hilfe.html")

        Catch ex As Exception

        End Try
    End Sub


    Private Sub UpdatePackPdfState(c As Object, e As EventArgs) Handles chbPDFUseMRCCompression.CheckedChanged
        Try
            ' MRC compression and packing are exclusive: turning MRC on disables and unchecks
            ' packing, while turning it off only re-enables the box and leaves it unchecked.
            If chbPDFUseMRCCompression.Checked = True Then
                chbPackPDF.Enabled = False
                chbPackPDF.Checked = False
            Else
                chbPackPDF.Enabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' Mac-Adress
    Function getMacAddress()
        ' Takes the first interface the system reports and returns its address as hexadecimal
        ' digits without separators; there is no Try, so an exception from an empty interface list
        ' reaches the caller.
        Return System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces(0).GetPhysicalAddress.ToString

    End Function

    Sub ShowMessageForDemolicense()
        Try
            ' Only this one fixed serial number triggers the notice; every other value returns
            ' without showing anything.
            If serialnumber = "{0AE7DE7A-984F-44E5-8F9E-B67D3C145348}" Then
                ' Exactly "deutsch" selects the German page, and any other language value falls
                ' back to the English page.
                If Anzeigesprache = "deutsch" Then
                    News.uri = "https://www.vendor.example/dms/convert2pdf-demolicense/"
                Else
                    News.uri = "https://www.vendor.example/dms/en/convert2pdf-demolicense-16/"
                End If

                ' The page address must be set before the modal dialog opens, because the News
                ' form reads it from its uri member.
                News.ShowDialog()
            End If

        Catch ex As Exception
            Logging("ShowMessageForDemolicense failed! - Error: " + ex.Message.ToString, "Form1.vb juga", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub SelectMoveFolder(ByVal c As Object, ByVal e As EventArgs) Handles btnInputMoveFileAfterProcessSelectFolder.Click
        Try
            ' Cancelling leaves the existing folder text unchanged.
            If fbdchbInputMoveFileAfterProcessSelectFolder.ShowDialog() <> DialogResult.OK Then Exit Sub
            txbInputMoveFileAfterProcessFoldername.Text = fbdchbInputMoveFileAfterProcessSelectFolder.SelectedPath
        Catch ex As Exception

        End Try
    End Sub


    Private Sub UpdateOldTemplateTabState(c As Object, e As EventArgs) Handles chbTemplateManagerNutzen.CheckedChanged
        Try
            ' The old template tab is usable only while the template manager option is off.
            If chbTemplateManagerNutzen.Checked = True Then
                TabOldTM.Enabled = False
            Else
                TabOldTM.Enabled = True
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub LaunchTemplateManager(c As Object, e As EventArgs) Handles pcbStartTemplateManager.Click
        Try
            ' All four paths must be non-empty; otherwise a German message asks for every path to
            ' be set.
            If (txbTemplateManagerTemplateDB.Text <> "") And (txbTemplateManagerDoctypeDB.Text <> "") And (txbTemplateManagerImageDB.Text <> "") And (txbTemplateManagerTrainingspfad.Text <> "") Then
                ' The process name is given without extension, so a second instance is not started
                ' while one is running.
                If Process.GetProcessesByName("sellenex_template").Length <= 0 Then
                    Dim startTemplateManager As ProcessStartInfo
                    startTemplateManager = New ProcessStartInfo
                    startTemplateManager.FileName = "sellenex_Template.exe"
                    ' Each path is wrapped in quotes so paths with spaces reach the program as
                    ' single arguments, in the order template DB, doctype DB, image DB, training
                    ' path.
                    startTemplateManager.Arguments = """" + txbTemplateManagerTemplateDB.Text + """ """ + txbTemplateManagerDoctypeDB.Text + """ """ + txbTemplateManagerImageDB.Text + """ """ + txbTemplateManagerTrainingspfad.Text + "\\"""
                    startTemplateManager.UseShellExecute = True
                    startTemplateManager.WindowStyle = ProcessWindowStyle.Normal
                    Process.Start(startTemplateManager)
                End If

            Else
                MsgBox("Alle Pfadangaben müssen gesetzt werden!")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdateOwnerPassState(c As Object, e As EventArgs) Handles txbPdfEncryptionUserPass.TextChanged
        Try
            ' The owner password can be edited only while a user password exists; clearing the
            ' user password disables the field but keeps its text.
            If txbPdfEncryptionUserPass.Text <> "" Then
                txbPdfEncryptionOwnerPass.Enabled = True
            Else
                txbPdfEncryptionOwnerPass.Enabled = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SelectTemplateDbFile(c As Object, e As EventArgs) Handles btnTMPath1.Click
        Try
            Dim FileSearchTM As New OpenFileDialog
            FileSearchTM.DefaultExt = ".db"
            ' The suggested name only prefills the dialog; the text box changes only when the user
            ' confirms with OK.
            FileSearchTM.FileName = "template.db"
            FileSearchTM.Filter = "Template Manager Datei |*.db"
            If FileSearchTM.ShowDialog = DialogResult.OK Then
                txbTemplateManagerTemplateDB.Text = FileSearchTM.FileName
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SelectDoctypeDbFile(c As Object, e As EventArgs) Handles btnTMPath2.Click
        Try
            Dim FileSearchTM As New OpenFileDialog
            FileSearchTM.DefaultExt = ".db"
            ' Same pattern as the template database picker, but prefilled with the doctype
            ' database name and writing to the doctype path box.
            FileSearchTM.FileName = "doctypes.db"
            FileSearchTM.Filter = "Doctype Manager Datei |*.db"
            If FileSearchTM.ShowDialog = DialogResult.OK Then
                txbTemplateManagerDoctypeDB.Text = FileSearchTM.FileName
            End If
        Catch ex As Exception

        End Try
    End Sub


End Class
