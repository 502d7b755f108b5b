' Describes one debitor for payment use: an identifier, name and display name, bank details (IBAN,
' BIC, bank name), a postal address split into parts, and defaults for service level, batch
' booking and execution mode, plus an active flag. Properties only store values as given, so a new
' instance starts with the field defaults below and every other text value is Nothing.
Namespace objects
    Public Class DebitorInfo
        ''' <summary>
        ''' Kept as text rather than a number, so the ID is stored and returned exactly as given.
        ''' </summary>
        Private _DebitorId As String
        Private _Name As String
        Private _Iban As String
        Private _Bic As String
        ''' <summary>
        ''' A new instance already carries "SEPA" here; the setter accepts any string, including
        ''' Nothing, with no check.
        ''' </summary>
        Private _PaymentServiceLevel As String = "SEPA"
        ''' <summary>
        ''' Stored independently of Name; it is never built from Name or any other field.
        ''' </summary>
        Private _DisplayName As String
        ''' <summary>
        ''' None of the address parts below is required or checked, and they are never joined here.
        ''' </summary>
        Private _CountryCode As String
        Private _Street As String
        Private _HouseNumber As String
        Private _PostalCode As String
        Private _City As String
        ''' <summary>
        ''' Starts as True, so a debitor defaults to batch booking unless a caller sets False.
        ''' </summary>
        Private _DefaultBatchBooking As Boolean = True
        ''' <summary>
        ''' Has no default, unlike the two settings above, so it stays Nothing until assigned.
        ''' </summary>
        Private _DefaultExecutionMode As String
        Private _BankName As String
        ''' <summary>
        ''' Starts as True, so every new instance counts as active until set otherwise.
        ''' </summary>
        Private _IsActive As Boolean = True

        Public Property DebitorId As String
            Get
                Return _DebitorId
            End Get
            Set(value As String)
                _DebitorId = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' Stored exactly as given, with no trimming, format check or checksum, so any validation
        ''' has to happen before the value is set.
        ''' </summary>
        Public Property Iban As String
            Get
                Return _Iban
            End Get
            Set(value As String)
                _Iban = value
            End Set
        End Property

        ''' <summary>
        ''' Like Iban, taken as is, and never checked against the IBAN or bank name.
        ''' </summary>
        Public Property Bic As String
            Get
                Return _Bic
            End Get
            Set(value As String)
                _Bic = value
            End Set
        End Property

        Public Property PaymentServiceLevel As String
            Get
                Return _PaymentServiceLevel
            End Get
            Set(value As String)
                _PaymentServiceLevel = value
            End Set
        End Property

        Public Property DisplayName As String
            Get
                Return _DisplayName
            End Get
            Set(value As String)
                _DisplayName = value
            End Set
        End Property

        Public Property CountryCode As String
            Get
                Return _CountryCode
            End Get
            Set(value As String)
                _CountryCode = value
            End Set
        End Property

        Public Property Street As String
            Get
                Return _Street
            End Get
            Set(value As String)
                _Street = value
            End Set
        End Property

        Public Property HouseNumber As String
            Get
                Return _HouseNumber
            End Get
            Set(value As String)
                _HouseNumber = value
            End Set
        End Property

        Public Property PostalCode As String
            Get
                Return _PostalCode
            End Get
            Set(value As String)
                _PostalCode = value
            End Set
        End Property

        Public Property City As String
            Get
                Return _City
            End Get
            Set(value As String)
                _City = value
            End Set
        End Property

        Public Property DefaultBatchBooking As Boolean
            Get
                Return _DefaultBatchBooking
            End Get
            Set(value As Boolean)
                _DefaultBatchBooking = value
            End Set
        End Property

        Public Property DefaultExecutionMode As String
            Get
                Return _DefaultExecutionMode
            End Get
            Set(value As String)
                _DefaultExecutionMode = value
            End Set
        End Property

        Public Property BankName As String
            Get
                Return _BankName
            End Get
            Set(value As String)
                _BankName = value
            End Set
        End Property

        Public Property IsActive As Boolean
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
            End Set
        End Property
    End Class
End Namespace
