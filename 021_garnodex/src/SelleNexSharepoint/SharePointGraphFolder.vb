' Plain data holder for a SharePoint folder's id, name, web URL, parent path and server-relative
' URL.
Namespace ITSComSharepoint
Public Class SharePointGraphFolder

    Public Property Id As String

    Public Property Name As String

    Public Property WebUrl As String

    Public Property ParentPath As String
    Public Property ServerRelativeUrl As String

End Class
End Namespace
