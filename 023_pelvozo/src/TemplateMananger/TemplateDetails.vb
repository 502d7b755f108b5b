' Plain data holders for a template and a document type with no logic of their own; the collection
' properties start out empty rather than Nothing.
Namespace TemplateMananger

    Public Class TemplateDetails
        Public Property TemplateID As String
        Public Property TemplateName As String
        Public Property Anker1 As String
        Public Property Anker2 As String
        Public Property Doctype As String
        Public Property TemplateFile As String
        Public Property StaticValues As String
        Public Property ImageCoordinates As String
        Public Property HeaderText As String
        Public Property MetaDefinitions As New Dictionary(Of String, String)
    End Class

    Public Class DoctypeDetails
        Public Property DoctypeName As String
        ''' <summary>
        ''' Metadaten and Metatypen are separate lists, so nothing here keeps them the same length.
        ''' </summary>
        Public Property Metadaten As New List(Of String)
        Public Property Metatypen As New List(Of String)
    End Class

End Namespace
