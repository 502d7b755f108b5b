' Holds SQL configuration data, meaning one server's connection settings plus a string-to-string
' map named Datenbanken. These classes carry values only and contain no logic.
Imports System.Collections.Generic

Public Class Datenbankobjekte

    Public Class SqlKonfiguration
        Public Property SqlServer As SqlServerConfig
        Public Property Datenbanken As Dictionary(Of String, String)
    End Class

    Public Class SqlServerConfig
        Public Property Server As String
        Public Property Port As Integer
        Public Property Benutzer As String
        Public Property Passwort As String
        Public Property ConnectionTimeoutSekunden As Integer
        Public Property Encrypt As Boolean
        Public Property TrustServerCertificate As Boolean
    End Class

End Class
