Namespace Cylaza.Mediware.CAS.Domain
    Public Class InPatientBLL
        ''' <summary>The patient's admissions, latest first.</summary>
        Public Function GetPatientAdmissonsList(ByVal ptNo As String) As DataTable
            Return GetDataTable("SELECT IP_NO, PT_NO, AdmitDate, BedNo FROM InPatient WHERE PT_NO = @p0 ORDER BY AdmitDate DESC", ptNo)
        End Function

        ''' <summary>The admission with its patient, and the patient's age today in YearAge, MonthAge and DayAge.</summary>
        Public Function GetInPatientInfo(ByVal ipNo As String) As DataTable
            ' The inner join leaves out an admission whose patient row is missing, so such an ipNo
            ' gives no row.
            Dim dt As DataTable = GetDataTable("SELECT i.IP_NO, i.PT_NO, p.PatientName, p.Sex, p.PTD_DOB, p.address1, p.address2, p.address3, i.AdmitDate, i.BedNo " &
                                               "FROM InPatient i JOIN Patient p ON p.PT_NO = i.PT_NO WHERE i.IP_NO = @p0", ipNo)
            ' The age columns stay DBNull for a patient with no date of birth.
            dt.Columns.Add("YearAge", GetType(Integer))
            dt.Columns.Add("MonthAge", GetType(Integer))
            dt.Columns.Add("DayAge", GetType(Integer))
            For Each dr As DataRow In dt.Rows
                If Not IsDBNull(dr("PTD_DOB")) Then
                    Dim dob As Date = CDate(dr("PTD_DOB")).Date
                    ' DateDiff counts month boundaries crossed, which is one too many when today's
                    ' day of month is before the birth day, and the check below takes that month
                    ' back. For a birth on 1990-05-20 seen on 2024-03-10, 406 becomes 405, giving
                    ' 33 years, 9 months and 19 days counted from 2024-02-20.
                    Dim months As Integer = CInt(DateDiff(DateInterval.Month, dob, Date.Today))
                    If dob.AddMonths(months) > Date.Today Then
                        months -= 1
                    End If
                    dr("YearAge") = months \ 12
                    dr("MonthAge") = months Mod 12
                    dr("DayAge") = (Date.Today - dob.AddMonths(months)).Days
                End If
            Next
            Return dt
        End Function
    End Class
End Namespace
