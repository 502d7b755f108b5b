''' <summary>
''' Every member is an auto-implemented String property with no default or validation, so each stays
''' Nothing until assigned, and an unset slot differs from an empty string.
''' </summary>
Public Class ChangeableVariablesInExchangeVariables
    ''' <summary>
    ''' Seven fixed barcode slots; a barcode beyond the seventh has no slot of its own here.
    ''' </summary>
    Public Property barcode1 As String
    Public Property barcode2 As String
    Public Property barcode3 As String
    Public Property barcode4 As String
    Public Property barcode5 As String
    Public Property barcode6 As String
    Public Property barcode7 As String

    Public Property TheFilename As String
    Public Property TheFilepath As String
    ''' <summary>
    ''' Page counts and counters are held as text, so arithmetic needs parsing first, and Nothing or
    ''' non-numeric text fails a strict conversion such as Integer.Parse.
    ''' </summary>
    Public Property pagesInPDF As String
    Public Property folderCounter As String
    Public Property mainCounter As String
    Public Property totalpageCounter As String
    Public Property LoggedInUser As String

    ''' <summary>
    ''' Fifteen independent metadata slots; nothing in the class ties a slot number to a field
    ''' meaning.
    ''' </summary>
    Public Property Meta1 As String
    Public Property Meta2 As String
    Public Property Meta3 As String
    Public Property Meta4 As String
    Public Property Meta5 As String
    Public Property Meta6 As String
    Public Property Meta7 As String
    Public Property Meta8 As String
    Public Property Meta9 As String
    Public Property Meta10 As String
    Public Property Meta11 As String
    Public Property Meta12 As String
    Public Property Meta13 As String
    Public Property Meta14 As String
    Public Property Meta15 As String

    Public Property LDAProot As String
    Public Property TextExtract1 As String
    Public Property TextExtract2 As String
    Public Property TextExtract3 As String
    Public Property TextExtract4 As String
    Public Property TextExtract5 As String
    Public Property TextExtract6 As String
    Public Property TextExtract7 As String

    Public Property Org_Filename As String
    Public Property EMailOriginalSender As String
    Public Property EMailOriginalReceiver As String
    Public Property EMailOriginalSubject As String

    ''' <summary>
    ''' Seven zone slots kept separate from the TextExtract slots above.
    ''' </summary>
    Public Property TextExtractZone1 As String
    Public Property TextExtractZone2 As String
    Public Property TextExtractZone3 As String
    Public Property TextExtractZone4 As String
    Public Property TextExtractZone5 As String
    Public Property TextExtractZone6 As String
    Public Property TextExtractZone7 As String

    Public Property TMVar1 As String
    Public Property TMVar2 As String
    Public Property TMVar3 As String
    Public Property TMVar4 As String
    Public Property TMVar5 As String
    Public Property TMVar6 As String
    Public Property TMVar7 As String
    Public Property TMName As String
    Public Property TMAnker1 As String
    Public Property TMAnker2 As String

    Public Property DataMatrixBarcodeOnLastPage As String
    ''' <summary>
    ''' One String holds every barcode, so whatever joins several values into it must be matched by
    ''' whatever reads it; the class imposes no format.
    ''' </summary>
    Public Property AllBarcodesInDocument As String
    Public Property Org_Filepath As String

End Class
