Imports System.Security.Cryptography
Imports pelvozo.encryption

' Mono's test host crashed now and then in its class loading with the test classes running side by side: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class EncryptionTests

    <Fact>
    Public Sub StringVerschluesseln_RoundTripsWithTheKey()
        Dim cipher = StringVerschlusseln.StringVerschluesseln("Zugang: Müller", "schluessel")
        Assert.NotEqual("Zugang: Müller", cipher)
        Assert.Equal("Zugang: Müller", StringVerschlusseln.StringEntschluesseln(cipher, "schluessel"))
    End Sub

    <Fact>
    Public Sub StringEntschluesseln_WrongKeyOrNoCipher_GivesNoPlainText()
        Dim cipher = StringVerschlusseln.StringVerschluesseln("geheim", "schluessel")
        Dim plain As String = Nothing
        Try
            plain = StringVerschlusseln.StringEntschluesseln(cipher, "anderer")
        Catch ex As CryptographicException
        End Try
        Assert.NotEqual("geheim", plain)
        Assert.Throws(Of FormatException)(Function() StringVerschlusseln.StringEntschluesseln("kein base64!", "schluessel"))
    End Sub

End Class
