''' <summary>
''' Stores a zone's number, name, three Boolean flags, a rectangle and the string values for its
''' selected and not-selected states, with no logic of its own.
''' </summary>
Friend Class ZoneDefinition

    Public Property ZoneNumber As Integer
    Public Property ZoneName As String
    Public Property isSquare As Boolean
    Public Property isOval As Boolean
    Public Property isNumber As Boolean
    Public Property Rects As System.Drawing.Rectangle
    Public Property ValueIfSelected As String
    Public Property ValueIfNOTSelected As String

End Class
