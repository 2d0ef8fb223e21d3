Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain
    ' Opens the connection named CAS in Web.config and fills a DataTable; the values are bound as @p0, @p1, ...
    Friend Class DataAccess
        Friend Shared Function GetDataTable(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using cmd As New NpgsqlCommand(Sql, con)
                    For i As Integer = 0 To Values.Length - 1
                        cmd.Parameters.AddWithValue("p" & i, If(Values(i), DBNull.Value))
                    Next
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function
    End Class
End Namespace
