''' <summary>The page methods TprChart and TprChartGraph, called with paramData as the page's script sends it.</summary>
Public Class ChartTests
    ''' <summary>
    ''' Adds two readings to the fixture's two IP2 readings on 10/12: a later IP2 reading on 12/12,
    ''' and an IP1 reading that no IP2 chart may show.
    ''' </summary>
    Private Const Readings As String = PageTests.Patient &
        "INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration) VALUES ('IP2', '2026-12-12 08:00:00', 36.8, 78, 16);" &
        "INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration) VALUES ('IP1', '2026-11-02 12:00:00', 37.0, 82, 17);"

    ''' <summary>
    ''' Builds paramData as the page script sends it: each vital flag is the text True or False,
    ''' IpNO is always IP2, and the dates are day-first text.
    ''' </summary>
    Private Shared Function NewParamData(ByVal callFrom As String, ByVal fromDate As String, ByVal toDate As String, ByVal ParamArray chosen() As String) As Dictionary(Of String, String)
        Dim paramData As New Dictionary(Of String, String)
        For Each vital As String In {"Temp", "Pulse", "Resp", "SBP", "DBP", "Spo2", "PCO2", "ETCO2", "HCO2", "CVP", "Ph", "FHS", "RBS"}
            paramData(vital) = chosen.Contains(vital).ToString()
        Next
        paramData("IpNO") = "IP2"
        paramData("FromDate") = fromDate
        paramData("ToDate") = toDate
        paramData("CallFrom") = callFrom
        ' Makes HttpContext.Current a signed-in request, which the page methods need; a test that
        ' wants no user must replace the context after calling this.
        NewContext("", New StringWriter())
        Return paramData
    End Function

    <Fact>
    Public Sub ChartOfChosenVitalsBetweenDatesWithRedFlags()
        FillDatabase(Readings)
        ' The range takes in both 10/12 readings and leaves out 12/12. The answer splits on | into
        ' the chart XML and the table HTML, with labels written as dd/MM/yyyy hh:mm:ss tt.
        Dim parts() As String = EMR_TPRChart.TprChart(NewParamData("PNOTES", "10/12/2026", "11/12/2026", "Temp", "Pulse")).Split("|"c)
        Assert.Equal(2, parts.Length)
        Assert.Contains("<categories><category Label='10/12/2026 10:00:00 AM'/><category Label='10/12/2026 02:00:00 PM'/></categories>", parts(0))
        Assert.Contains("<dataset seriesName='Temperature(C)' color='66FF33'><set value='37.2' /> <set value='38.6' /> </dataset>", parts(0))
        Assert.Contains("<dataset seriesName='Pulse(/min)' color='CC0000'><set value='88' /> <set value='126' /> </dataset></chart>", parts(0))
        Assert.DoesNotContain("Respiration", parts(0))
        Assert.Contains("<th colspan='3'>10/12/2026 02:00:00 PM</th>", parts(1))
        ' 38.6 and 126 are past the schema's panic limits, so the table shows them in red.
        Assert.Contains("<td><b style='color:red;'>38.6</b> <sup>o</sup>C</td>", parts(1))
        Assert.Contains("<td><b style='color:red;'>126</b> (/min)</td>", parts(1))
        Assert.DoesNotContain("10:00:00 AM", parts(1))

        ' A range with no readings answers an empty string rather than an empty chart.
        Assert.Equal("", EMR_TPRChart.TprChart(NewParamData("PNOTES", "01/12/2026", "05/12/2026", "Temp")))
        ' PR with no dates charts every IP2 reading and answers the chart alone, with no | and no
        ' table.
        Dim all As String = EMR_TPRChart.TprChart(NewParamData("PR", "", "", "Temp"))
        Assert.Contains("<category Label='12/12/2026 08:00:00 AM'/>", all)
        Assert.DoesNotContain("|", all)

        Dim paramData As Dictionary(Of String, String) = NewParamData("PNOTES", "10/12/2026", "11/12/2026", "Temp")
        ' Replaces the signed-in context made by NewParamData with one that has no user. The
        ' redirect then aborts the thread, and the catch resets the abort so the test can go on.
        Dim context As HttpContext = NewContext("", New StringWriter(), Nothing)
        Try
            EMR_TPRChart.TprChart(paramData)
        Catch ex As ThreadAbortException
            Thread.ResetAbort()
        End Try
        Assert.Equal(302, context.Response.StatusCode)

        ' Switches the unit to F with limits in F, and adds a 4 PM reading that has no
        ' temperature.
        FillDatabase(Readings & "UPDATE HospitalSettings SET DefaultUnitOfTemp = 'F'; UPDATE VitalPanicLimits SET TEMP_PANIC_MIN = 95, TEMP_PANIC_MAX = 100.4;" &
                     "INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Pulse) VALUES ('IP2', '2026-12-10 16:00:00', 90);")
        parts = EMR_TPRChart.TprChart(NewParamData("PNOTES", "10/12/2026", "11/12/2026", "Temp")).Split("|"c)
        ' 37.2 and 38.6 C become 98.96 and 101.48 F, shown as 99 and 101.5; the reading with no
        ' temperature gives an empty set value.
        Assert.Contains("<dataset seriesName='Temperature(F)' color='66FF33'><set value='99' /> <set value='101.5' /> <set value='' /> </dataset>", parts(0))
        Assert.DoesNotContain("04:00:00 PM", parts(1))
    End Sub

    <Fact>
    Public Sub HourlyGraphFromFourAmWithScalesAndRedFlags()
        FillDatabase(Readings)
        Dim parts() As String = EMR_TPRChart.TprChartGraph(NewParamData("PNOTES", "10/12/2026", "10/12/2026", "Temp", "Pulse", "Resp")).Split("|"c)
        Assert.StartsWith("<graph ", parts(0))
        ' For a single day the grid starts at 4 AM and has 24 hourly categories, with their labels
        ' hidden.
        Assert.Matches("^<graph [^>]*><categories><category showLabel='0' Label='04 [aA][mM]'", parts(0))
        Assert.Equal(24, Text.RegularExpressions.Regex.Matches(parts(0), "<category showLabel='0'").Count)
        ' Temperature is plotted on its own scale with the reading as its display value, one step
        ' per 0.1 C: 37.2 gives 122 here, and 36.5 and 36.8 give 115 and 118 below.
        Assert.Contains("<set displayvalue='37.2' showvalue='1' value='122' anchorRadius='3' anchorBorderThickness='2' />", parts(0))
        Assert.Contains("<set showvalue='1' displayvalue='88' value='58' anchorRadius='3' anchorBorderThickness='2' />", parts(0))
        Assert.Contains("<line displayvalue='TEMP' startvalue='210'", parts(0))
        Assert.EndsWith("</styles></graph>", parts(0))
        Assert.Contains("<td><b style='color:red;'>126</b> (/min)</td>", parts(1))

        ' A reading before 4 AM and days apart are on the grid, the temperature in F placed on the scale in C.
        FillDatabase(Readings & "UPDATE HospitalSettings SET DefaultUnitOfTemp = 'F';" &
                     "INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse) VALUES ('IP2', '2026-12-10 02:30:00', 36.5, 70);")
        Dim graph As String = EMR_TPRChart.TprChartGraph(NewParamData("PNOTES", "10/12/2026", "12/12/2026", "Temp"))
        ' With the range running to 12/12 and a reading at 02:30, before 4 AM, the grid has 96
        ' hourly slots.
        Assert.Equal(96, Text.RegularExpressions.Regex.Matches(graph, "<category showLabel='0'").Count)
        Assert.Contains("<set displayvalue='97.7' showvalue='1' value='115' ", graph)
        Assert.Contains("<set displayvalue='98.2' showvalue='1' value='118' ", graph)
    End Sub

    <Fact>
    Public Sub GraphFailureIsLoggedAndAnswersEmpty()
        FillDatabase(Readings)
        Dim log As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TPRChart.test.log")
        If File.Exists(log) Then File.Delete(log)
        ' No vital is chosen, and the Temp key is then removed, so the page method's lookup of it
        ' fails.
        Dim paramData As Dictionary(Of String, String) = NewParamData("PNOTES", "10/12/2026", "10/12/2026")
        paramData.Remove("Temp")
        ' The failure is caught: the answer is empty, and the log file gets the method name and
        ' the exception text.
        Assert.Equal("", EMR_TPRChart.TprChartGraph(paramData))
        Assert.Contains("Method : TprChartGraph , Exception: The given key", File.ReadAllText(log))
    End Sub
End Class
