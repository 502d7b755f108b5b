Namespace objects
''' <summary>
''' Letzter Anmelde-Zeitpunkt eines Benutzers
''' </summary>
Public Class OfflineUser_Object
    ''' <summary>
    ''' ID des Benutzers
    ''' </summary>
    Public Property ID As Integer
    ''' <summary>
    ''' Zeitpunkt der letzten Anmeldung
    ''' </summary>
    Public Property LastSeen As Date
End Class
''' <summary>
''' Objects
''' </summary>
Public Class ViewObject_Object
    ''' <summary>
    ''' Object-ID (eindeutig)
    ''' </summary>
    Public Property ID As Integer
    ''' <summary>
    ''' Bild-ID, Art der Bilder und Icons über die API abfragbar
    ''' </summary>
    Public Property ImageID As Integer
    ''' <summary>
    ''' Bezeichnung des View-Objects
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' Kennzeichen ob das Objekts in einer Collaboration liegen und diese ID steht (-1) wenn nicht und somit 0 (False) als Returnwert in der DB entspricht
    ''' </summary>
    Public Property IsInRoom As Integer
    ''' <summary>
    ''' Liste der Dokumentenklassen, die in diesem View nicht angezeigt werden sollen
    ''' </summary>
    Public Property FilteredDoctypeIDs As List(Of Integer)
End Class
''' <summary>
''' Informationen des View-Datasets
''' </summary>
Public Class ViewDataset_Object
    ''' <summary>
    ''' ID des View-Datasets
    ''' </summary>
    Public Property ID As Integer
    ''' <summary>
    ''' Bezeichnung des View-Datasets
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' Kennzeichen ob das Objekts in einer Collaboration liegen und diese ID steht (-1) wenn nicht und somit 0 (False) als Returnwert in der DB entspricht
    ''' </summary>
    Public Property IsInRoom As Integer
    ''' <summary>
    ''' ID des ViewObjects
    ''' </summary>
    Public Property ViewObjectID As Integer
    ''' <summary>
    ''' ID des zugeordneten Primary-Datasets
    ''' </summary>
    Public Property PrimaryDatasetID As Integer
End Class
''' <summary>
''' Einstellungen für Suchfilter. Muss immer als komplette Klasse übergeben werden
''' </summary>
Public Class SearchFilter_Obj
    ''' <summary>
    ''' Ist der Suchfilter aktiviert? (0 = nein, 1 = ja)
    ''' </summary>
    Public Property Enabled As String
    ''' <summary>
    ''' Zu suchende Zeichenkette
    ''' </summary>
    Public Property SearchString As String
    ''' <summary>
    ''' Art der Suche
    ''' </summary>
    Public Enum TypeOfSearch
        ''' <summary>
        ''' Values are fixed explicitly, so reordering the members keeps the numbers stored or
        ''' passed for each kind of search. A SearchType left unset defaults to 0, ExactText,
        ''' because a new enum property starts at zero.
        ''' </summary>
        ExactText = 0
        ''' <summary>
        ''' The text modes 0 to 3 use the same names and numbers as in
        ''' MetadataSearchFilter_Obj.TypeOfSearch. The two nested enums are still distinct types, so
        ''' converting between them needs a cast.
        ''' </summary>
        Contains = 1
        StartsWith = 2
        EndsWith = 3
    End Enum
    ''' <summary>
    ''' Art der Suche
    ''' </summary>
    Public Property SearchType As TypeOfSearch
End Class
''' <summary>
''' Einstellungen für Suchfilter Datum. Muss immer als komplette Klasse übergeben werden
''' </summary>
Public Class SearchFilterCreateDate_Obj
    ''' <summary>
    ''' Ist der Suchfilter aktiviert? (0 = nein, 1 = ja)
    ''' </summary>
    Public Property Enabled As String
    ''' <summary>
    ''' zu suchendes Datum
    ''' </summary>
    Public Property SearchString As Date

    ''' <summary>
    ''' Art der Suche
    ''' </summary>
    Public Enum TypeOfSearch
        ''' <summary>
        ''' The values are again explicit, and an unset SearchType means ExactDate (0). Because this
        ''' TypeOfSearch is nested, it is a separate type from the text filter's, even though both
        ''' use the numbers 0 to 2.
        ''' </summary>
        ExactDate = 0
        Before = 1
        After = 2
    End Enum
    ''' <summary>
    ''' Suchtyp
    ''' </summary>
    Public Property SearchType As TypeOfSearch
End Class
''' <summary>
''' Einstellungen für Suchfilter. Muss immer als komplette Klasse übergeben werden
''' </summary>
Public Class MetadataSearchFilter_Obj
    ''' <summary>
    ''' Genaue Zeichenfolge des Metadaten-Namen oder leer für alle Felder 
    ''' </summary>
    Public Property ExactMetadataName As String
    ''' <summary>
    ''' Zu suchende Zeichenkette
    ''' </summary>
    Public Property SearchString As String

    ''' <summary>
    ''' Art der Suche
    ''' </summary>
    Public Enum TypeOfSearch
        ''' <summary>
        ''' One numbering covers the text, greater/less-than and date modes, so SearchType alone
        ''' decides how SearchString is treated. An unset value defaults to ExactText (0).
        ''' </summary>
        ExactText = 0
        Contains = 1
        StartsWith = 2
        EndsWith = 3
        ''' <summary>
        ''' SearchString stays a String for these modes too, because this class has no separate
        ''' numeric or date field.
        ''' </summary>
        GreaterThan = 4
        LessThan = 5
        ExactDate = 6
        ''' <summary>
        ''' ExactDate, Before and After share their names with SearchFilterCreateDate_Obj values 0,
        ''' 1 and 2 but are 6 higher here. For example, Before is 1 there and 7 here, so a plain
        ''' cast between the enums would not keep the name.
        ''' </summary>
        Before = 7
        After = 8
    End Enum
    ''' <summary>
    ''' Art der Suche
    ''' </summary>
    Public Property SearchType As TypeOfSearch
End Class
End Namespace
