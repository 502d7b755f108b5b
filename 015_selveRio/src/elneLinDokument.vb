''' <summary>
''' Only auto-implemented properties with no validation, so the String properties stay Nothing until
''' assigned.
''' </summary>
Public Class elneLinDokument
    Public Property uuid As String
    Public Property pointer As String
    Public Property Version As String
    ''' <summary>
    ''' The deletion flag is held as text rather than Boolean.
    ''' </summary>
    Public Property deleted As String
    Public Property md5hash As String
    Public Property creation_date As String
    Public Property tags As String
    Public Property volltext As String
    Public Property Pfad As String
    ''' <summary>
    ''' These Integer properties default to 0, so an unset value looks the same as a real zero.
    ''' </summary>
    Public Property Raum As Integer
    Public Property doctype As Integer
    Public Property box As Integer
    Public Property status As Integer
End Class
