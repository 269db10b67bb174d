Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalBLL
        ''' <summary>The hospital's row: its name, address lines, phone and e-mail.</summary>
        Public Function RetrieveAsDt() As DataTable
            Return GetDataTable("SELECT HospitalName, HospitalAddress1, HospitalAddress2, HospitalAddress3, HospitalAddress4, HospitalPhone, HospitalEmail FROM Hospital")
        End Function
    End Class
End Namespace
