Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Configuration.Install

<RunInstaller(True)>
Public Class ProjectInstaller : Inherits Installer

    Public Sub New()
        MyBase.New()

        ' Erstellen Sie Instanzen der Komponenten.
        Dim spi As New ServiceProcessInstaller
        Dim si As New ServiceInstaller

        ' Diese Konten erlauben es dem Service, auf Netzwerkressourcen zuzugreifen
        spi.Account = ServiceAccount.LocalSystem

        si.ServiceName = "VellaNor"
        si.DisplayName = "VellaNor"
        si.Description = "VellaNor"
        si.StartType = ServiceStartMode.Manual

        ' Fügt die Installer dem Service-Installers Container hinzu
        Installers.Add(spi)
        Installers.Add(si)
    End Sub

End Class
