Imports System.ServiceProcess

Module ServiceHost
    Sub Main()
        'Unlock the compponent (optional - could be done at the app start)
        Dim glob As New Chilkat.Global
        Dim success As Boolean
        success = glob.UnlockBundle("ENC:CC7eFL+g5EK0n67ZZb49Qg==")


        'image edit routines license code
        Dim manager As GdPicture14.LicenseManager
        manager = New GdPicture14.LicenseManager()
        ' Use the line of code below to register the "BUNDLE" solution
        manager.RegisterKEY("ENC:GsX16y7M17G5s4I930lty02JkgQlzDR1ExtVvOqij6Y=")

        ServiceBase.Run(New VellaNor())
    End Sub
End Module
