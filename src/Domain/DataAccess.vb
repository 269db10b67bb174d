Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>Runs the BLL classes' queries on the database that the connection string "TPR" names.</summary>
    Friend Module DataAccess
        ''' <summary>The rows of a query whose values are the parameters @p0, @p1, ... in order.</summary>
        Friend Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New SqliteConnection(ConfigurationManager.ConnectionStrings("TPR").ConnectionString), cmd As New SqliteCommand(sql, con), adapter As New SqliteDataAdapter(cmd)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>The SQL with " AND " and the further condition when one is given.</summary>
        Friend Function WithFilter(ByVal sql As String, ByVal filter As String) As String
            If filter <> "" Then
                Return sql & " AND " & filter
            End If
            Return sql
        End Function
    End Module
End Namespace
