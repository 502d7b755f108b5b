''' <summary>
''' Holds a client ID, a token and a user name as three independent string properties. Nothing here
''' checks, fetches or refreshes the token, so whatever is set is returned unchanged.
''' </summary>
Public Class Office365_OAuth2_Object
    Private _clientID As String
    Private _token As String
    Private _username As String

    Public Property clientID() As String
        Get
            Return _clientID
        End Get
        Set(ByVal value As String)
            _clientID = value
        End Set
    End Property
    Public Property token() As String
        Get
            Return _token
        End Get
        Set(ByVal value As String)
            _token = value
        End Set
    End Property
    Public Property username() As String
        Get
            Return _username
        End Get
        Set(ByVal value As String)
            _username = value
        End Set
    End Property
End Class
