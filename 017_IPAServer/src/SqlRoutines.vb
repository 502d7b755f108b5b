' Runs the data exchanger's query over a new MySqlConnector connection opened for each call. It
' sends the query text as given and collects column 0 of each row as a string in an
' OperationalResult. Errors do not throw: Success is False, HasException is set, the exception
' message is kept, and the list holds any rows read before the failure.
Imports MySqlConnector

Namespace SqlRoutines
    ''' <summary>Runs a query of the data exchanger (placeholder "PH_adding") against a MySQL/MariaDB database.</summary>
    Friend NotInheritable Class SqlRoutines
        ''' <summary>The first column of every row the query returns, as text.</summary>
        Public Shared Function ExecuteQuery(connectionString As String, query As String) As pelvozo.logging.OperationalResult(Of List(Of String))
            Dim r As New pelvozo.logging.OperationalResult(Of List(Of String))
            r.Result = New List(Of String)
            Try
                Using con As New MySqlConnection(connectionString)
                    con.Open()
                    Using cmd As New MySqlCommand(query, con)
                        Using reader = cmd.ExecuteReader()
                            While reader.Read()
                                ' DBNull becomes an empty string, so every row adds exactly one
                                ' non-null entry.
                                r.Result.Add(If(reader.IsDBNull(0), "", Convert.ToString(reader.GetValue(0))))
                            End While
                        End Using
                    End Using
                End Using
                r.Success = True
            Catch ex As Exception
                r.Success = False
                r.HasException = True
                r.ExceptionMessage = ex.Message
            End Try
            Return r
        End Function
    End Class
End Namespace
