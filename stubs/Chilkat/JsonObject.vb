' Stand-in for Chilkat.JsonObject (not served), handing on to Newtonsoft.Json.
' Member names are taken as plain names (a name may hold dots, as "@microsoft.graph.conflictBehavior").
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Chilkat
    Public Class JsonObject
        Private _root As New JObject()

        Public Property EmitCompact As Boolean = True
        Public Property LastErrorText As String = String.Empty

        Public Function Load(json As String) As Boolean
            Try
                _root = JObject.Parse(json)
                LastErrorText = String.Empty
                Return True
            Catch ex As Exception
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        Public Function Emit() As String
            Return _root.ToString(If(EmitCompact, Formatting.None, Formatting.Indented))
        End Function

        Public Function HasMember(name As String) As Boolean
            Return _root.Property(name) IsNot Nothing
        End Function

        Public Function IntOf(name As String) As Integer
            Dim token As JToken = _root(name)
            If token Is Nothing OrElse token.Type = JTokenType.Null Then Return 0
            Dim value As Integer
            If Integer.TryParse(token.ToString(), value) Then Return value
            Return 0
        End Function

        Public Function StringOf(name As String) As String
            Dim token As JToken = _root(name)
            If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
            Return token.ToString()
        End Function

        ''' <summary>Adds a string member at the end.</summary>
        Public Function AppendString(name As String, value As String) As Boolean
            If HasMember(name) Then Return False
            _root.Add(name, value)
            Return True
        End Function

        ''' <summary>Sets a string member, adding it where it does not exist.</summary>
        Public Function UpdateString(name As String, value As String) As Boolean
            _root(name) = value
            Return True
        End Function

        ''' <summary>Sets a member to a new empty object.</summary>
        Public Function UpdateNewObject(name As String) As Boolean
            _root(name) = New JObject()
            Return True
        End Function
    End Class
End Namespace
