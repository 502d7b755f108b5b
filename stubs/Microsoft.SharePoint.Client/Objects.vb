' Stand-in for the SharePoint client object model (Microsoft.SharePoint.Client, CSOM; not served):
' web, lists, folders and files of a site kept as a WebDAV folder (see ClientContext.vb).
Namespace Microsoft.SharePoint.Client
    Public Enum BaseType
        GenericList = 0
        DocumentLibrary = 1
    End Enum

    Public Enum MoveOperations
        None = 0
        Overwrite = 1
    End Enum

    Public MustInherit Class ClientObject
        Friend ReadOnly Context As ClientContext

        Friend Sub New(context As ClientContext)
            Me.Context = context
        End Sub

        ''' <summary>Reads the object from the server (run by ExecuteQuery after Load).</summary>
        Friend Overridable Sub Fetch()
        End Sub
    End Class

    Public Class Web
        Inherits ClientObject

        Public ReadOnly Property Lists As ListCollection

        Friend Sub New(context As ClientContext)
            MyBase.New(context)
            Lists = New ListCollection(context)
        End Sub

        Public ReadOnly Property RootFolder As Folder
            Get
                Return New Folder(Context, Context.SitePath)
            End Get
        End Property

        Public Shadows ReadOnly Property Context As ClientContext
            Get
                Return MyBase.Context
            End Get
        End Property

        Public Function GetFolderByServerRelativeUrl(serverRelativeUrl As String) As Folder
            Return New Folder(Context, serverRelativeUrl)
        End Function

        Public Function GetFileByServerRelativeUrl(serverRelativeUrl As String) As File
            Return New File(Context, serverRelativeUrl)
        End Function
    End Class

    Public Class List
        Inherits ClientObject

        Public ReadOnly Property Title As String
        ''' <summary>
        ''' BaseType and Hidden are fixed in this stub (every list a visible document library),
        ''' where CSOM reads both from the server.
        ''' </summary>
        Public ReadOnly Property BaseType As BaseType = BaseType.DocumentLibrary
        Public ReadOnly Property Hidden As Boolean

        Friend Sub New(context As ClientContext, title As String)
            MyBase.New(context)
            Me.Title = title
        End Sub

        Public ReadOnly Property RootFolder As Folder
            Get
                ' The folder is taken to have the same name as the title, whereas in SharePoint a
                ' library's title and its folder URL can differ.
                Return New Folder(Context, Context.SitePath & "/" & Title)
            End Get
        End Property
    End Class

    ''' <summary>The document libraries: the site's sub-folders. Queryable with LINQ.</summary>
    Public Class ListCollection
        Inherits ClientObject
        Implements IQueryable(Of List)

        Private ReadOnly _items As New System.Collections.Generic.List(Of List)
        Private ReadOnly _query As IQueryable(Of List)

        Friend Sub New(context As ClientContext)
            MyBase.New(context)
            _query = _items.AsQueryable()
        End Sub

        Public Function GetByTitle(title As String) As List
            ' No check here: a List comes back for any title and loading it reads nothing, whereas
            ' CSOM's ExecuteQuery throws a ServerException when no list has that title.
            Return New List(Context, title)
        End Function

        Friend Overrides Sub Fetch()
            _items.Clear()
            For Each entry In Context.List(Context.SitePath & "/", 1)
                If entry.Value Then _items.Add(New List(Context, entry.Key.Substring(entry.Key.LastIndexOf("/"c) + 1)))
            Next
        End Sub

        Public ReadOnly Property ElementType As Type Implements IQueryable.ElementType
            Get
                Return _query.ElementType
            End Get
        End Property

        Public ReadOnly Property Expression As Linq.Expressions.Expression Implements IQueryable.Expression
            Get
                Return _query.Expression
            End Get
        End Property

        Public ReadOnly Property Provider As IQueryProvider Implements IQueryable.Provider
            Get
                Return _query.Provider
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of List) Implements IEnumerable(Of List).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Folder
        Inherits ClientObject

        Public ReadOnly Property ServerRelativeUrl As String

        Friend Sub New(context As ClientContext, url As String)
            MyBase.New(context)
            ServerRelativeUrl = context.ServerPath(url)
        End Sub

        Public ReadOnly Property Folders As FolderCollection
            Get
                Return New FolderCollection(Context, Me)
            End Get
        End Property

        Public ReadOnly Property Files As FileCollection
            Get
                Return New FileCollection(Context, Me)
            End Get
        End Property

        Friend Overrides Sub Fetch()
            Dim entry = Context.List(ServerRelativeUrl & "/", 0).FirstOrDefault()
            If Not entry.Value Then Throw New ServerException("File Not Found: " & ServerRelativeUrl, "System.IO.FileNotFoundException")
        End Sub
    End Class

    Public Class FolderCollection
        Inherits ClientObject
        Implements IEnumerable(Of Folder)

        Private ReadOnly _parent As Folder
        Private ReadOnly _items As New System.Collections.Generic.List(Of Folder)

        Friend Sub New(context As ClientContext, parent As Folder)
            MyBase.New(context)
            _parent = parent
        End Sub

        ''' <summary>Creates the sub-folder at ExecuteQuery (an existing one is kept).</summary>
        Public Function Add(url As String) As Folder
            Dim created As New Folder(Context, _parent.ServerRelativeUrl & "/" & url)
            Context.Queue(Sub() Context.Send("MKCOL", created.ServerRelativeUrl & "/"))
            Return created
        End Function

        Friend Overrides Sub Fetch()
            _items.Clear()
            For Each entry In Context.List(_parent.ServerRelativeUrl & "/", 1)
                If entry.Value Then _items.Add(New Folder(Context, entry.Key))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Folder) Implements IEnumerable(Of Folder).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class FileCreationInformation
        Public Property ContentStream As Stream
        Public Property Overwrite As Boolean
        Public Property Url As String
    End Class

    Public Class FileCollection
        Inherits ClientObject

        Private ReadOnly _parent As Folder

        Friend Sub New(context As ClientContext, parent As Folder)
            MyBase.New(context)
            _parent = parent
        End Sub

        ''' <summary>Uploads the content at ExecuteQuery; without Overwrite an existing file is refused.</summary>
        Public Function Add(parameters As FileCreationInformation) As File
            Dim created As New File(Context, _parent.ServerRelativeUrl & "/" & parameters.Url)
            Dim content As New MemoryStream()
            parameters.ContentStream.CopyTo(content)
            Dim headers As New Dictionary(Of String, String)
            If Not parameters.Overwrite Then headers("If-None-Match") = "*"
            Context.Queue(Sub() Context.Send("PUT", created.Url, content.ToArray(), headers))
            Return created
        End Function
    End Class

    Public Class File
        Inherits ClientObject

        Friend ReadOnly Url As String

        Public ReadOnly Property Exists As Boolean
        Public ReadOnly Property ListItemAllFields As ListItem

        Friend Sub New(context As ClientContext, url As String)
            MyBase.New(context)
            Me.Url = context.ServerPath(url)
            ListItemAllFields = New ListItem(context, Me)
        End Sub

        Friend Overrides Sub Fetch()
            Try
                _Exists = Not Context.List(Url, 0).First().Value
            Catch ex As ServerException When ex.ServerErrorTypeName = "System.IO.FileNotFoundException"
                _Exists = False
            End Try
        End Sub

        Public Sub MoveTo(newUrl As String, flags As MoveOperations)
            Dim target As String = Context.ServerPath(newUrl)
            Dim destination As New Uri(Context.SiteUri, String.Join("/", target.Split("/"c).Select(Function(s) Uri.EscapeDataString(s))))
            Dim headers As New Dictionary(Of String, String) From {
                {"Destination", destination.AbsoluteUri},
                {"Overwrite", If(flags = MoveOperations.Overwrite, "T", "F")}
            }
            Context.Queue(Sub() Context.Send("MOVE", Url, Nothing, headers))
        End Sub

        Public Sub DeleteObject()
            Context.Queue(Sub() Context.Send("DELETE", Url))
        End Sub
    End Class

    ''' <summary>The fields of a file's list item: FileRef (its URL), FileLeafRef (its name), FileDirRef (its folder).</summary>
    Public Class ListItem
        Inherits ClientObject

        Private ReadOnly _file As File

        Friend Sub New(context As ClientContext, file As File)
            MyBase.New(context)
            _file = file
        End Sub

        Default Public ReadOnly Property Item(fieldName As String) As Object
            Get
                ' These three fields are worked out from the URL without any Load, and every other
                ' field name gives Nothing; in CSOM the indexer throws until the item's fields are
                ' loaded and then gives the item's stored values.
                Select Case fieldName
                    Case "FileRef" : Return _file.Url
                    Case "FileLeafRef" : Return _file.Url.Substring(_file.Url.LastIndexOf("/"c) + 1)
                    Case "FileDirRef" : Return _file.Url.Substring(0, _file.Url.LastIndexOf("/"c))
                    Case Else : Return Nothing
                End Select
            End Get
        End Property

        Friend Overrides Sub Fetch()
            If Context.List(_file.Url, 0).First().Value Then Throw New ServerException("File Not Found: " & _file.Url, "System.IO.FileNotFoundException")
        End Sub
    End Class
End Namespace
