' Runs the service's license check, choosing an online or local check from the days since the last
' check and from offline activation, and jumping between the two through labels. A failed local
' check leads to one online attempt, and an unreachable server within 60 days falls back to the
' local check.
Imports System.ServiceProcess
Imports pelvozo
Imports Mail
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports system.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SautinSoft

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Public Sub Lizenzpruefung(Optional PruefeJetztOnline As Boolean = False)
        ' Counts online attempts that fell back for lack of internet; once it is nonzero, the
        ' local-check catch no longer jumps back online, so the labels cannot loop endlessly.
        Dim OnlineVersuche As Integer = 0
        Try
            Dim DaysPassed As Integer = MyLicense.DaysPassedSinceLastCheck()

            If (PruefeJetztOnline = True) OrElse (DaysPassed > DaysForOnlineCheck And MyLicense.IsOfflineActivated() = False) Then
onlinestart:
                Try
                    MyLicense.Check()
                Catch ex As Exception
                    If ex.Message = "No internet connection" Then
                        Logging("Lizenz Online-Prüfung nicht möglich, da kein Internet verfügbar", 1, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        ' With 45 days since the last check, the code falls back to the local
                        ' check; with 60 or more, the error is reported.
                        If DaysPassed < 60 Then
                            OnlineVersuche += 1
                            GoTo OnlineErfolgreich
                        End If
                        CatchException(ex)
                    Else
                        CatchException(ex)
                    End If
                End Try
            Else
                If MyLicense.IsOfflineActivated() Then LicenseIsOfflineActivated = True
OnlineErfolgreich:
                Try
                    MyLicense.LocalCheck()
                Catch ex As Exception
                    If OnlineVersuche = 0 And LicenseIsOfflineActivated = False Then
                        GoTo onlinestart
                    Else
                        If LicenseIsOfflineActivated Then
                            Logging("Offline-Lizenzierung aktiv", 1, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Else
                            CatchException(ex)
                        End If
                    End If

                End Try
            End If

        Catch ex As Exception
            Logging("Fehler in der Lizenzprüfung!", 1, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

End Class
