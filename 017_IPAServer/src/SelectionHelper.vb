' Builds a Newtonsoft-serialisable selection payload. The SelectionRoot constructor wraps an
' entity name, a type and any number of ids into a nested Selection whose properties serialise
' under camel-case names.
Imports System.Collections.Generic
Imports Newtonsoft.Json

Public Class SelectionRoot
    <JsonProperty("selection")>
    Public Property Selection As Selection

    ''' <summary>
    ''' New SelectionRoot("a", "t", "1", "2") serialises as
    ''' {"selection":{"entityName":"a","type":"t","ids":["1","2"]}}. With no ids, Ids becomes an
    ''' empty list.
    ''' </summary>
    Public Sub New(name As String, type As String, ParamArray ids() As String)
        Me.Selection = New Selection() With {
            .EntityName = name,
            .Type = type,
            .Ids = ids.ToList()
    }
    End Sub


End Class

Public Class Selection
    <JsonProperty("entityName")>
    Public Property EntityName As String

    <JsonProperty("type")>
    Public Property Type As String

    <JsonProperty("ids")>
    Public Property Ids As List(Of String)
End Class
