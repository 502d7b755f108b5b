' When the service stops, this logs an empty info message and then shuts down NLog.
Imports System.ServiceProcess
Imports OWS = PelvoZo
Imports AppSettings = JalveTo.My.MySettings
Imports System.Net.Mail
Imports NLog

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Protected Overrides Sub OnStop()
        Logger.Info("")
        ' Shutdown flushes pending NLog output, so it must run after the final log call above.
        LogManager.Shutdown()
    End Sub

End Class
