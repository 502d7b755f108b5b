' Shows and exports the server's log entries in a separate window with its own IPA_API connection.
' The constructor picks a local or cloud database by MainWindow.IsCloud and authenticates as the
' admin. The Loaded handler accumulates every log into str and shows it, and the export button
' writes that same text to a chosen file.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Devart.Data.MySql
Imports ipa_api
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Newtonsoft.Json
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Windows


Public Class VersionLogWindow
    Private ipa As New ipa_api.sellenex.ipadbconnect.IPA_API
    ''' <summary>
    ''' Holds the built log text; export does nothing while it is empty, so it relies on load having
    ''' run first.
    ''' </summary>
    Private str As String = ""

    Sub New()

        InitializeComponent()

        ' Only 0 and 1 set up a connection; any other value reaches Authenticate with none
        ' configured.
        Select Case MainWindow.IsCloud
            Case 0
                ipa.SetLocalDB(MainWindow.DB_IP, MainWindow.DB_Port, True)
            Case 1
                Dim NewResult = ipa.SetCloudDB(1) 'set cloud db connection
        End Select


        ipa.Authenticate(MainWindow.AdminUsername, MainWindow.adminPass)
        Me.Resources.MergedDictionaries.Add(MainWindow.dict)
    End Sub

    Private Sub load(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MyBase.Loaded
        Try

            Dim log As OperationalResult(Of String) = ipa.GetAllLogs
            For Each obj In log.ResultObjectList
                Dim c As Log_Object = obj
                ' Each entry appends its local timestamp, log info and MariaDB version, joined by
                ' one separator and ended by another.
                str = String.Concat(str, CStr(c.timestamp.ToLocalTime), StringDecryptor.Decrypt("", 63096), c.loginfo, StringDecryptor.Decrypt("", 63096), c.mariaDBver, StringDecryptor.Decrypt("", 63146))
            Next
            lblLog.Text = str

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnExport_Click(sender As Object, e As RoutedEventArgs) Handles btnExport.Click
        Try
            If Not String.IsNullOrEmpty(str) Then
                Dim Dlg As New Microsoft.Win32.SaveFileDialog
                Dlg.Filter = StringDecryptor.Decrypt("", 60899)
                Dlg.FileName = StringDecryptor.Decrypt("", 61316)
                Dlg.DefaultExt = StringDecryptor.Decrypt("", 60139)
                Dlg.InitialDirectory = StringDecryptor.Decrypt("", 60772)
                If Dlg.ShowDialog() = True Then
                    ' The same text shown in lblLog is written, using the platform's default
                    ' encoding.
                    File.WriteAllText(Dlg.FileName, str, encoding:=Encoding.Default)
                    MsgBox(StringDecryptor.Decrypt("", 63558))
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
