Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Reads the hospital database named by the connection string "HospitalDB" of web.config.</summary>
    Public Class DataAccess
        ''' <summary>Fills a DataTable from the SQL, whose @p0, @p1 ... take the values in their order.</summary>
        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("HospitalDB").ConnectionString)
                Using cmd As New NpgsqlCommand(sql, con)
                    For i As Integer = 0 To values.Length - 1
                        cmd.Parameters.AddWithValue("p" & i, values(i))
                    Next
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>" WHERE " and the filter, or nothing where the filter is empty.</summary>
        Public Shared Function Where(ByVal filter As String) As String
            Return If(filter.Trim.Length > 0, " WHERE " & filter, "")
        End Function
    End Class
End Namespace
