Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL
        ''' <summary>The patients that match the SQL condition handed in.</summary>
        Public Function GetPatientList(ByVal filter As String) As DataTable
            Return GetDataTable("SELECT PT_NO, PatientName, Sex, PTD_DOB, address1, address2, address3, REGION FROM Patient WHERE " & filter)
        End Function
    End Class
End Namespace
