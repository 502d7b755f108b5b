' DocumentPair holds a DocObject and its DocTextObject together, each created empty.
Imports ipa_api.sellenex.ipadbconnect.objects

Friend Class DocumentPair
    Public Property docObject As New DocObject
    Public Property docObjectText As New DocTextObject

End Class
