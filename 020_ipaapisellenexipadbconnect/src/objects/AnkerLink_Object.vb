' Holds one link record as three plain values: its own integer ID, the Anker string and the ID of
' a linked view dataset, with no validation or derived values.
Namespace objects
    Public Class AnkerLink_Object
        Private _AnkerLinkID As Integer
        Private _Anker As String
        ''' <summary>
        ''' Defaults to 0 when never set, so this class alone cannot tell a zero ID from a missing
        ''' link.
        ''' </summary>
        Private _linked_viewdatasetID As Integer

        Public Property AnkerLinkID As Integer
            Get
                Return _AnkerLinkID
            End Get
            Set(value As Integer)
                _AnkerLinkID = value
            End Set
        End Property

        Public Property Anker As String
            Get
                Return _Anker
            End Get
            Set(value As String)
                _Anker = value
            End Set
        End Property

        Public Property linked_viewdatasetID As Integer
            Get
                Return _linked_viewdatasetID
            End Get
            Set(value As Integer)
                _linked_viewdatasetID = value
            End Set
        End Property
    End Class
End Namespace
