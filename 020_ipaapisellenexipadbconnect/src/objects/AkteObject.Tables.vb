' Column and table names the case-file (Akten) queries of IPA_API.28 are built from (NameOf(...Member.X), ..._Table).
' The columns are AkteObject's members; the tables are those IPA_API.vb clears for an account (akten) and its access lists.
Namespace objects
    Partial Public Class AkteObject
        Public Const _Table As String = "akten"
        Public Enum Member
            ID
            OwnerID
            Name
            Kommentar
            IsInRoom
            Access
            ParentID
        End Enum
    End Class

    Public Class AkteObjectUser
        Public Const _Table As String = "akten_users"
        Public Enum Member
            ObjectID
            UserID
            AccountID
        End Enum
    End Class

    Public Class AkteObjectAccount
        Public Const _Table As String = "akten_accounts"
        Public Enum Member
            ObjectID
            AccountID
        End Enum
    End Class

    Public Enum PrimaryKeys
        User
    End Enum

End Namespace
