''' <summary>
''' On load, fills txbInfo with the serial number from Form1. Only when Form1.LicenseExists, it adds
''' the license type, trial days left for a trial, the licensed version, the upgrade note, the last
''' check date and the offline-activation flag. It ends with the file version info of
''' Convert2PDF_Admin.exe in the application directory. Any exception is swallowed, which leaves the
''' text box unchanged.
''' </summary>
Public Class Versioninfo
    Private Sub Versioninfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\Convert2PDF_Admin.exe")
            Dim loadtext As String

            loadtext = ""

            loadtext = "Serienummer: " & Form1.serialnumber & vbCrLf

            If Form1.LicenseExists Then
                loadtext = loadtext & "Lizenztyp: " & Form1.MyLicense.Type().ToString() & vbCrLf
                If Form1.MyLicense.IsTrial() Then
                    loadtext = loadtext & "Trial Days left: " & Form1.MyLicense.DaysRemaining().ToString() & vbCrLf
                End If
                loadtext = loadtext & "Lizenzierte Version: " & Form1.LicensedVersion & vbCrLf & Form1.AllUpgradesIncludedMSGBOX & vbCrLf & "Prüfung: " & Form1.MyLicense.LastCheckDate().ToShortDateString() & vbCrLf & "Flottendongle: " & Form1.MyLicense.IsOfflineActivated().ToString() & vbCrLf
            End If
            loadtext = loadtext & "Programm: " & fvi.ToString
            txbInfo.Text = loadtext

        Catch ex As Exception

        End Try

    End Sub
End Class
