Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL
        ''' <summary>The hospital's settings; empty ones when the table has no row.</summary>
        Public Function GetHospitalSettings() As Core.HospitalSettingsDto
            Dim settings As New Core.HospitalSettingsDto
            ' Only the first row is read, so any further rows in HospitalSettings are ignored.
            Dim dt As DataTable = GetDataTable("SELECT MeldCreatinine, MeldBilirubin, MeldINR, MeldSodium, DefaultUnitOfTemp FROM HospitalSettings")
            If dt.Rows.Count > 0 Then
                ' ToString turns a NULL column into an empty string, so to callers a null setting
                ' looks the same as a table with no row.
                settings.MeldCreatinine = dt.Rows(0)("MeldCreatinine").ToString()
                settings.MeldBilirubin = dt.Rows(0)("MeldBilirubin").ToString()
                settings.MeldINR = dt.Rows(0)("MeldINR").ToString()
                settings.MeldSodium = dt.Rows(0)("MeldSodium").ToString()
                settings.DefaultUnitOfTemp = dt.Rows(0)("DefaultUnitOfTemp").ToString()
            End If
            Return settings
        End Function
    End Class
End Namespace
