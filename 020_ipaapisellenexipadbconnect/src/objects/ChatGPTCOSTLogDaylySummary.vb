' Carries one account's cost summary for a queried date, with an optional year/month filter, the
' account's name and mail, the total cost as a number and as text, the user names involved and a
' license key. Every property simply stores and returns its backing field, so callers fill it in
' any order and nothing is checked.
Namespace objects
    Public Class ChatGPTCOSTLogDaylySummary

        ''' <summary>
        ''' Starts as Date.MinValue until set.
        ''' </summary>
        Private _QueryDate As Date
        ''' <summary>
        ''' FilteredYear and FilteredMonth default to 0, and nothing ties them to QueryDate or
        ''' checks that the month lies in 1 to 12.
        ''' </summary>
        Private _FilteredYear As Integer
        Private _FilteredMonth As Integer
        Private _AccountName As String
        Private _AccountMail As String
        Private _TotalCost As Double
        ''' <summary>
        ''' Kept apart from TotalCost: setting either one leaves the other unchanged, so a caller
        ''' that updates the number must also update this text.
        ''' </summary>
        Private _TotalCostString As String
        ''' <summary>
        ''' Created empty up front, so the getter returns a usable list until the setter is given
        ''' Nothing. The getter hands out this same instance, so callers can add names in place
        ''' without calling the setter.
        ''' </summary>
        Private _userList As New List(Of String)
        Private _licensekey As String


        Public Property QueryDate As Date
            Get
                Return _QueryDate
            End Get
            Set(value As Date)
                _QueryDate = value
            End Set
        End Property

        Public Property FilteredYear As Integer
            Get
                Return _FilteredYear
            End Get
            Set(value As Integer)
                _FilteredYear = value
            End Set
        End Property

        Public Property FilteredMonth As Integer
            Get
                Return _FilteredMonth
            End Get
            Set(value As Integer)
                _FilteredMonth = value
            End Set
        End Property

        Public Property AccountName As String
            Get
                Return _AccountName
            End Get
            Set(value As String)
                _AccountName = value
            End Set
        End Property

        Public Property AccountMail As String
            Get
                Return _AccountMail
            End Get
            Set(value As String)
                _AccountMail = value
            End Set
        End Property

        Public Property TotalCost As Double
            Get
                Return _TotalCost
            End Get
            Set(value As Double)
                _TotalCost = value
            End Set
        End Property

        Public Property TotalCostString As String
            Get
                Return _TotalCostString
            End Get
            Set(value As String)
                _TotalCostString = value
            End Set
        End Property

        Public Property userList As List(Of String)
            Get
                Return _userList
            End Get
            Set(value As List(Of String))
                _userList = value
            End Set
        End Property

        Public Property licensekey As String
            Get
                Return _licensekey
            End Get
            Set(value As String)
                _licensekey = value
            End Set
        End Property

    End Class

End Namespace
