''' <summary>The page as the site processes it: the printable chart, the session, and the view's pieces.</summary>
Public Class PageTests
    ''' <summary>
    ''' Shared fixture for the chart tests: one hospital, patient P1 with admissions IP1 and IP2,
    ''' and IP2's readings at 10:00 and 14:00 on 10/12. The second reading has temperature 38.6 and
    ''' pulse 126, which are flagged red.
    ''' </summary>
    Friend Const Patient As String = "INSERT INTO Hospital VALUES ('City General Hospital', '14 Harbour Road', NULL, 'Kochi', NULL, '0484 2345678', 'info@citygeneral.example');" &
        "INSERT INTO Patient VALUES ('P1', 'JOHN MATHEW', 'M', '1970-03-14 00:00:00', '22 Park Street', 'Ernakulam', 'Kerala', 'South');" &
        "INSERT INTO InPatient VALUES ('IP1', 'P1', '2026-11-02 10:15:00', 'W1-03');" &
        "INSERT INTO InPatient VALUES ('IP2', 'P1', '2026-12-10 09:30:00', 'W2-14');" &
        "INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration) VALUES ('IP2', '2026-12-10 10:00:00', 37.2, 88, 18);" &
        "INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration) VALUES ('IP2', '2026-12-10 14:00:00', 38.6, 126, 22);"

    <Fact>
    Public Sub PrintableChartShowsHospitalPatientAndChartOfTheAdmission()
        ' Puts markup into address1 and sets address3 to NULL; the page shows the markup
        ' HTML-encoded.
        FillDatabase(Patient.Replace("'22 Park Street'", "'22 <b>Park</b> Street'").Replace("'Kerala'", "NULL"))
        Dim html As String = ProcessPage("CallFrom=PR&IpNo=IP2&PT_NO=P1&AdmitDate=10/12/2026")
        Assert.Contains("City General Hospital", html)
        Assert.Contains("<strong>22 &lt;b&gt;Park&lt;/b&gt; Street</strong>", html)
        Assert.Contains("<strong>Ernakulam</strong>", html)
        Assert.Contains("14 Harbour Road, Kochi<br/>Phone : 0484 2345678, Email : info@citygeneral.example", html)
        ' The patient name is shown in title case, and the birth date is written day first.
        Assert.Contains("<strong>John Mathew</strong>", html)
        Assert.Contains("<strong>14/03/1970</strong>", html)
        Assert.Contains("<strong>W2-14</strong>", html)
        Assert.Contains("<category Label='10/12/2026 02:00:00 PM'/>", html)
        Assert.Contains("<set value='126' />", html)
        ' The printable PR view ticks the vital boxes, ChkTemp and ChkFHS among them.
        Assert.Contains("$('#ChkTemp').prop('checked', 'checked');", html)
        Assert.Contains("$('#ChkFHS').prop('checked', 'checked');", html)
    End Sub

    <Fact>
    Public Sub RequestWithoutUserGoesToSignInAndPostbackSetsChanged()
        FillDatabase(Patient)
        Dim output As New StringWriter()
        ' No user name is put in the session, so the page sends the request to sign-in, with its
        ' raw URL encoded as ReturnUrl.
        Dim context As HttpContext = NewContext("CallFrom=PR&PT_NO=P1", output, Nothing)
        Try
            Call New ASP.emr_tprchart_aspx().ProcessRequest(context)
        Catch ex As ThreadAbortException
            Thread.ResetAbort()
        End Try
        Assert.Equal(302, context.Response.StatusCode)
        Assert.Equal("/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode("/EMR/TPRChart.aspx?CallFrom=PR&PT_NO=P1"), context.Response.RedirectLocation)

        ' A __EVENTTARGET field makes ASP.NET treat the request as a postback, which the page
        ' marks by setting hdnChanged to 1.
        Dim html As String = ProcessPage("CallFrom=PNOTES&pt_No=P1&__EVENTTARGET=")
        Assert.Contains("id=""hdnChanged"" type=""hidden"" value=""1""", html)
    End Sub

    <Fact>
    Public Sub ViewCarriesItsPiecesWhereTheyBelong()
        FillDatabase(Patient)
        ' Graph=1 makes the script call TprChartGraph, and the query's CallFrom, Title and IpNo
        ' are written into the head's inline script.
        Dim html As String = ProcessPage("CallFrom=PNOTES&pt_No=P1&IpNo=IP2&AdmitDate=10/12/2026&Title=Notes&Graph=1")
        Dim head As String = html.Substring(0, html.IndexOf("</head>"))
        Assert.Contains("<script src=""../Scripts/fusioncharts.charts.js""", head)
        Assert.Contains("$('#TxtFromDate, #TxttoDate').datetimepicker({ timepicker: false, format: 'd/m/Y'", head)
        ' The two script blocks differ in line endings, CRLF in one and LF in the other, and these
        ' assertions match them exactly.
        Assert.Contains("if ('PNOTES' == ""PNOTES"") {" & vbCrLf & "                $(""#DivTPRTitle"").html('Notes');", head)
        Assert.Contains("if ('PNOTES' == ""PNOTES"") {" & vbLf & "                $('#TblTpr').show();", head)
        Assert.Contains("var sMethod = ('1' != '') ? 'TprChartGraph' : 'TprChart';", head)
        Assert.Contains("paramData.IpNO = 'IP2';", head)
        Assert.Contains("paramData.CallFrom = 'PNOTES';" & vbLf & "            $.ajax({", head)
        Assert.Matches("if \(\$\.trim\(\$\(this\)\.val\(\)\) == ''\) bEmpty = true;", head)
        ' From DivMELDDet on, the form must hold an empty details div, then DivVitals with the
        ' boxes up to ChkRBS and the hdnMeld field, then the date row whose BtnShow calls
        ' ShowChart. Any hidden-field block must come just before the form's end.
        Dim form As String = html.Substring(html.IndexOf("<div id=""DivMELDDet"""))
        Assert.Matches("^<div id=""DivMELDDet""[^>]*>\s*</div>\s*<div id=""DivVitals""(.|\n)*id=""ChkRBS""(.|\n)*<input name=""hdnMeld""", form)
        Assert.Matches("id=""TxttoDate""[^>]*/>\s*</td>\s*<td>\s*<input type=""button"" id=""BtnShow""[^>]*onclick=""return ShowChart\(\);""(.|\n)*</table>\s*</div>\s*(<div class=""aspNetHidden"">(.|\n)*)?</form>", form)
    End Sub
End Class
