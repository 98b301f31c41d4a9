Imports System.Configuration
Imports System.Data
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Database functions of the EMR pages, on the connection string named EMR.
    ''' </summary>
    Public Class ClassDbFunctions

        ''' <summary>
        ''' Runs a query whose values are bound, in order, to @p0, @p1, ...; Nothing and
        ''' Date.MinValue are bound as NULL.
        ''' </summary>
        Public Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
                Using adapter As New NpgsqlDataAdapter(sql, connection)
                    For i As Integer = 0 To values.Length - 1
                        Dim isNull As Boolean = values(i) Is Nothing OrElse Date.MinValue.Equals(values(i))
                        adapter.SelectCommand.Parameters.AddWithValue("p" & i, If(isNull, DBNull.Value, values(i)))
                    Next
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function

        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            Return New GenFunction().GetDateString(value, format)
        End Function
    End Class
End Namespace
