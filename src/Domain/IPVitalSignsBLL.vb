Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPVitalSignsBLL
        ''' <summary>The admission's latest readings, at most count, with FarenHeat and the panic limits; a reading not taken is 0.</summary>
        Public Function GetDataForNursingStationVitals(ByVal ipNo As String, ByVal count As Integer, ByVal filter As String) As DataTable
            Return GetDataTable(WithFilter("SELECT v.VTD_DATE, v.Temperature, CASE WHEN v.Temperature = 0 THEN 0.0 ELSE ROUND(v.Temperature * 9 / 5 + 32, 1) END AS FarenHeat, " &
                                           "v.Pulse, v.Respiration, v.SBP, v.DBP, v.SPO2, v.PCO2, v.ETCO2, v.HCO3, v.CVP, v.PH, v.FHS, v.RBS, l.* " &
                                           "FROM IPVitalSigns v CROSS JOIN VitalPanicLimits l WHERE v.IP_NO = @p0", filter) &
                                " ORDER BY v.VTD_DATE DESC LIMIT @p1", ipNo, count)
        End Function
    End Class
End Namespace
