' Request bodies of the OpenAI test in Form1.47 (ExtractPdfAndAsk), serialized by Json.NET:
' {"model", "messages", "max_tokens"} or {"model", "messages", "temperature"}, messages of {"role", "content"},
' content parts of {"type", "text"}.
Friend Class ChatRequest(Of TModel, TMessages, TMaxTokens)
    ''' <summary>
    ''' The JSON names come from these property names, and the type parameters set each value's
    ''' type, for example String, a ChatEntry array and Integer.
    ''' </summary>
    Public Sub New(model As TModel, messages As TMessages, max_tokens As TMaxTokens)
        Me.model = model
        Me.messages = messages
        Me.max_tokens = max_tokens
    End Sub
    ''' <summary>
    ''' Read-only properties are set only in the constructor, so a body cannot change once it is
    ''' built.
    ''' </summary>
    Public ReadOnly Property model As TModel
    Public ReadOnly Property messages As TMessages
    Public ReadOnly Property max_tokens As TMaxTokens
End Class

''' <summary>
''' Same shape as ChatRequest but with temperature in place of max_tokens, so each body carries one
''' or the other.
''' </summary>
Friend Class ChatTemperatureRequest(Of TModel, TMessages, TTemperature)
    Public Sub New(model As TModel, messages As TMessages, temperature As TTemperature)
        Me.model = model
        Me.messages = messages
        Me.temperature = temperature
    End Sub
    Public ReadOnly Property model As TModel
    Public ReadOnly Property messages As TMessages
    Public ReadOnly Property temperature As TTemperature
End Class

Friend Class ChatEntry(Of TRole, TContent)
    ''' <summary>
    ''' TContent lets content be a plain string or a list of NameValue parts.
    ''' </summary>
    Public Sub New(role As TRole, content As TContent)
        Me.role = role
        Me.content = content
    End Sub
    Public ReadOnly Property role As TRole
    Public ReadOnly Property content As TContent
End Class

Friend Class NameValue(Of TType, TText)
    Public Sub New(type As TType, text As TText)
        Me.type = type
        Me.text = text
    End Sub
    Public ReadOnly Property type As TType
    Public ReadOnly Property text As TText
End Class
