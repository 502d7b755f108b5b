' Persists MSAL's user token cache in a file in encrypted form. Register stores the path in a
' shared field and attaches the before-access and after-access callbacks. Before each access the
' file is decrypted and loaded into the cache. After an access that changed state, the cache is
' serialized, encrypted and written back. A shared lock serializes file reads and writes, and the
' last Register call sets the path for every instance.
Imports Microsoft.Identity.Client
Imports pelvozo.encryption

Friend Class TokenCacheHelper
    Private Shared _filePath As String

    Private Shared ReadOnly FileLock As New Object

    Public Sub New()
    End Sub

    Public Sub Register(tokenCache As ITokenCache, Optional _filePath As String = "C:\it-scom\IPA-Suite\msalcache.bin3")
        TokenCacheHelper._filePath = _filePath
        tokenCache.SetBeforeAccess(AddressOf BeforeAccessNotification)
        tokenCache.SetAfterAccess(AddressOf AfterAccessNotification)
    End Sub
    Private Sub BeforeAccessNotification(args As TokenCacheNotificationArgs)
        SyncLock FileLock
            Dim data As Byte() = Nothing
            ' If the file does not exist, data stays Nothing.
            If IO.File.Exists(_filePath) Then
                Dim enrcryptedData As String = IO.File.ReadAllText(_filePath)
                Dim data2 As String = StringVerschlusseln.StringEntschluesseln(enrcryptedData, "YOUR_TOKEN_CACHE_KEY")
                data = System.Text.Encoding.UTF8.GetBytes(data2)
            End If
            ' With shouldClearExistingCache False, entries from the file are merged into those
            ' already in memory.
            args.TokenCache.DeserializeMsalV3(data, shouldClearExistingCache:=False)
        End SyncLock
    End Sub
    Private Sub AfterAccessNotification(args As TokenCacheNotificationArgs)
        ' The file is rewritten only when MSAL reports that the cache changed.
        If args.HasStateChanged Then
            SyncLock FileLock
                Dim blob As Byte() = args.TokenCache.SerializeMsalV3()
                ' The serialized bytes go through UTF-8 text before encryption, matching the
                ' decoding done in BeforeAccessNotification.
                Dim data As String = StringVerschlusseln.StringVerschluesseln(System.Text.Encoding.UTF8.GetString(blob), "YOUR_TOKEN_CACHE_KEY")
                IO.File.WriteAllText(_filePath, data)
            End SyncLock
        End If
    End Sub
End Class
