Namespace objects
''' <summary>
''' Loginfo Object of the database function call-log
''' </summary>
Public Class Log_Object
    ''' <summary>
    ''' Zeitstempel des Logeintrags
    ''' </summary>
    Public Property timestamp As Date
    ''' <summary>
    ''' Loginformationen, wird nur serverseitig im Klartext gesetzt, client sieht nur "encrypt"
    ''' </summary>
    Public Property loginfo As String
    ''' <summary>
    ''' MariadB Information für Logging
    ''' </summary>
    Public Property mariaDBver As String
End Class
End Namespace
