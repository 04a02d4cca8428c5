' Stand-in for the business-object framework's data access, which is not to be had: runs a business
' object's command on PostgreSQL, standing in for SQL Server, through Npgsql.
Imports System.Data.Common
Imports Npgsql

Namespace MicroFour.StrataFrame.DataFactory

    Public Module DataSource

        ''' <summary>
        ''' The server, as an Npgsql connection string: SAMPLE_CONNECTION_STRING, else this machine.
        ''' </summary>
        Private ReadOnly Property Server As String = If(Environment.GetEnvironmentVariable("SAMPLE_CONNECTION_STRING"), "Host=localhost;Username=postgres;Password=postgres")

        ''' <summary>
        ''' An open connection to the database, with the schema first on its search path.
        ''' </summary>
        Public Function Connect(ByVal Database As String, ByVal Schema As String) As NpgsqlConnection
            Dim connection As New NpgsqlConnection(New NpgsqlConnectionStringBuilder(Server) With {.Database = Database, .SearchPath = Schema}.ConnectionString)
            connection.Open()
            Return connection
        End Function

        ''' <summary>
        ''' Runs the command's SQL text and parameters as they are and replaces the table's rows with
        ''' the result, matching columns by name.
        ''' </summary>
        Public Sub Fill(ByVal Table As DataTable, ByVal Database As String, ByVal Schema As String, ByVal Command As DbCommand)
            Using connection As NpgsqlConnection = Connect(Database, Schema), query As New NpgsqlCommand(Command.CommandText, connection)
                For Each parameter As DbParameter In Command.Parameters
                    query.Parameters.AddWithValue(parameter.ParameterName, parameter.Value)
                Next
                Using reader As NpgsqlDataReader = query.ExecuteReader()
                    Table.Clear()
                    While reader.Read()
                        Dim row As DataRow = Table.NewRow()
                        For i As Integer = 0 To reader.FieldCount - 1
                            row(reader.GetName(i)) = reader.GetValue(i)
                        Next
                        Table.Rows.Add(row)
                    End While
                End Using
                Table.AcceptChanges()
            End Using
        End Sub

    End Module

End Namespace
