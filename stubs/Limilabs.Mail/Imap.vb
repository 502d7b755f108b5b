' Stand-in for the Limilabs IMAP client (not served): the members the callers use, handing on to
' MailKit's ImapClient. Messages are addressed by their IMAP UID in the selected folder.
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Search
Imports MailKit.Security

Namespace Limilabs.Client.IMAP

    ' A message flag, or a search criterion (All, Unseen).
    Public NotInheritable Class Flag
        Public ReadOnly Property Name As String
        Private Sub New(name As String)
            Me.Name = name
        End Sub
        Public Shared ReadOnly All As New Flag("ALL")
        Public Shared ReadOnly Unseen As New Flag("UNSEEN")
        Public Shared ReadOnly Seen As New Flag("\Seen")
        Public Shared ReadOnly Deleted As New Flag("\Deleted")
        Public Shared ReadOnly Flagged As New Flag("\Flagged")
        Public Shared ReadOnly Forwarded As New Flag("$Forwarded")
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class FolderInfo
        Public ReadOnly Property Name As String
        Public ReadOnly Property ShortName As String
        Public ReadOnly Property SubFolders As New List(Of FolderInfo)
        Public ReadOnly Property IsInbox As Boolean
            Get
                Return String.Equals(Name, "INBOX", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
        Friend Sub New(name As String, shortName As String)
            Me.Name = name
            Me.ShortName = shortName
        End Sub
    End Class

    Public Class Imap
        Implements IDisposable

        Private ReadOnly _client As New ImapClient()
        Private _folder As IMailFolder

        Public Sub Connect(host As String)
            Connect(host, 143)
        End Sub

        Public Sub Connect(host As String, port As Integer)
            _client.Connect(host, port, SecureSocketOptions.StartTlsWhenAvailable)
        End Sub

        Public Sub ConnectSSL(host As String)
            ConnectSSL(host, 993)
        End Sub

        Public Sub ConnectSSL(host As String, port As Integer)
            _client.Connect(host, port, SecureSocketOptions.SslOnConnect)
        End Sub

        ' The connection is upgraded while connecting where the server offers STARTTLS.
        Public Sub StartTLS()
            If Not _client.IsSecure Then Throw New InvalidOperationException("The server does not offer STARTTLS.")
        End Sub

        ''' <summary>
        ''' Login and UseBestLogin both call MailKit's Authenticate, which picks a SASL mechanism
        ''' the server offers before falling back to the LOGIN command. In Limilabs, Login sends the
        ''' LOGIN command and only UseBestLogin chooses the mechanism.
        ''' </summary>
        Public Sub Login(user As String, password As String)
            _client.Authenticate(user, password)
        End Sub

        Public Sub UseBestLogin(user As String, password As String)
            _client.Authenticate(user, password)
        End Sub

        Public Sub LoginOAUTH2(user As String, accessToken As String)
            _client.Authenticate(New SaslMechanismOAuth2(user, accessToken))
        End Sub

        Public Sub SelectInbox()
            _folder = _client.Inbox
            _folder.Open(FolderAccess.ReadWrite)
        End Sub

        Public Sub [Select](folder As String)
            _folder = _client.GetFolder(folder)
            _folder.Open(FolderAccess.ReadWrite)
        End Sub

        Public Function Search(criterion As Flag) As List(Of Long)
            Dim query As SearchQuery
            If criterion Is Flag.All Then
                query = SearchQuery.All
            ElseIf criterion Is Flag.Unseen Then
                query = SearchQuery.NotSeen
            ElseIf criterion Is Flag.Seen Then
                query = SearchQuery.Seen
            Else
                query = SearchQuery.HasKeyword(criterion.Name)
            End If
            Return Current.Search(query).Select(Function(u) CLng(u.Id)).ToList()
        End Function

        Public Function GetMessageByUID(uid As Long) As Byte()
            Using ms As New System.IO.MemoryStream()
                Current.GetMessage(New UniqueId(CUInt(uid))).WriteTo(ms)
                Return ms.ToArray()
            End Using
        End Function

        Public Sub MarkMessageSeenByUID(uid As Long)
            FlagMessageByUID(uid, Flag.Seen)
        End Sub

        Public Sub FlagMessageByUID(uid As Long, flag As Flag)
            Dim id As New UniqueId(CUInt(uid))
            Select Case flag.Name
                Case "\Seen" : Current.AddFlags(id, MessageFlags.Seen, True)
                Case "\Deleted" : Current.AddFlags(id, MessageFlags.Deleted, True)
                Case "\Flagged" : Current.AddFlags(id, MessageFlags.Flagged, True)
                Case Else : Current.AddFlags(id, MessageFlags.None, New HashSet(Of String) From {flag.Name}, True)
            End Select
        End Sub

        Public Sub DeleteMessageByUID(uid As Long)
            Dim id As New UniqueId(CUInt(uid))
            Current.AddFlags(id, MessageFlags.Deleted, True)
            Current.Expunge()
        End Sub

        Public Sub MoveByUID(uid As Long, folder As String)
            Current.MoveTo(New UniqueId(CUInt(uid)), _client.GetFolder(folder))
        End Sub

        ' All folders of the account, each with its full name, short name and direct sub-folders.
        Public Function GetFolders() As List(Of FolderInfo)
            Dim all As New List(Of FolderInfo)
            Dim root = _client.GetFolder(_client.PersonalNamespaces(0))
            AddFolders(root, all)
            Return all
        End Function

        Private Shared Function AddFolders(parent As IMailFolder, all As List(Of FolderInfo)) As List(Of FolderInfo)
            Dim level As New List(Of FolderInfo)
            For Each f In parent.GetSubfolders(False)
                Dim info As New FolderInfo(f.FullName, f.Name)
                all.Add(info)
                level.Add(info)
                info.SubFolders.AddRange(AddFolders(f, all))
            Next
            Return level
        End Function

        Public Sub CreateFolder(name As String)
            _client.GetFolder(_client.PersonalNamespaces(0)).Create(name, True)
        End Sub

        Public Sub Close()
            If _client.IsConnected Then _client.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _client.Dispose()
        End Sub

        Private ReadOnly Property Current As IMailFolder
            Get
                If _folder Is Nothing Then Throw New InvalidOperationException("No folder is selected.")
                Return _folder
            End Get
        End Property
    End Class

End Namespace
