
Namespace Cylaza.Mediware.CAS.SqlDataLayer
    ''' <summary>
    ''' Data access for the hospital database named by the connection string "IndentDb".
    ''' Values are passed as parameters @p0, @p1, ... in the order given.
    ''' </summary>
    Public Class SqlHelper
        Public Shared Function ExecuteDataTable(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("IndentDb").ConnectionString)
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
