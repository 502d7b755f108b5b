Namespace SELVOLIO_Konfigurationstool
''' <summary>
''' Hauptklasse der JSON-Konfigurationsdatei für die SQL-Konfiguration.
''' </summary>
Public Class SqlKonfigurationRoot
    Public Property SqlServer As SqlServerKonfiguration
    Public Property Datenbanken As SqlDatenbankenKonfiguration
End Class

''' <summary>
''' Klasse zur Definition der SQL-Server-Konfiguration.
''' </summary>
Public Class SqlServerKonfiguration
    Public Property Server As String
    Public Property Port As Integer
    Public Property Benutzer As String
    Public Property Passwort As String
    Public Property ConnectionTimeoutSekunden As Integer
    Public Property Encrypt As Boolean
    Public Property TrustServerCertificate As Boolean
End Class

''' <summary>
''' Klasse zur Definition der zu verwendenden Datenbanken.
''' </summary>
Public Class SqlDatenbankenKonfiguration
    <Newtonsoft.Json.JsonProperty("ELOKAMM")>
    Public Property raEloakte As String
    <Newtonsoft.Json.JsonProperty("RAKALENDER")>
    Public Property raKalender As String
    Public Property SELVOLIO As String
End Class
End Namespace
