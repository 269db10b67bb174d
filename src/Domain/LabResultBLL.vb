Namespace Cylaza.Mediware.CAS.Domain
    Public Class LabResultBLL
        ''' <summary>The patient's latest result of each lab test code listed as a','b','c, with the further condition when one is given.</summary>
        Public Function GetMELDScoreResult(ByVal ptNo As String, ByVal codes As String, ByVal filter As String) As DataTable
            Dim values As New List(Of Object) From {ptNo}
            Dim names As New List(Of String)
            For Each code As String In Split(codes, "','")
                names.Add("@p" & values.Count)
                values.Add(code)
            Next
            Return GetDataTable(WithFilter("SELECT r.BMD_COLL, r.tsc_pdcodesub, r.tsn_result, r.Tsc_units FROM LabResult r " &
                                           "WHERE r.PT_NO = @p0 AND r.tsc_pdcodesub IN (" & String.Join(", ", names) & ") " &
                                           "AND r.BMD_COLL = (SELECT MAX(l.BMD_COLL) FROM LabResult l WHERE l.PT_NO = r.PT_NO AND l.tsc_pdcodesub = r.tsc_pdcodesub)", filter), values.ToArray())
        End Function
    End Class
End Namespace
