Imports System.Dynamic
Namespace objects
Public Class DocTextObject
    Property ID As Integer
    Property DocID As Integer
    ''' <summary>
    ''' Both string properties stay Nothing until something assigns them.
    ''' </summary>
    Property text As String
    Property headertext As String
End Class
Public Class C2PDF_Konfig
    ''' <summary>
    ''' Integer properties default to zero when never set.
    ''' </summary>
    Property ID As Integer
    Property AccID As Integer
    Property UeberwachterOrdner As String
End Class
End Namespace
