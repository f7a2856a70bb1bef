Imports System.Data.SqlClient

Namespace Global.Lorvidor.Concept.Database

    ''' <summary>
    ''' Reaches the Concept database, whose connection string it holds.
    ''' </summary>
    Public Class SqlHandler
        Public ReadOnly Property ConnectionString As String

        Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>
        ''' Runs the command on its own (open) connection and returns its rows.
        ''' </summary>
        Public Function FillDataTable(command As SqlCommand) As DataTable
            Dim table As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>
        ''' Concept keeps each firm's tables under the prefix A&lt;firm&gt;_: a non-empty azi puts that firm's
        ''' prefix in place of the template prefix and separator; an empty azi leaves names as written.
        ''' </summary>
        Friend Shared Function ForFirm(sql As String, azi As String, templatePrefix As String, separator As String) As String
            Return If(String.IsNullOrEmpty(azi), sql, sql.Replace(templatePrefix & separator, "A" & azi & separator))
        End Function
    End Class

    ''' <summary>
    ''' A parameterized query. Its SQL names firm 01's tables (A01_...); it runs on the connection given or,
    ''' without one, on a connection of its own to the handler's database.
    ''' </summary>
    Public Class Query
        Private ReadOnly _handler As SqlHandler
        Private ReadOnly _connection As SqlConnection

        Public ReadOnly Property Sql As New StringBuilder()
        Public ReadOnly Property Parameters As New Dictionary(Of String, Object)

        Sub New(handler As SqlHandler, Optional connection As SqlConnection = Nothing)
            _handler = handler
            _connection = connection
        End Sub

        Public Function Execute(azi As String) As DataTable
            Return Run(azi, Function(command) _handler.FillDataTable(command))
        End Function

        Public Function ExecuteScalar(azi As String) As Object
            Return Run(azi, Function(command) command.ExecuteScalar())
        End Function

        Friend Function ExecuteNonQuery(azi As String) As Integer
            Return Run(azi, Function(command) command.ExecuteNonQuery())
        End Function

        Private Function Run(Of T)(azi As String, action As Func(Of SqlCommand, T)) As T
            Dim connection As SqlConnection = If(_connection, New SqlConnection(_handler.ConnectionString))
            Try
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If
                Using command As New SqlCommand(SqlHandler.ForFirm(Sql.ToString(), azi, "A01", "_"), connection)
                    For Each parameter In Parameters
                        command.Parameters.AddWithValue(parameter.Key, If(parameter.Value, DBNull.Value))
                    Next
                    Return action(command)
                End Using
            Finally
                If _connection Is Nothing Then
                    connection.Dispose()
                End If
            End Try
        End Function
    End Class

End Namespace
