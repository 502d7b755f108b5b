' Reads the lowercased host name and first DNS domain label when the form loads, appends them to
' the label captions, and opens the link's text as a URL passing them as h and d.
Imports System.Net.NetworkInformation
Public Class Registrationscreen
    Public Domainname As String = ""
    Public Hostname As String = ""

    Private Sub Registrationscreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Hostname = LCase(IPGlobalProperties.GetIPGlobalProperties().HostName)
        Dim dn() As String = LCase(IPGlobalProperties.GetIPGlobalProperties().DomainName).ToString().Split(".")

        ' An empty domain splits into one empty element; "corp.local" gives "corp".
        If dn(0) = "" Then
            Domainname = "not found"
        Else
            Domainname = dn(0)
        End If

        lblHostname.Text = lblHostname.Text & Hostname.ToString()
        lblDomainName.Text = lblDomainName.Text & Domainname.ToString()
    End Sub

    Private Sub llbRegistrationPage_Click(sender As Object, e As EventArgs) Handles llbRegistrationPage.Click
        Process.Start(llbRegistrationPage.Text & "?h=" & Hostname & "&d=" & Domainname)
    End Sub
End Class
