Imports System.Data.SqlClient

Namespace Global.Lorvidor.Concept.Database.SqlBuilder

    ''' <summary>
    ''' One statement on a table, built from its columns and their values, which go as parameters. A
    ''' non-empty azi puts that firm's prefix in place of the template prefix and separator in the table's name.
    ''' </summary>
    Public MustInherit Class Statement
        Private ReadOnly _handler As SqlHandler
        Private ReadOnly _connection As SqlConnection

        Protected ReadOnly Property Table As String
        Public ReadOnly Property Columns As New Dictionary(Of String, Object)

        Protected Sub New(table As String, handler As SqlHandler, connection As SqlConnection, azi As String, templatePrefix As String, separator As String)
            Me.Table = SqlHandler.ForFirm(table, azi, templatePrefix, separator)
            _handler = handler
            _connection = connection
        End Sub

        ''' <summary>
        ''' Runs the SQL with the columns' values as @column parameters and returns the rows changed.
        ''' </summary>
        Protected Function Run(sql As String, Optional extraParameters As Dictionary(Of String, Object) = Nothing) As Integer
            Dim q As New Query(_handler, _connection)
            q.Sql.Append(sql)
            For Each parameter In Columns.Concat(If(extraParameters, New Dictionary(Of String, Object)))
                q.Parameters.Add(parameter.Key, parameter.Value)
            Next
            Return q.ExecuteNonQuery("")
        End Function
    End Class

    Public Class Insert
        Inherits Statement

        Sub New(table As String, handler As SqlHandler, connection As SqlConnection, azi As String, templatePrefix As String, separator As String)
            MyBase.New(table, handler, connection, azi, templatePrefix, separator)
        End Sub

        Public Function Execute() As Integer
            Return Run($"INSERT INTO {Table} ({String.Join(", ", Columns.Keys)}) VALUES ({String.Join(", ", Columns.Keys.Select(Function(column) "@" & column))})")
        End Function
    End Class

    Public Class Update
        Inherits Statement

        Sub New(table As String, handler As SqlHandler, connection As SqlConnection, azi As String, templatePrefix As String, separator As String)
            MyBase.New(table, handler, connection, azi, templatePrefix, separator)
        End Sub

        ''' <summary>
        ''' Sets the columns on the rows that whereFormat selects; each {n} in it becomes a parameter with values(n).
        ''' </summary>
        Public Function Execute(whereFormat As String, ParamArray values() As Object) As Integer
            Dim whereParameters As New Dictionary(Of String, Object)
            For index As Integer = 0 To values.Length - 1
                whereParameters.Add("WHERE" & index, values(index))
            Next
            Dim where As String = String.Format(whereFormat, whereParameters.Keys.Select(Function(name) CObj("@" & name)).ToArray())
            Return Run($"UPDATE {Table} SET {String.Join(", ", Columns.Keys.Select(Function(column) $"{column} = @{column}"))} {where}", whereParameters)
        End Function
    End Class

End Namespace
