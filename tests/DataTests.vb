
''' <summary>What the data layer returns that the charts rest on.</summary>
Public Class DataTests
    <Fact>
    Public Sub LatestAdmissionFirstAndAgeToday()
        ' A birth date on the 1st of a month, 30 years and 2 months back, makes the expected age
        ' 30 years, 2 months and today's day minus one days; on 15/12/2026 that is 1/10/1996 and
        ' 14 days.
        Dim dob As Date = New Date(Date.Today.Year - 30, Date.Today.Month, 1).AddMonths(-2)
        FillDatabase(PageTests.Patient.Replace("'1970-03-14 00:00:00'", "'" & dob.ToString("yyyy-MM-dd") & " 00:00:00'"))
        ' IP2 was admitted on 10/12 and IP1 on 2/11, so IP2 comes first.
        Assert.Equal("IP2", New InPatientBLL().GetPatientAdmissonsList("P1").Rows(0)("IP_NO"))
        Dim info As DataRow = New InPatientBLL().GetInPatientInfo("IP2").Rows(0)
        Assert.Equal({30, 2, Date.Today.Day - 1}, {info("YearAge"), info("MonthAge"), info("DayAge")})
        Assert.Equal(New Date(2026, 12, 10, 9, 30, 0), info("AdmitDate"))
    End Sub

    <Fact>
    Public Sub LatestResultOfEachListedTest()
        FillDatabase(PageTests.Patient &
            "INSERT INTO LabResult VALUES ('P1', 'CREAT', 2.4, 'mg/dL', '2026-11-03 08:00:00');" &
            "INSERT INTO LabResult VALUES ('P1', 'CREAT', 1.6, 'mg/dL', '2026-12-11 08:00:00');" &
            "INSERT INTO LabResult VALUES ('P1', 'INR', 1.3, NULL, '2026-12-12 07:30:00');" &
            "INSERT INTO LabResult VALUES ('P1', 'ALB', 2.0, 'g/dL', '2026-12-12 07:30:00');" &
            "INSERT INTO LabResult VALUES ('P2', 'INR', 3.1, NULL, '2026-12-13 07:30:00');")
        ' TBIL has no result, so it gives no row. ALB is not listed and P2's INR belongs to
        ' another patient, which leaves the CREAT of 11/12 (1.6) and the INR.
        Dim dt As DataTable = New LabResultBLL().GetMELDScoreResult("P1", "CREAT','TBIL','INR", "")
        Assert.Equal({"CREAT 1.6", "INR 1.3"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("tsc_pdcodesub") & " " & r("tsn_result")).OrderBy(Function(s) s))
        Assert.IsType(Of Date)(dt.Rows(0)("BMD_COLL"))
    End Sub

    <Fact>
    Public Sub LatestReadingsWithZeroForAReadingNotTaken()
        FillDatabase(PageTests.Patient & "INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, SBP) VALUES ('IP2', '2026-12-12 08:00:00', 37.0, 118);")
        ' Asking for 2 gives the new 12/12 reading and the later fixture reading, 14:00 on 10/12.
        ' Pulse was not recorded and reads 0, and 37.0 C gives 98.6 F.
        Dim dt As DataTable = New IPVitalSignsBLL().GetDataForNursingStationVitals("IP2", 2, "")
        Assert.Equal(2, dt.Rows.Count)
        Dim latest As DataRow = dt.Rows(0)
        Assert.Equal(New Date(2026, 12, 12, 8, 0, 0), latest("VTD_DATE"))
        Assert.Equal({37.0, 98.6, 0.0, 118.0, 38.0}, {latest("Temperature"), latest("FarenHeat"), latest("Pulse"), latest("SBP"), latest("TEMP_PANIC_MAX")})
        Assert.Equal(New Date(2026, 12, 10, 14, 0, 0), dt.Rows(1)("VTD_DATE"))
    End Sub
End Class
