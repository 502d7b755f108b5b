' Registration screen: it shows this machine's host and domain name, which the registration page is given.
' (RegistrationscreenNEU has no handlers in the sources; the licence gate stays closed and is not tried here,
' since the program ends itself when the licence is refused.)
Imports System.Net.NetworkInformation
Imports Convert2PDF_Admin

Public Class RegistrationTests

    <Fact>
    Public Sub TheRegistrationScreenShowsHostAndDomain()
        Using r As New Registrationscreen()
            r.Show()
            Dim host = IPGlobalProperties.GetIPGlobalProperties().HostName.ToLower()
            Assert.Equal(host, r.Hostname)
            Assert.EndsWith(host, r.lblHostname.Text)
            Assert.NotEqual("", r.Domainname)
            Assert.EndsWith(r.Domainname, r.lblDomainName.Text)
        End Using
    End Sub

End Class
