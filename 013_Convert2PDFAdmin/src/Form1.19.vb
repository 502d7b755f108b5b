' Writes timestamped messages to a log file next to the executable, filtered by the form-wide
' loglevel setting, and adds four-column rows to the data-exchange list view. Logging appends each
' accepted entry and, for Error messages under the Debug or Error setting, also passes the same
' text to SendNotificationEmail. AddListViewItem reports its own failures through Logging at Error
' level, so a failed row can produce both a log line and a notification mail.
Imports System.Net.Mail
Imports GdPicture14
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports pelvozo


Imports GdPicture.WinForms
Imports System.Security.Cryptography
Imports System.ServiceProcess

Imports Google.Apis.Drive.v3
Imports Microsoft.Identity.Client
Imports System.Diagnostics
Imports GdPicture
Imports System.Net.Http
Imports System.Net.Http.Headers

Imports Chilkat
Imports Convert2PDF_Admin.MDIParent1
Imports LicenseSpring

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Logging"
    ''' <summary>
    ''' Each entry is the product name, the current date and time, processname, a colon and msg,
    ''' appended to ProductName.log in the application directory; a loglevel other than the three
    ''' checked values writes nothing.
    ''' </summary>
    Sub Logging(msg As String, level As String, processname As String)

        Try


            ' With loglevel "Nothing" every message is written whatever its level, but no mail is
            ' sent.
            If loglevel = "Nothing" Then
                My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".log", My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf, True)
            End If
            ' Under the Debug setting only Info and Error messages reach the file.
            If loglevel = "Debug" Then
                Select Case level
                    Case "Info"
                        My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".log", My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf, True)
                    Case "Error"
                        My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".log", My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf, True)
                        SendNotificationEmail(My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf)
                    Case "Debug"
                        ' kein Eintrag in Debug Datai , Debug=Log
                        Exit Sub
                End Select
            ElseIf loglevel = "Error" Then
                ' Under the Error setting all three levels are written, and only Error also sends
                ' a mail.
                Select Case level
                    Case "Info"
                        My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".log", My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf, True)
                    Case "Error"
                        My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".log", My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf, True)
                        SendNotificationEmail(My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf)
                    Case "Debug"
                        My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".log", My.Application.Info.ProductName & " " & DateAndTime.Now & " " & processname & ": " & msg & vbCrLf, True)
                End Select
            End If
        Catch ex As Exception
            ' Failures while logging go only to the console, so callers never get an exception
            ' from Logging.
            Console.WriteLine("Logging_1: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Objekte in Form erzeugen"
    Private Sub AddListViewItem(p1 As String, p2 As String, p3 As String, p4 As String)
        Try

            Dim lvi As New ListViewItem

            With lvi
                ' p1 fills the first column and p2 to p4 the following columns in order.
                .Text = p1
                .SubItems.Add(p2)
                .SubItems.Add(p3)
                .SubItems.Add(p4)
            End With
            lstDataExchanger.Items.Add(lvi)

        Catch ex As Exception
            ' The method name is read by reflection, so the log entry names AddListViewItem as the
            ' process.
            Logging("ds: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

End Class
