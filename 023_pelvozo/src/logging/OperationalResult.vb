Namespace logging

    ''' <summary>Outcome of an operation: success and error flags, messages and the result values.</summary>
    Public Class OperationalResult(Of T)
        Public Property Success As Boolean
        Public Property HasError As Boolean
        Public Property HasException As Boolean
        Public Property Finished As Boolean
        Public Property Exception As Exception
        Public Property ExceptionMessage As String
        Public Property ResultMessage As String
        Public Property ResultMessages As New List(Of String)
        Public Property ResultList As New List(Of String)
        Public Property ResultObjectList As New List(Of Object)
        Public Property Result As T
        ''' <summary>The result's message: ResultMessage, or ExceptionMessage where no ResultMessage was set.</summary>
        Public ReadOnly Property Message As String
            Get
                Return If(String.IsNullOrEmpty(ResultMessage), ExceptionMessage, ResultMessage)
            End Get
        End Property
    End Class

End Namespace
