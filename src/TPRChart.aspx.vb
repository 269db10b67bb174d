Imports System.Web
Imports System.Web.UI

Public Class EMR_TPRChart
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Receives the printable header that Load_HospitalDet builds: hospital logo, name and address,
    ''' a title bar and the patient table. It is filled only when CallFrom is "PR"; every other
    ''' caller leaves it as the markup defines it.
    ''' </summary>
    Protected WithEvents divDetails As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Page_Load writes "1" here on every postback and never on the first load, so the value
    ''' distinguishes a page that has posted back from a fresh one.
    ''' </summary>
    Protected WithEvents hdnChanged As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Receives the div-plus-script markup returned by GetChart on the first "PR" load; no other
    ''' path in this class writes to it.
    ''' </summary>
    Protected WithEvents divChart As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAlert As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Shows the rounded MELD score computed in GetMELDScore; it is written only when creatinine,
    ''' bilirubin and INR all have non-zero values.
    ''' </summary>
    Protected WithEvents lblMeld As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DivMeld As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Shows the rounded MELD-Na score, written only when sodium is also available on top of the
    ''' three MELD inputs.
    ''' </summary>
    Protected WithEvents lblMeldNA As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DivMeldNA As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Receives the HTML list of the individual lab values behind the score, each with its age in
    ''' days; filled only when the panel is shown.
    ''' </summary>
    Protected WithEvents DivMELDDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Set to 1 when the MELD detail panel is shown and to 0 when the score boxes are hidden.
    ''' </summary>
    Protected WithEvents hdnMeld As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the default start of the date range in dd/MM/yyyy, the same pattern the two chart
    ''' builders use when they parse FromDate and ToDate.
    ''' </summary>
    Protected WithEvents TxtFromDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents TxttoDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Typed access to the request's profile: Context.Profile is cast to DefaultProfile, and the
    ''' cast throws InvalidCastException if the profile object is of another type.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Returns the current HttpApplication cast to the site's global_asax class, so members defined
    ''' there can be reached with their own types.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Runs on every request after a session check. On the first load it fills the date range (the
    ''' AdmitDate request value up to today), builds the print header, and then branches on
    ''' CallFrom: "PR" ticks the series checkboxes and renders the full chart server-side through
    ''' TprChart and GetChart, while "PNOTES" only computes the MELD panels. Any other CallFrom
    ''' value leaves divChart empty. Postbacks rebuild nothing and only mark hdnChanged.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim _GenFun As New GenFunction
        Dim dctTemp As New Dictionary(Of String, String)
        ' The session check runs before both the first-load and the postback branches, so no page
        ' content is built for a request that fails it.
        _GenFun.CheckSession()
        If Not Page.IsPostBack() Then
            ' The AdmitDate request value is copied as text without validation; TprChart later
            ' parses it with the dd/MM/yyyy pattern.
            TxtFromDate.Value = Request("AdmitDate")
            ' Today's date in dd/MM/yyyy, so the default range ends today; the chart builders add
            ' one day to ToDate to include all of today's readings.
            TxttoDate.Value = _GenFun.GetDateString(Date.Now.Date, "dd/MM/yyyy")
            ' Does nothing unless CallFrom is "PR", so the header appears only in that view.
            Load_HospitalDet()
            If Request("CallFrom") = "PR" Then
                ' Ticks the series checkboxes once the DOM is ready so the client controls agree
                ' with the series switched on in dctTemp below. RunScript adds the document-ready
                ' wrapper because the second argument is True.
                RunScript("$('#ChkTemp').prop('checked', 'checked');$('#ChkPulse').prop('checked', 'checked');$('#Chkresp').prop('checked', 'checked');$('#ChkSBP').prop('checked', 'checked');$('#ChkDBP').prop('checked', 'checked');", True)
                RunScript("$('#ChkSpo2').prop('checked', 'checked');$('#ChkPCO2').prop('checked', 'checked');$('#ChkETCO2').prop('checked', 'checked');$('#ChkHCO2').prop('checked', 'checked');$('#ChkCVP').prop('checked', 'checked');$('#ChkPh').prop('checked', 'checked');$('#ChkFHS').prop('checked', 'checked');", True)
                ' The dictionary holds strings, so True is stored as the text "True"; the chart
                ' builders compare each flag with True, and VB's conversion makes the text "True"
                ' match. Every flag key must be present, because the builders index the dictionary
                ' directly and a missing key throws KeyNotFoundException.
                dctTemp("Temp") = True
                dctTemp("Pulse") = True
                dctTemp("Resp") = True
                dctTemp("SBP") = True
                dctTemp("DBP") = True
                dctTemp("Spo2") = True
                dctTemp("PCO2") = True
                dctTemp("ETCO2") = True
                dctTemp("HCO2") = True
                dctTemp("CVP") = True
                dctTemp("Ph") = True
                dctTemp("FHS") = True
                dctTemp("RBS") = True
                ' The key is spelled "IpNO" because the builders read paramData("IpNO") and this
                ' dictionary uses the default case-sensitive comparer. The value itself comes from
                ' the IpNo request value.
                dctTemp("IpNO") = Request("IpNo")
                dctTemp("FromDate") = TxtFromDate.Value
                dctTemp("ToDate") = TxttoDate.Value
                ' With CallFrom "PR" both builders skip the date filter and never append the alert
                ' table. FromDate and ToDate are carried along, but they do not narrow the rows.
                dctTemp("CallFrom") = Request("CallFrom")
                ' TprChart produces one category per reading rather than the hourly grid of
                ' TprChartGraph. The div id combines a timestamp with a random number, which makes
                ' the chart id GetChart derives from it differ from any chart rendered earlier.
                divChart.InnerHtml = GetChart("MSLine", "100%", "470px", "divChart" & Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), TprChart(dctTemp))
            End If
            If Request("CallFrom") = "PNOTES" Then
                ' The MELD scores come from lab results keyed on the pt_No request value and are
                ' written into lblMeld, lblMeldNA and DivMELDDet; no chart is built on this path.
                GetMELDScore()
            End If
        Else
            ' A postback rebuilds neither the header, the chart nor the MELD panels; controls keep
            ' what view state and the posted form restore.
            hdnChanged.Value = "1"
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty div with the given id, followed by an inline script that draws a
    ''' FusionCharts chart into it. The chart id is "ChartId_flash" plus the div id, so running the
    ''' markup again with the same div id replaces the earlier chart rather than adding a second
    ''' one. sXml is placed unescaped inside a double-quoted JavaScript string, so it must contain
    ''' no double quotes or line breaks. Both chart builders write every XML attribute with single
    ''' quotes and build their XML with Append only, which keeps it valid there.
    ''' </summary>
    Private Function GetChart(ByVal sChartType As String, ByVal sWidth As String, ByVal sHeight As String, ByVal sDivId As String, ByVal sXml As String) As String
        Dim js_code As String = ""
        ' The div is emitted before the script so it already exists in the DOM when render looks
        ' it up by id.
        js_code = "<div id='" & sDivId & "' class='clstpr'></div>" + _
        "<script type='text/javascript' >" + _
         "function GenerateChart() {"
        ' Selects the JavaScript renderer instead of Flash for every chart created after this
        ' call.
        js_code += "FusionCharts.setCurrentRenderer('javascript');"
        ' Disposes any chart still registered under this id before a new one is created with the
        ' same id.
        js_code += "if (FusionCharts('ChartId_flash" + sDivId & "')) FusionCharts('ChartId_flash" + sDivId & "').dispose();"
        js_code += "var chart = new FusionCharts('" & sChartType & "', 'ChartId_flash" + sDivId & "', '" + sWidth & "', '" + sHeight & "', '0', '1');"
        js_code += "chart.setXMLData( """ + sXml & """ );"
        js_code += "chart.render('" & sDivId & "');"
        ' The function is invoked as soon as the script block is parsed, so the FusionCharts
        ' library must already be loaded on the page at that point.
        js_code += "};GenerateChart();</script>"
        Return js_code
    End Function

    ''' <summary>
    ''' Registers a script block with the ScriptManager, which emits it on both full page loads and
    ''' partial postbacks. With addScriptTag True, the code is wrapped in a jQuery document-ready
    ''' handler so it runs after the elements it touches exist. The final True in the registration
    ''' call is what adds the script tags; the parameter only controls the ready wrapper.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ' RegisterClientScriptBlock ignores a second block with the same type and key. The key
        ' therefore mixes the current second with the next Rnd value, so the several calls
        ' Page_Load and GetMELDScore make within one request each get their own block.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' For CallFrom "PR" only, builds the printable header: hospital logo, name and one-line
    ''' address, a centred "TPR Chart" title and the patient table from generatePatientInfo, all
    ''' written into divDetails. The hospital data come from the first row RetrieveAsDt returns, so
    ''' that table must hold at least one row, or Rows(0) throws.
    ''' </summary>
    Private Sub Load_HospitalDet()
        Dim _HospitalBLL As New Cylaza.Mediware.CAS.Domain.HospitalBLL
        Dim strhtml As String = ""
        Dim HospitalAddress As String = ""
        Dim HospitalName As String = ""
        Dim dt As New DataTable
        If Request("CallFrom") = "PR" Then
            dt = _HospitalBLL.RetrieveAsDt()
            HospitalName = dt.Rows(0)("HospitalName")
            If Not IsDBNull(dt.Rows(0)("HospitalAddress1")) Then
                HospitalAddress = dt.Rows(0)("HospitalAddress1")
            End If
            If Not IsDBNull(dt.Rows(0)("HospitalAddress2")) Then
                If HospitalAddress.Trim.Length > 0 Then
                    HospitalAddress = HospitalAddress & ", " & dt.Rows(0)("HospitalAddress2")
                Else
                    HospitalAddress = dt.Rows(0)("HospitalAddress2")
                End If
            End If
            If Not IsDBNull(dt.Rows(0)("HospitalAddress3")) Then
                If HospitalAddress.Trim.Length > 0 Then
                    HospitalAddress = HospitalAddress & ", " & dt.Rows(0)("HospitalAddress3")
                Else
                    HospitalAddress = dt.Rows(0)("HospitalAddress3")
                End If
            End If
            If Not IsDBNull(dt.Rows(0)("HospitalAddress4")) Then
                If HospitalAddress.Trim.Length > 0 Then
                    HospitalAddress = HospitalAddress & ", " & dt.Rows(0)("HospitalAddress4")
                Else
                    HospitalAddress = dt.Rows(0)("HospitalAddress4")
                End If
            End If

            ' The phone starts a new line after the address. When no address text exists, the
            ' result still begins with the line break, which puts the phone on its own line under
            ' the hospital name.
            If Not IsDBNull(dt.Rows(0)("HospitalPhone")) Then
                If HospitalAddress.Trim.Length > 0 Then
                    HospitalAddress = HospitalAddress & "<br/>Phone : " & dt.Rows(0)("HospitalPhone")
                Else
                    HospitalAddress = "<br/>Phone: " & dt.Rows(0)("HospitalPhone")
                End If
            End If

            ' The email follows the phone or address on the same line after a comma; with no
            ' earlier text, it stands alone.
            If Not IsDBNull(dt.Rows(0)("HospitalEmail")) Then
                If HospitalAddress.Trim.Length > 0 Then
                    HospitalAddress = HospitalAddress & ", Email : " & dt.Rows(0)("HospitalEmail")
                Else
                    HospitalAddress = "Email : " & dt.Rows(0)("HospitalEmail")
                End If
            End If

            ' Two layout tables: the first holds the logo beside the hospital name and address,
            ' the second holds the centred title bar.
            strhtml = "<table width='100%' border='0' cellspacing='0' cellpadding='0'>"
            strhtml += "<tbody><tr>"
            strhtml += "<td width='8%'>"
            strhtml += "<img alt=''  src='../img/HospitalLogo.png'  width='74' height='87' data-logo='[DEMO HOSPITAL]'></td>"
            strhtml += "<td  style=' width='92%'>"
            strhtml += " <h1 style='font-size:20px;'> " & HospitalName & "</h1> "
            strhtml += " <span style='font-size:14px;'>" & HospitalAddress & "</span></td>"
            strhtml += "</tr>"
            strhtml += "</tbody></table>"
            strhtml += " <table width='100%' border='0' class='HeadStyle' cellspacing='0' cellpadding='1' style='margin-top:10px'>"
            strhtml += " <tr> <td class='HeadStyle' style='text-align:center'>TPR Chart</td>"
            strhtml += " </tr> <tr><td></td></tr> </table>"
            ' On failure generatePatientInfo returns Nothing, and concatenating Nothing adds no
            ' text, so the hospital header still renders without the patient table.
            strhtml += generatePatientInfo()
            divDetails.InnerHtml = strhtml
        End If
    End Sub

    ''' <summary>
    ''' Returns an HTML table of the patient's details: ID, age and sex, name, date of birth,
    ''' address, admission date, bed and region. It is Public but reads the current Request, so it
    ''' needs a page request carrying PT_NO and, optionally, IP_NO. The patient number, name,
    ''' address, bed and region are HTML-encoded before insertion. Any exception is logged and
    ''' Nothing is returned.
    ''' </summary>
    Public Function generatePatientInfo() As String
        Dim _InPatientBLL As New Cylaza.Mediware.CAS.Domain.InPatientBLL
        Dim dtPatientInfo As New DataTable
        Dim dtPatientAdmList As New DataTable

        Dim strhtml As String = ""
        Dim GenFun As New GenFunction
        Dim dtpatientlabel As New Data.DataTable
        Dim strFacility As String = ""
        Dim AdmittedInCritical As New DataTable
        Try
            strhtml = ""
            strhtml += "<table width='100%' class='CommonTable  TableData' style='margin-top:10px'>"
            strhtml += "<tbody><tr>"
            strhtml += "<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>"
            ' Without IP_NO, the admission is the IP_NO of the first row in the patient's
            ' admission list, in whatever order GetPatientAdmissonsList returns it. A patient with
            ' no admissions gets neither the ID value cell nor any details, because dtPatientInfo
            ' stays empty.
            If Request("IP_NO") Is Nothing Then
                dtPatientAdmList = _InPatientBLL.GetPatientAdmissonsList(Request("PT_NO"))
                If dtPatientAdmList.Rows.Count > 0 Then
                    dtPatientInfo = _InPatientBLL.GetInPatientInfo(dtPatientAdmList.Rows(0)("IP_NO").ToString)
                    strhtml += "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(Request("PT_NO")) & "</strong></td>"
                End If
            Else
                ' With IP_NO present, it is read from the query string specifically. PT_NO,
                ' however, is read through Request, which also searches form fields, cookies and
                ' server variables.
                dtPatientInfo = _InPatientBLL.GetInPatientInfo(Request.QueryString("IP_NO").ToString)
                strhtml += "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(Request("PT_NO")) & "</strong></td>"
            End If
            If dtPatientInfo.Rows.Count > 0 Then
                strhtml += "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                ' Age is shown as years, months and days taken from three separate columns,
                ' followed by "/" and the sex; any Sex value other than "M" is shown as "F". A
                ' null MonthAge or DayAge prints as empty text, because DBNull.ToString returns an
                ' empty string.
                If Not IsDBNull(dtPatientInfo.Rows(0)("Sex")) And Not IsDBNull(dtPatientInfo.Rows(0)("YearAge")) Then
                    strhtml += "<td class='PatientDetails'><strong> " & dtPatientInfo.Rows(0)("YearAge").ToString & " Years, " & dtPatientInfo.Rows(0)("MonthAge").ToString & " Months, " & dtPatientInfo.Rows(0)("DayAge").ToString & " Days" & "/" & IIf(dtPatientInfo.Rows(0)("Sex") = "M", "M", "F") & "</strong></td>"
                Else
                    strhtml += "<td><strong></strong></td>"
                End If
                strhtml += "</tr>"
                strhtml += "<tr>"
                strhtml += "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                If Not IsDBNull(dtPatientInfo.Rows(0)("PatientName")) Then
                    ' The name is converted to proper case before encoding, so an all-capitals
                    ' name is shown with only the first letter of each word capitalised.
                    strhtml += "<td width='37%' class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(StrConv(dtPatientInfo.Rows(0)("PatientName").ToString, VbStrConv.ProperCase)) & "</strong></td>"
                Else
                    strhtml += "<td width='37%'><strong></strong></td>"
                End If
                strhtml += "<td bgcolor='#F5F5F5'>DOB</td>"
                If Not IsDBNull(dtPatientInfo.Rows(0)("PTD_DOB")) Then
                    ' DOB is passed as text and reformatted to dd/MM/yyyy by GetDateString; the
                    ' admit date below also keeps the time of day.
                    strhtml += " <td class='PatientDetails'><strong>" & GenFun.GetDateString(dtPatientInfo.Rows(0)("PTD_DOB").ToString, "dd/MM/yyyy") & "</strong></td>"
                Else
                    strhtml += " <td><strong></strong></td>"
                End If
                strhtml += "</tr>"
                strhtml += " <tr>"
                strhtml += "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                If Not IsDBNull(dtPatientInfo.Rows(0)("address1")) Then
                    strhtml += " <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPatientInfo.Rows(0)("address1")) & "</strong></td>"
                Else
                    strhtml += " <td><strong></strong></td>"
                End If
                strhtml += "<td bgcolor='#F5F5F5'>Admit Date</td>"
                If Not IsDBNull(dtPatientInfo.Rows(0)("AdmitDate")) Then
                    strhtml += "<td class='PatientDetails'><strong>" & GenFun.GetDateString(dtPatientInfo.Rows(0)("AdmitDate"), "dd/MM/yyyy hh:m:ss tt") & "</strong></td>"
                Else
                    strhtml += "<td><strong></strong></td>"
                End If
                strhtml += "</tr>"
                strhtml += " <tr>"
                strhtml += "<td bgcolor='#F5F5F5' class='style1'></td>"
                If Not IsDBNull(dtPatientInfo.Rows(0)("address2")) Then
                    ' This second address row shows address2 and, only when address3 is non-empty,
                    ' a comma plus address3 with no space: "Ward Road" and "Town" give "Ward
                    ' Road,Town". The joined text is encoded as a whole.
                    strhtml += "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPatientInfo.Rows(0)("address2") & IIf(dtPatientInfo.Rows(0)("address3").ToString = "", "", "," & dtPatientInfo.Rows(0)("address3"))) & "</strong></td>"
                Else
                    strhtml += "<td><strong></strong></td>"
                End If
                strhtml += "<td bgcolor='#F5F5F5'>Bed</td>"
                If Not IsDBNull(dtPatientInfo.Rows(0)("BedNo")) Then
                    strhtml += " <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPatientInfo.Rows(0)("BedNo")) & "</strong></td>"
                Else
                    strhtml += " <td><strong></strong></td>"
                End If
                strhtml += "</tr>"

                'Region
                Dim PatientBLL As New Cylaza.Mediware.CAS.Domain.PatientBLL
                ' Region comes from a separate patient lookup filtered on PT_NO. Single quotes in
                ' the value are doubled so it stays one string literal inside the filter
                ' expression. Rows(0) is read directly, so the patient must appear in that list; a
                ' null REGION shows as empty.
                dtPatientAdmList = PatientBLL.GetPatientList("PT_NO='" & Request("Pt_No").ToString().Replace("'", "''") & "'")
                strhtml += "<tr>"
                strhtml += "<td bgcolor='#F5F5F5'>Region</td>"
                strhtml += "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(IIf(IsDBNull(dtPatientAdmList.Rows(0)("REGION")), "", dtPatientAdmList.Rows(0)("REGION"))) & "</strong></td>"
                strhtml += "<td bgcolor='#F5F5F5'></td>"
                strhtml += "<td><strong></strong></td>"
                strhtml += "</tr>"

                strhtml += "</tr> </tbody></table>"

            End If
            Return strhtml
        Catch ex As Exception
            ' The log entry names the method and the raw request URL. Nothing goes back to
            ' Load_HospitalDet, which then shows the hospital header alone.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes MELD and MELD-Na for the patient from the lab rows GetMELDScoreResult returns for
    ''' the test codes configured in hospital settings. It lists each value with its age in days,
    ''' then shows or hides the MELD panels through client script. If none of the four codes is
    ''' configured, nothing is queried or hidden, and the labels keep whatever text the markup gives
    ''' them.
    ''' </summary>
    Private Sub GetMELDScore()
        Dim SettingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim HospitalSettingsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto()
        Dim tsc_pdcodesub As String = ""
        Dim LabResultBLL As New Cylaza.Mediware.CAS.Domain.LabResultBLL
        Dim dtLabRes As New DataTable
        Dim Today As Date
        Dim diff As String
        Dim CreatinineVal As Double = 0
        Dim BilirubinVal As Double = 0
        Dim INRVal As Double = 0
        Dim SodiumVal As Double = 0
        Dim Meld As Double = 0
        Dim MeldNA As Double = 0
        Dim sMeldHtml As String = ""
        Dim _GenFun As New GenFunction
        HospitalSettingsDto = SettingsBLL.GetHospitalSettings()
        ' The creatinine, bilirubin, INR and sodium codes are joined with commas, skipping blank
        ' settings, so only configured tests are requested: codes "CR" and "NA" alone give
        ' "CR,NA".
        If HospitalSettingsDto.MeldCreatinine <> "" Then
            tsc_pdcodesub = HospitalSettingsDto.MeldCreatinine
        End If
        If HospitalSettingsDto.MeldBilirubin <> "" Then
            If tsc_pdcodesub <> "" Then
                tsc_pdcodesub = tsc_pdcodesub & ","
            End If
            tsc_pdcodesub = tsc_pdcodesub & HospitalSettingsDto.MeldBilirubin
        End If
        If HospitalSettingsDto.MeldINR <> "" Then
            If tsc_pdcodesub <> "" Then
                tsc_pdcodesub = tsc_pdcodesub & ","
            End If
            tsc_pdcodesub = tsc_pdcodesub & HospitalSettingsDto.MeldINR
        End If
        If HospitalSettingsDto.MeldSodium <> "" Then
            If tsc_pdcodesub <> "" Then
                tsc_pdcodesub = tsc_pdcodesub & ","
            End If
            tsc_pdcodesub = tsc_pdcodesub & HospitalSettingsDto.MeldSodium
        End If
        If tsc_pdcodesub <> "" Then
            ' Each comma becomes "','", turning "CR,NA" into "CR','NA". The outer quotes are not
            ' added here, and this string is what the query call receives.
            tsc_pdcodesub = tsc_pdcodesub.Replace(",", "','")
            dtLabRes = LabResultBLL.GetMELDScoreResult(Request("pt_No"), tsc_pdcodesub, "")
            If dtLabRes.Rows.Count > 0 Then
                sMeldHtml = "<table class='CommonTable' width='100%' >"
                For Each dr As DataRow In dtLabRes.Rows
                    ' The collection date goes through a dd/MM/yyyy string into Today, which drops
                    ' its time of day. DateDiff in days against the current date then counts whole
                    ' calendar days: a sample from yesterday evening gives 1, and one from this
                    ' morning gives 0, shown as "Today".
                    _GenFun.ConvertToDate(_GenFun.GetDateString(dr("BMD_COLL"), "dd/MM/yyyy"), Today, "dd/MM/yyyy")
                    diff = DateDiff("d", Today, Date.Today)
                    If Val(diff) = 0 Then
                        diff = "Today"
                    Else
                        diff = "older than <b>" & diff & "</b> days"
                    End If
                    ' Each row is matched against the four configured codes; its result is stored
                    ' and a detail line is added. When several rows share a code, each adds its
                    ' own line, and the last such row supplies the value used in the score.
                    If dr("tsc_pdcodesub") = HospitalSettingsDto.MeldCreatinine Then
                        CreatinineVal = dr("tsn_result")
                        sMeldHtml = sMeldHtml + "<tr><td><b>Creatinine</b> (" & CreatinineVal & " " & IIf(IsDBNull(dr("Tsc_units")), "", dr("Tsc_units")) & ") Considered " & diff & " </td></tr>"
                    ElseIf dr("tsc_pdcodesub") = HospitalSettingsDto.MeldBilirubin Then
                        BilirubinVal = dr("tsn_result")
                        sMeldHtml = sMeldHtml + "<tr><td><b>Bilirubin</b> (" & BilirubinVal & " " & IIf(IsDBNull(dr("Tsc_units")), "", dr("Tsc_units")) & ") Considered " & diff & " </td></tr>"
                    ElseIf dr("tsc_pdcodesub") = HospitalSettingsDto.MeldINR Then
                        INRVal = dr("tsn_result")
                        sMeldHtml = sMeldHtml + "<tr><td><b>INR</b> (" & INRVal & " " & IIf(IsDBNull(dr("Tsc_units")), "", dr("Tsc_units")) & ") Considered " & diff & " </td></tr>"
                    ElseIf dr("tsc_pdcodesub") = HospitalSettingsDto.MeldSodium Then
                        SodiumVal = dr("tsn_result")
                        sMeldHtml = sMeldHtml + "<tr><td><b>Sodium</b> (" & SodiumVal & " " & IIf(IsDBNull(dr("Tsc_units")), "", dr("Tsc_units")) & ") Considered " & diff & " </td></tr>"
                    End If
                Next
                sMeldHtml = sMeldHtml + "</table>"
            End If
            ' MELD needs creatinine, bilirubin and INR all non-zero. Each value is floored at 1
            ' before the natural log, so values below 1 count as 1 and no term turns negative.
            ' With creatinine 2, bilirubin 1 and INR 1.5: 0.957×ln2 ≈ 0.663, plus 0, plus
            ' 1.12×ln1.5 ≈ 0.454, plus 0.643 gives 1.760; times 10 and rounded, that is 18.
            If CreatinineVal <> 0 And BilirubinVal <> 0 And INRVal <> 0 Then
                Meld = (0.957 * (Math.Log(Math.Max(CreatinineVal, 1))) + 0.378 * (Math.Log(Math.Max(BilirubinVal, 1))) + 1.12 * (Math.Log(Math.Max(INRVal, 1))) + 0.643) * 10
                Meld = Math.Round(Meld)
                lblMeld.Text = Meld
            End If
            If CreatinineVal <> 0 And BilirubinVal <> 0 And INRVal <> 0 And SodiumVal <> 0 Then
                ' MELD-Na adds a sodium term to the already rounded MELD. With MELD 18 and sodium
                ' 130: 18 + 1.32×7 − 0.033×18×7 = 18 + 9.24 − 4.158 = 23.082, rounded to 23.
                ' Sodium above 137 makes the difference negative and lowers the result.
                MeldNA = Meld + 1.32 * (137 - SodiumVal) - (0.033 * Meld * (137 - SodiumVal))
                MeldNA = Math.Round(MeldNA)
                lblMeldNA.Text = MeldNA
            End If
            ' The detail panel is shown only when there are detail lines and MELD is at least 17.
            ' Meld stays 0 when it could not be computed, so in that case both score boxes are
            ' hidden and hdnMeld is 0. When shown, the chart container narrows to 75% to make room
            ' for the panel.
            If sMeldHtml <> "" And Meld >= 17 Then
                DivMELDDet.InnerHtml = sMeldHtml
                hdnMeld.Value = 1
                RunScript("$('#DivMELDDet').show();$('#myChartId').css({'width':'75%'});", True)
                ' Shown scores are coloured by band: MELD 17 to 21 gets one colour and 22 or above
                ' another. Both labels follow the MELD value, not the MELD-Na value.
                If (Meld >= 17 And Meld <= 21) Then
                    RunScript("$('#lblMeld,#lblMeldNA').css({'background-color':'rgb(13, 152, 47)'});", True)
                Else
                    RunScript("$('#lblMeld,#lblMeldNA').css({'background-color':'rgb(255, 64, 8)'});", True)
                End If
            Else
                hdnMeld.Value = 0
                RunScript("$('#DivMeld').hide();", True)
                RunScript("$('#DivMeldNA').hide();", True)
            End If
        End If
    End Sub

#Region "WebMethods"

    ''' <summary>
    ''' Page method that builds an hourly-grid TPR chart as chart XML. Readings are placed on a
    ''' continuous axis of one-hour slots that starts at 04:00. Each reading also gets its own
    ''' category. Temperature and pulse are shifted onto one 10–210 value scale, whose labels are
    ''' drawn as trendlines. For CallFrom "PNOTES" with an out-of-range vital, an HTML alert table
    ''' is appended after a "|". EnableSession makes session state available to this Shared call.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Shared Function TprChartGraph(ByVal paramData As Dictionary(Of String, String)) As String
        Dim _IPVitalSignsBLL As New Cylaza.Mediware.CAS.Domain.IPVitalSignsBLL
        Dim _HospitalBLL As New Cylaza.Mediware.CAS.Domain.HospitalBLL
        Dim dt As New DataTable
        Dim dtVitals As DataTable
        Dim dtVitalsFilter As DataTable
        Dim sb As New Text.StringBuilder
        Dim sbTable As Text.StringBuilder
        Dim sbTrendline As Text.StringBuilder
        Dim SettingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim HospitalSettingsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim panicTempCell As Boolean = False
        Dim panicPulseCell As Boolean = False
        Dim Frmdate As Date
        Dim Todate As Date
        Dim _GenFun As New GenFunction
        Dim strTemp As String = ""
        Dim strPulse As String = ""
        Dim strResp As String = ""
        Dim strSBP As String = ""
        Dim strDBP As String = ""
        Dim strSpo2 As String = ""
        Dim strPCO2 As String = ""
        Dim strETCO2 As String = ""
        Dim strHCO2 As String = ""
        Dim strCVP As String = ""
        Dim strpH As String = ""
        Dim strFHS As String = ""
        Dim strRBS As String = ""
        Dim FltInpNo As String = ""
        Dim strLegendToolti As String = ""
        Dim sLegend As String = ""
        Dim sLegendRef As String = ""
        Dim hournumerator As Integer
        Dim lastHour As Date
        Dim refHour As Integer
        dtVitalsFilter = New DataTable
        sbTable = New Text.StringBuilder
        panicPulseCell = False
        panicTempCell = False
        SettingsBLL = New Cylaza.Mediware.CAS.Domain.SettingsBLL
        HospitalSettingsDto = New Cylaza.Mediware.CAS.Core.HospitalSettingsDto

        Dim start As Integer = 10
        Dim [end] As Integer = 60
        Dim startTemp As Integer
        Dim endTemp As Integer
        Dim cnt As Integer
        Dim TempState As Integer
        sbTrendline = New Text.StringBuilder
        Dim GenFun As New GenFunction
        ' The session check runs before the Try block, so anything it throws is not caught or
        ' logged here.
        _GenFun.CheckSession()

        Try
            '-Step 1-----------------
            HospitalSettingsDto = SettingsBLL.GetHospitalSettings()
            ' Reads the vital rows for the admission. Each row carries its own panic minimum and
            ' maximum columns, which the alert checks below use.
            dtVitals = _IPVitalSignsBLL.GetDataForNursingStationVitals(paramData("IpNO"), 100, "")
            ' FromDate and ToDate are parsed as dd/MM/yyyy. ToDate becomes an exclusive bound one
            ' day later below, so readings taken during the To day itself are included.
            _GenFun.ConvertToDate(paramData("FromDate"), Frmdate, "dd/MM/yyyy")
            _GenFun.ConvertToDate(paramData("ToDate"), Todate, "dd/MM/yyyy")

            '-Step 2-----------------
            If paramData("CallFrom") <> "PR" Then
                ' Only non-"PR" callers filter by date: VTD_DATE from the start of FromDate up to,
                ' but not including, midnight after ToDate. For "PR", no date condition is built
                ' at all.
                FltInpNo = "VTD_DATE >= '" & Frmdate & "' and VTD_DATE < '" & Todate.AddDays(1) & "'"
            End If
            ' The rows are selected twice: first to check that any exist, because CopyToDataTable
            ' throws on an empty row set, and then again sorted by VTD_DATE.
            If dtVitals.Select(FltInpNo).Count > 0 Then
                dtVitalsFilter = dtVitals.Select(FltInpNo, "VTD_DATE").CopyToDataTable
                ' A chart is built only if some row has at least one non-zero vital. Otherwise sb
                ' stays empty and an empty string is returned.
                If dtVitalsFilter.Select("Temperature<>0 or Pulse<>0 or Respiration<>0 or SBP<>0  or DBP<>0 or SPO2<>0 or PCO2<>0 or ETCO2<>0 or HCO3<>0 or CVP<>0 or RBS<>0 ").Length > 0 Then

                    ' The y axis runs from 10 to 210 with its own values hidden. The trendlines
                    ' appended later supply the scale labels for respiration, pulse and
                    ' temperature on that shared axis, and connectNullData joins lines across
                    ' empty sets.
                    sb = sb.Append("<graph labelstep='1' caption='TPR Chart' labeldisplay='ROTATE' connectNullData='1' palette='1' showLegend='1' hovercapbg='FFCCFF' toolTipBorder='FFFF99' divLineColor='FFFFFF' divLineAlpha='10' ")
                    sb = sb.Append(" bgcolor='FFFFFF' showShadow='1' showValues='0' canvasBgColor='FFFFFF'  showYAxisValues='0' showXAxisValues='1' ")
                    sb = sb.Append(" canvasBorderColor='FFFFFF' canvasBorderThickness='5' xAxisNamePadding='10' ")
                    sb = sb.Append(" canvasBaseColor='FFFFFF' zeroPlaneColor='FFFFFF' ")
                    sb = sb.Append(" numberPrefix='' ")
                    sb = sb.Append("  chartTopMargin='10' chartBottomMargin='10'  chartLeftMargin='10' ")
                    sb = sb.Append(" chartRightMargin='10' useRoundEdges='1' adjustDiv='0' legendBorderAlpha='1' YAxisValuesStep='10' yAxisMinValue='10' yAxisMaxValue='210' showOnTop='0' >")
                    sb = sb.Append("<categories>")

                    ' The alert table is always started here, but it reaches the caller only under
                    ' the "PNOTES" condition checked at the end.
                    sbTable.AppendLine("<label class='SubText' style='background-color: rgb(218, 14, 60);margin-left: 12px;'>Time Alert & Red flag</label>")
                    sbTable.AppendLine("<div style='height: 350px;width:100%;'>")
                    sbTable.AppendLine("<table width='100%' class='CommonTable'>")

                    '-Alert icon Generation----------------
                    If dtVitalsFilter.Select("(Temperature<TEMP_PANIC_MIN or Temperature>TEMP_PANIC_MAX) or (Pulse<PULSE_PANIC_MIN or Pulse>PULSE_PANIC_MAX)  or( Respiration<RESP_PANIC_MIN or Respiration>RESP_PANIC_MAX ) or (SBP<SBP_PANIC_MIN or SBP>SBP_PANIC_MAX)  or (DBP<DBP_PANIC_MIN or DBP>DBP_PANIC_MAX) or (SPO2<SPO2_PANIC_MIN and SPO2>SPO2_PANIC_MAX )").Length > 0 Then
                        panicTempCell = True
                    End If

                    ' Each selected series gets its opening dataset tag here. Unselected series
                    ' stay empty strings and add nothing to the final concatenation. Temperature
                    ' is labelled F or C from the hospital's default unit.
                    If paramData("Temp") = True Then
                        strTemp = "<dataset seriesName='Temperature(" & IIf(HospitalSettingsDto.DefaultUnitOfTemp = "F", "F", "C") & ")' color='66FF33'>"
                    End If
                    If paramData("Pulse") = True Then
                        strPulse = "<dataset  seriesName='Pulse(/min)' color='CC0000'>"
                    End If
                    If paramData("Resp") = True Then
                        strResp = "<dataset  seriesName='Respiration(/min)' color='0099FF'>"
                    End If
                    If paramData("SBP") = True Then
                        strSBP = "<dataset seriesName='SBP(mmHg)' color='FF33FF'>"
                    End If

                    If paramData("DBP") = True Then
                        strDBP = "<dataset seriesName='DBP(mmHg)' color='CC9900'>"
                    End If
                    If paramData("Spo2") = True Then

                        strSpo2 = "<dataset seriesName='SPO2(%)' color='999999'>"
                    End If
                    If paramData("PCO2") = True Then
                        strPCO2 = "<dataset seriesName='PCO2(%)' color='993300'>"
                    End If
                    If paramData("ETCO2") = True Then
                        strETCO2 = "<dataset seriesName='ETCO2(%)' color='003300'>"
                    End If
                    If paramData("HCO2") = True Then
                        strHCO2 = "<dataset seriesName='HCO3(%)' color='FFCC66'>"
                    End If
                    If paramData("CVP") = True Then
                        strCVP = "<dataset seriesName='CVP(mm/H2O)' color='0033FF'>"
                    End If
                    If paramData("Ph") = True Then
                        strpH = "<dataset seriesName='pH' color='00FFFF'>"
                    End If
                    If paramData("FHS") = True Then
                        strFHS = "<dataset seriesName='FHS(bpm)' color='FF33CC'>"
                    End If
                    If paramData("RBS") = True Then
                        strRBS = "<dataset seriesName='GRBS(mg/dL)' color='8A2BE2'>"
                    End If
                    '-----
                    Dim dtv As New DataTable

                    ' dtv holds only rows with some non-zero vital, sorted by time. The check
                    ' above guarantees at least one such row, so Rows(0) and the last row always
                    ' exist.
                    dtv = dtVitalsFilter.Select("Temperature<>0 or Pulse<>0 or Respiration<>0 or SBP<>0  or DBP<>0 or SPO2<>0 or PCO2<>0 or ETCO2<>0 or HCO3<>0 or CVP<>0 or RBS<>0", "VTD_DATE").CopyToDataTable
                    Dim sTime1 As Date
                    Dim eTime1 As Date

                    GenFun.ConvertToDate(dtv.Rows(0)("VTD_DATE"), sTime1, "dd/MM/yyyy hh:mm:ss tt")
                    GenFun.ConvertToDate(dtv.Rows(dtv.Rows.Count - 1)("VTD_DATE"), eTime1, "dd/MM/yyyy hh:mm:ss tt")
                    ' The axis starts at 04:00 on the day of the first reading minus four hours,
                    ' so readings taken before 04:00 still fall inside the grid. A first reading
                    ' at 02:30 moves back to 22:30 of the previous day, and the axis opens at
                    ' 04:00 of that previous day; a first reading at 09:00 keeps its own day.
                    Dim sdate As String = _GenFun.GetDateString(CDate(dtv.Rows(0)("VTD_DATE")).AddHours(-4), "dd/MM/yyyy")
                    Dim edate As String = _GenFun.GetDateString(dtv.Rows(dtv.Rows.Count - 1)("VTD_DATE"), "dd/MM/yyyy")
                    Dim strRangeMonths As String = ""
                    GenFun.ConvertToDate(edate & " 11:59:00 PM", eTime1, "dd/MM/yyyy hh:mm:ss tt")
                    GenFun.ConvertToDate(sdate & " 04:00:00 AM", sTime1, "dd/MM/yyyy hh:mm:ss tt")

                    Dim NoOfHour As Integer
                    ' The number of one-hour slots is (whole days from the start day to the last
                    ' reading's day, plus one) × 24. A start on day D at 04:00 with the last
                    ' reading on day D+1 gives (1+1)×24 = 48 slots, running from 04:00 on D
                    ' through the 03:00 slot on D+2.
                    NoOfHour = ((eTime1.Date - sTime1.Date).Days + 1) * 24
                    Dim cmpdate As Date = sTime1
                    Dim variance As TimeSpan
                    For i As Integer = 1 To NoOfHour

                        variance = cmpdate - sTime1
                        ' refHour is the slot's offset from the 04:00 start in hours, modulo 4.
                        ' Slots at 04, 08, 12, 16, 20 and 00 therefore get a vertical line with an
                        ' hour label; other slots add an unlabelled category only.
                        refHour = variance.TotalHours Mod 4

                        If refHour = 0 Then

                            sb = sb.Append("<category showLabel='0' Label='" & cmpdate.ToString("hh tt") & "' color='FF4747' />")
                            sb = sb.Append("<vLine showLabelBorder='0' linePosition='0' labelHAlign='left' labelPosition='0' Label='" & cmpdate.ToString("hh tt") & "'  color='#604' Thickness='2' />")

                            ' At the midnight slot, parsing the "hh tt" text gives 12 AM, so a
                            ' second vertical line is added, labelled with the date of lastHour
                            ' (the preceding 23:00 slot). The first slot is always 04:00, so
                            ' lastHour has been set before this branch can run.
                            If CDate(cmpdate.ToString("hh tt")) = #12:00:00 AM# Then
                                sb = sb.Append("<vLine labelPosition='1' showLabelBorder='1' labelHAlign='right' linePosition='0' Label='" & lastHour.ToShortDateString() & "'  color='#604' Thickness='2' />")
                            End If

                        Else
                            sb = sb.Append("<category showLabel='0' Label='" & cmpdate.ToString("hh tt") & "' color='FF4747' />")
                        End If
                        Dim dtAfterHour As New DataTable
                        Dim temp1Av As Double = 0
                        Dim pulse3Av As Integer = 0
                        Dim respAv As Integer = 0
                        Dim AfterCompareTime As Date

                        AfterCompareTime = cmpdate.AddHours(1)
                        ' Readings inside the half-open hour from cmpdate up to one hour later
                        ' belong to this slot. They are visited in dtv's time order, and only the
                        ' loop over them produces output.
                        If dtv.Select("VTD_DATE >= '" & cmpdate & "' and VTD_DATE < '" & AfterCompareTime & "'", "").Count > 0 Then
                            dtAfterHour = dtv.Select("VTD_DATE >= '" & cmpdate & "' and VTD_DATE < '" & AfterCompareTime & "'", "").CopyToDataTable
                            Dim HourCounter As Integer = 0

                            For Each dr As DataRow In dtv.Select("VTD_DATE >= '" & cmpdate & "' and VTD_DATE < '" & AfterCompareTime & "'", "")
                                Dim HourDate As DateTime = CDate(dr("VTD_DATE"))
                                ' temp1Av is the value shown to the user, in Fahrenheit or Celsius
                                ' per the hospital setting. The plotted height below always comes
                                ' from the TEMPERATURE column, so the point lines up with the
                                ' 33–45 temperature labels whichever unit is displayed.
                                If HospitalSettingsDto.DefaultUnitOfTemp = "F" Then
                                    temp1Av = dr("FarenHeat")
                                Else
                                    temp1Av = dr("TEMPERATURE")
                                End If

                                pulse3Av = dr("Pulse")

                                respAv = dr("Respiration")
                                Dim pulse2Av As Integer = 0
                                Dim pulse23Av As Integer = 0
                                Dim EndPulseAv As Integer = 0
                                Dim temp2Av As Integer = 0
                                Dim temp3Av As Integer = 0
                                '-------Calculate to place data---
                                If paramData("Temp") = True Then
                                    ' Temperature maps onto the shared axis as (T − 33) × 10 + 80,
                                    ' which matches the 33–45 trendlines drawn at 80–200: 38.5
                                    ' gives 55 + 80 = 135. Anything below 33, including 0, is
                                    ' placed at 80. temp2Av is an Integer, so any fraction left
                                    ' after multiplying by 10 is rounded away.
                                    If dr("TEMPERATURE") >= 33 Then
                                        temp2Av = (dr("TEMPERATURE") - 33) * 10
                                        temp3Av = temp2Av + 80
                                    Else
                                        temp3Av = 80
                                    End If

                                End If
                                If paramData("Pulse") = True Then

                                    pulse23Av = pulse3Av
                                    ' Pulse is plotted 30 lower than measured (90 → 60), which
                                    ' matches the pulse labels 40–230 drawn at heights 10–200. A
                                    ' pulse below 30 is plotted unchanged, and a pulse of exactly
                                    ' 30 gives 0, which the code below treats as no reading.
                                    If pulse23Av >= 30 Then
                                        EndPulseAv = pulse23Av - 30
                                    Else
                                        EndPulseAv = pulse3Av
                                    End If
                                End If
                                '---------------

                                sb = sb.Append("<category showlabel='0' Label='" & HourDate.ToString("hh:mm tt") & "' />")

                                ' Before the first reading of an hour, every selected series gets
                                ' one empty set to pair with the hour category appended above.
                                ' Each reading then adds its own category and one set per series,
                                ' which keeps every dataset the same length as the category list.
                                If HourCounter = 0 Then
                                    If paramData("Temp") = True Then
                                        strTemp += "<set showvalue='1' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If

                                    If paramData("Pulse") = True Then
                                        strPulse += "<set showvalue='1' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("Resp") = True Then
                                        strResp += "<set showvalue='1' value='' anchorRadius='0' anchorBorderThickness='0' /> "

                                    End If

                                    If paramData("SBP") = True Then

                                        strSBP += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "


                                    End If

                                    If paramData("DBP") = True Then
                                        strDBP += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("Spo2") = True Then

                                        strSpo2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("PCO2") = True Then
                                        strPCO2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("ETCO2") = True Then
                                        strETCO2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("HCO2") = True Then
                                        strHCO2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("CVP") = True Then
                                        strCVP += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("Ph") = True Then
                                        strpH += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("FHS") = True Then
                                        strFHS += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If
                                    If paramData("RBS") = True Then
                                        strRBS += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                    End If

                                    '-------
                                    HourCounter = 1
                                End If

                                '--------------------------------------------------------------------------------------
                                If (((Not temp1Av = 0) And Not (dr("TEMP_PANIC_MAX") = 0)) And ((temp1Av < dr("TEMP_PANIC_MIN")) Or (temp1Av > dr("TEMP_PANIC_MAX")))) _
                                Or ((Not dr("Pulse") = 0 And Not dr("PULSE_PANIC_MAX") = 0) And ((dr("Pulse") < dr("PULSE_PANIC_MIN")) Or (dr("Pulse") > dr("PULSE_PANIC_MAX")))) _
                                Or ((Not dr("Respiration") = 0 And Not dr("RESP_PANIC_MAX") = 0) And ((dr("Respiration") < dr("RESP_PANIC_MIN")) Or (dr("Respiration") > dr("RESP_PANIC_MAX")))) _
                                Or ((Not dr("SBP") = 0 And Not dr("SBP_PANIC_MAX") = 0) And ((dr("SBP") < dr("SBP_PANIC_MIN")) Or (dr("SBP") > dr("SBP_PANIC_MAX")))) _
                                Or ((Not dr("DBP") = 0 And Not dr("DBP_PANIC_MAX") = 0) And ((dr("DBP") < dr("DBP_PANIC_MIN")) Or (dr("DBP") > dr("DBP_PANIC_MAX")))) _
                                Or ((Not dr("SPO2") = 0 And Not dr("SPO2_PANIC_MAX") = 0) And ((dr("SPO2") < dr("SPO2_PANIC_MIN")) Or (dr("SPO2") > dr("SPO2_PANIC_MAX")))) Then
                                    ' A date-and-time header row is added to the alert table when
                                    ' any of temperature, pulse, respiration, SBP, DBP or SPO2 is
                                    ' non-zero, has a non-zero panic maximum and lies outside its
                                    ' panic range. Temperature is compared in the displayed unit.
                                    ' The rows naming each out-of-range value follow beneath this
                                    ' header.
                                    sbTable.AppendLine("<tr>")
                                    sbTable.AppendLine("<th colspan='3'>" & _GenFun.GetDateString(dr("VTD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "</th>")
                                    sbTable.AppendLine("</tr>")
                                End If

                                '---------------------------------------------
                                If temp3Av <> 0 Then
                                    ' The temperature point is labelled with the measured value
                                    ' and sits at the mapped height. This branch runs only when
                                    ' Temp is selected, because temp3Av stays 0 otherwise.
                                    strTemp = strTemp + "<set displayvalue='" & temp1Av & "' showvalue='1' value='" & temp3Av & "' anchorRadius='3' anchorBorderThickness='2' /> "

                                    ' The out-of-range rows here and for the other vitals all set
                                    ' panicPulseCell, not only the pulse row; that flag alone
                                    ' decides whether the alert table is returned.
                                    If (Not dr("TEMP_PANIC_MIN") = 0 Or Not dr("TEMP_PANIC_MAX") = 0) AndAlso (Not temp1Av = 0 And (temp1Av < dr("TEMP_PANIC_MIN") Or temp1Av > dr("TEMP_PANIC_MAX"))) Then

                                        panicPulseCell = True
                                        sbTable.AppendLine("<tr>")
                                        sbTable.AppendLine("<td>Temperature</td>")
                                        sbTable.AppendLine("<td>:</td>")
                                        sbTable.AppendLine("<td><b style='color:red;'>" & temp1Av & "</b> " & IIf(HospitalSettingsDto.DefaultUnitOfTemp = "F", "<sup>o</sup>F", "<sup>o</sup>C") & "</td>")
                                        sbTable.AppendLine("</tr>")

                                    End If
                                ElseIf paramData("Temp") = True Then
                                    strTemp += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                End If

                                If EndPulseAv <> 0 Then
                                    ' The pulse point is labelled with the measured rate but
                                    ' placed at the shifted height. An alert row is added when the
                                    ' pulse is non-zero and outside PULSE_PANIC_MIN to
                                    ' PULSE_PANIC_MAX.
                                    strPulse = strPulse + "<set showvalue='1' displayvalue='" & pulse3Av & "' value='" & EndPulseAv & "' anchorRadius='3' anchorBorderThickness='2' /> "

                                    If (Not dr("Pulse") = 0 And (dr("PULSE") < dr("PULSE_PANIC_MIN") Or dr("PULSE") > dr("PULSE_PANIC_MAX"))) Then

                                        panicPulseCell = True
                                        sbTable.AppendLine("<tr>")
                                        sbTable.AppendLine("<td>Pulse</td>")
                                        sbTable.AppendLine("<td>:</td>")
                                        sbTable.AppendLine("<td><b style='color:red;'>" & dr("PULSE") & "</b> (/min)</td>")
                                        sbTable.AppendLine("</tr>")

                                    End If
                                ElseIf paramData("Pulse") = True Then
                                    strPulse += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                End If

                                ' Respiration is plotted without any shift, so it lines up with
                                ' the 10–60 labels of the first trendline group and the RESP
                                ' marker at 70.
                                If respAv <> 0 And paramData("Resp") = True Then
                                    strResp = strResp + "<set showvalue='1' displayvalue='" & respAv & "' value='" & respAv & "' anchorRadius='3' anchorBorderThickness='2' /> "

                                    If (Not dr("RESP_PANIC_MIN") = 0 Or Not dr("RESP_PANIC_MAX") = 0) AndAlso (Not dr("Respiration") = 0 And (dr("RESPIRATION") < dr("RESP_PANIC_MIN") Or dr("RESPIRATION") > dr("RESP_PANIC_MAX"))) Then

                                        panicPulseCell = True
                                        sbTable.AppendLine("<tr>")
                                        sbTable.AppendLine("<td>Respiration</td>")
                                        sbTable.AppendLine("<td>:</td>")
                                        sbTable.AppendLine("<td><b style='color:red;'>" & dr("RESPIRATION") & "</b> (/min)</td>")
                                        sbTable.AppendLine("</tr>")

                                    End If
                                ElseIf paramData("Resp") = True Then
                                    strResp += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                                End If
                                If paramData("SBP") = True Then

                                    ' SBP is plotted at its raw value. A zero becomes an empty
                                    ' set, so the line skips that point instead of dropping to
                                    ' zero; the DBP and SPO2 series below follow the same rule.
                                    If dr("SBP") <> 0 Then
                                        strSBP = strSBP + "<set value='" & dr("SBP") & "' showvalue='1' /> "


                                        If (Not dr("SBP_PANIC_MIN") = 0 Or Not dr("SBP_PANIC_MAX") = 0) AndAlso (Not dr("SBP") = 0 And (dr("SBP") < dr("SBP_PANIC_MIN") Or dr("SBP") > dr("SBP_PANIC_MAX"))) Then

                                            panicPulseCell = True
                                            sbTable.AppendLine("<tr>")
                                            sbTable.AppendLine("<td>SBP</td>")
                                            sbTable.AppendLine("<td>:</td>")
                                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("SBP") & "</b>  (mmHg)</td>")
                                            sbTable.AppendLine("</tr>")

                                        End If
                                    Else
                                        strSBP += "<set value='' /> "
                                    End If
                                End If
                                '--------------------------------------------------------------------------
                                If paramData("DBP") = True Then

                                    If dr("DBP") <> 0 Then
                                        strDBP = strDBP + "<set value='" & dr("DBP") & "' showvalue='1' /> "


                                        If (Not dr("DBP_PANIC_MIN") = 0 Or Not dr("DBP_PANIC_MAX") = 0) AndAlso (Not dr("DBP") = 0 And (dr("DBP") < dr("DBP_PANIC_MIN") Or dr("DBP") > dr("DBP_PANIC_MAX"))) Then

                                            panicPulseCell = True
                                            sbTable.AppendLine("<tr>")
                                            sbTable.AppendLine("<td>DBP</td>")
                                            sbTable.AppendLine("<td>:</td>")
                                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("DBP") & "</b> (mmHg)</td>")
                                            sbTable.AppendLine("</tr>")

                                        End If
                                    Else
                                        strDBP += "<set value='' /> "
                                    End If

                                End If
                                '---------------------------------------------
                                If paramData("Spo2") = True Then

                                    If dr("SPO2") <> 0 Then

                                        strSpo2 = strSpo2 + "<set value='" & dr("SPO2") & "' showvalue='1' /> "


                                        If (Not dr("SPO2_PANIC_MIN") = 0 Or Not dr("SPO2_PANIC_MAX") = 0) AndAlso (Not dr("SPO2") = 0 And (dr("SPO2") < dr("SPO2_PANIC_MIN") Or dr("SPO2") > dr("SPO2_PANIC_MAX"))) Then

                                            panicPulseCell = True
                                            sbTable.AppendLine("<tr>")
                                            sbTable.AppendLine("<td>SPO2</td>")
                                            sbTable.AppendLine("<td>:</td>")
                                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("SPO2") & "</b> (%)</td>")
                                            sbTable.AppendLine("</tr>")

                                        End If
                                    Else
                                        strSpo2 += "<set value='' /> "
                                    End If

                                End If
                                ' PCO2, ETCO2, HCO3, CVP, pH, FHS and RBS are plotted raw with no
                                ' alert rows, and zeros become empty sets.
                                If paramData("PCO2") = True Then
                                    If dr("PCO2") <> 0 Then

                                        strPCO2 = strPCO2 + "<set value='" & dr("PCO2") & "' showvalue='1' /> "

                                    Else
                                        strPCO2 += "<set value='' /> "
                                    End If
                                End If
                                If paramData("ETCO2") = True Then
                                    If dr("ETCO2") <> 0 Then
                                        strETCO2 = strETCO2 + "<set value='" & dr("ETCO2") & "' showvalue='1' /> "
                                    Else
                                        strETCO2 += "<set value='' /> "
                                    End If
                                End If
                                ' The HCO2 flag controls the series that is drawn from the HCO3
                                ' column.
                                If paramData("HCO2") = True Then
                                    If dr("HCO3") <> 0 Then
                                        strHCO2 = strHCO2 + "<set value='" & dr("HCO3") & "' showvalue='1' /> "
                                    Else
                                        strHCO2 += "<set value='' /> "
                                    End If
                                End If
                                If paramData("CVP") = True Then
                                    If dr("CVP") <> 0 Then
                                        strCVP = strCVP + "<set value='" & dr("CVP") & "' showvalue='1' /> "
                                    Else
                                        strCVP += "<set value='' /> "
                                    End If

                                End If
                                If paramData("Ph") = True Then
                                    If dr("PH") <> 0 Then
                                        strpH = strpH + "<set value='" & dr("PH") & "' showvalue='1' /> "
                                    Else
                                        strpH += "<set value='' /> "
                                    End If
                                End If
                                If paramData("FHS") = True Then
                                    If dr("FHS") <> 0 Then
                                        strFHS = strFHS + "<set value='" & dr("FHS") & "' showvalue='1' /> "
                                    Else
                                        strFHS += "<set value='' /> "
                                    End If
                                End If
                                If paramData("RBS") = True Then
                                    If dr("RBS") <> 0 Then
                                        strRBS = strRBS + "<set value='" & dr("RBS") & "' showvalue='1' /> "
                                    Else
                                        strRBS += "<set value='' /> "
                                    End If
                                End If
                            Next

                        Else
                            ' An hour with no readings still gets one empty set per selected
                            ' series, matching its single hour category.
                            If paramData("Temp") = True Then
                                strTemp += "<set showvalue='1' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("Pulse") = True Then
                                strPulse += "<set showvalue='1' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("Resp") = True Then
                                strResp += "<set showvalue='1' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("SBP") = True Then
                                strSBP += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If

                            If paramData("DBP") = True Then
                                strDBP += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("Spo2") = True Then
                                strSpo2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("PCO2") = True Then
                                strPCO2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("ETCO2") = True Then
                                strETCO2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "

                            End If
                            If paramData("HCO2") = True Then
                                strHCO2 += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("CVP") = True Then
                                strCVP += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("Ph") = True Then
                                strpH += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "


                            End If
                            If paramData("FHS") = True Then

                                strFHS += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "
                            End If
                            If paramData("RBS") = True Then
                                strRBS += "<set showvalue='0' value='' anchorRadius='0' anchorBorderThickness='0' /> "

                            End If
                        End If

                        ' lastHour remembers the slot just handled, so the next midnight line can
                        ' show the date of the day that has just ended.
                        lastHour = cmpdate
                        cmpdate = cmpdate.AddHours(1)

                    Next


                    sb.Append("</categories>")

                    sbTable.AppendLine("</table></div>")


                    If paramData("Temp") = True Then
                        strTemp += "</dataset>"
                    End If
                    If paramData("Pulse") = True Then
                        strPulse += "</dataset>"
                    End If
                    If paramData("Resp") = True Then
                        strResp += "</dataset>"
                    End If
                    If paramData("SBP") = True Then
                        strSBP += "</dataset>"
                    End If

                    If paramData("DBP") = True Then
                        strDBP += "</dataset>"
                    End If
                    If paramData("Spo2") = True Then
                        strSpo2 += "</dataset>"
                    End If
                    If paramData("PCO2") = True Then
                        strPCO2 += "</dataset>"
                    End If
                    If paramData("ETCO2") = True Then
                        strETCO2 += "</dataset>"

                    End If
                    If paramData("HCO2") = True Then
                        strHCO2 += "</dataset>"
                    End If
                    If paramData("CVP") = True Then
                        strCVP += "</dataset>"
                    End If
                    If paramData("Ph") = True Then
                        strpH += "</dataset>"


                    End If
                    If paramData("FHS") = True Then

                        strFHS += "</dataset>"
                    End If
                    If paramData("RBS") = True Then
                        strRBS += "</dataset>"

                    End If

                    ' Datasets are appended after the categories in a fixed order; the empty
                    ' strings of unselected series add nothing.
                    sb.Append(strTemp & strPulse & strResp & strSBP & strDBP & strSpo2 & strPCO2 & strETCO2 & strHCO2 & strCVP & strpH & strFHS & strRBS)

                    ' Trendlines draw the scale labels on the shared axis. This first group labels
                    ' 10 to 60 at their own heights, the scale respiration is plotted against.
                    sLegendRef = "  <trendlines>"
                    hournumerator = 10
                    start = 10
                    [end] = 60

                    For r As Integer = start To [end] Step hournumerator

                        sLegendRef += "<line displayvalue='" & r & "' startvalue='" & r & "' color='#3399FF' showOnTop='1' Thickness='1'  isTrendZone='1' showbelow='0' valueonright='0' />"


                    Next
                    startTemp = 33
                    endTemp = 45
                    cnt = 1
                    TempState = 80
                    start = 40
                    [end] = 230
                    ' Pulse labels 40 to 230 are drawn 30 lower, at heights 10 to 200, matching
                    ' the pulse shift. The loop step is fixed at 10 when the loop starts, even
                    ' though hournumerator grows inside it and serves as the height. So r = 40
                    ' sits at 10, r = 50 at 20, and so on for 20 lines.
                    For r As Integer = start To [end] Step hournumerator

                        sLegendRef += "<line displayvalue='" & r & "_______' startvalue='" & hournumerator & "' color='#D3471B' showOnTop='1' Thickness='1'  isTrendZone='1' />"
                        hournumerator = hournumerator + 10

                    Next
                    sLegendRef += "<line displayvalue='PULSE_______' startvalue='210' color='#D3471B' showOnTop='1' Thickness='0'  isTrendZone='1'  showbelow='0' valueonright='0'/>"
                    sLegendRef += "<line displayvalue='RESP' startvalue='70' color='#3399FF' showOnTop='1' Thickness='1'  isTrendZone='1'  showbelow='0' valueonright='0'/>"

                    ' Temperature labels 33 to 45 sit at heights 80, 90, … 200, the same mapping
                    ' the plotted temperatures use, so 37 is drawn at 120.
                    For r As Integer = startTemp To endTemp
                        sLegendRef += "<line displayvalue='" & r & " ' startvalue='" & TempState & "' color='#6D940A' showOnTop='1' Thickness='1'  isTrendZone='1' showbelow='0' valueonright='0'/>"
                        TempState = TempState + 10
                    Next
                    sLegendRef += "<line displayvalue='TEMP' startvalue='210' color='#6D940A' showOnTop='1' Thickness='1'  isTrendZone='1' showbelow='0' valueonright='0'/>"



                    sLegendRef += "  </trendlines>"
                    sb = sb.Append(sLegendRef)

                    ' The animation styles scale the canvas in from zero along both axes, and the
                    ' trendlines along the y axis, each with a duration of 5.
                    Dim strxmlstyle As String = ""
                    strxmlstyle = "<styles>"
                    strxmlstyle &= "<definition>"
                    strxmlstyle &= "<style name='MyXScaleAnim' type='ANIMATION' duration='5' start='0' param='_xscale' />"
                    strxmlstyle &= "<style name='MyYScaleAnim' type='ANIMATION' duration='5' start='0' param='_yscale' />"
                    strxmlstyle &= "</definition>"
                    strxmlstyle &= "<application>"
                    strxmlstyle &= "<apply toObject='Canvas' styles='MyXScaleAnim' />"
                    strxmlstyle &= "<apply toObject='Canvas' styles='MyYScaleAnim' />"
                    strxmlstyle &= "<apply toObject='trendlines' styles='MyYScaleAnim' />"

                    strxmlstyle &= "</application>"
                    strxmlstyle &= "</styles>"


                    sb = sb.Append(strxmlstyle)
                    sb = sb.Append("</graph>")

                End If

            End If
            ' The chart XML and the alert HTML are joined with "|". This happens only for "PNOTES"
            ' callers and only when an out-of-range row was listed; otherwise only the XML is
            ' returned.
            If panicPulseCell = True And paramData("CallFrom") = "PNOTES" Then
                Return sb.ToString() & "|" & sbTable.ToString()
            Else
                Return sb.ToString()
            End If


        Catch ex As Exception
            ' The log entry names the method and the request URL. The caller then gets an empty
            ' string, the same result as when there is nothing to chart.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Page method that builds a simpler multi-series line chart: one category per reading,
    ''' labelled with its full date and time, and raw values for each selected series with no
    ''' remapping onto a shared scale. It uses the same date filter, alert table and "|" return
    ''' format as TprChartGraph, and Page_Load calls it directly for the "PR" view. It has no Try
    ''' block, so a missing paramData key or a data error propagates to the caller.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Shared Function TprChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim _IPVitalSignsBLL As New Cylaza.Mediware.CAS.Domain.IPVitalSignsBLL
        Dim _HospitalBLL As New Cylaza.Mediware.CAS.Domain.HospitalBLL
        Dim dtVitals As DataTable
        Dim dtVitalsFilter As DataTable
        Dim sb As New Text.StringBuilder
        Dim sbTable As Text.StringBuilder
        Dim SettingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim HospitalSettingsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim panicTempCell As Boolean = False
        Dim panicPulseCell As Boolean = False
        Dim Frmdate As Date
        Dim Todate As Date
        Dim _GenFun As New GenFunction
        Dim strTemp As String = ""
        Dim strPulse As String = ""
        Dim strResp As String = ""
        Dim strSBP As String = ""
        Dim strDBP As String = ""
        Dim strSpo2 As String = ""
        Dim strPCO2 As String = ""
        Dim strETCO2 As String = ""
        Dim strHCO2 As String = ""
        Dim strCVP As String = ""
        Dim strpH As String = ""
        Dim strFHS As String = ""
        Dim strRBS As String = ""
        Dim FltInpNo As String = ""
        Dim strLegendToolti As String = ""
        dtVitalsFilter = New DataTable
        sbTable = New Text.StringBuilder
        panicPulseCell = False
        panicTempCell = False
        SettingsBLL = New Cylaza.Mediware.CAS.Domain.SettingsBLL
        HospitalSettingsDto = New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        _GenFun.CheckSession()
        HospitalSettingsDto = SettingsBLL.GetHospitalSettings()
        dtVitals = _IPVitalSignsBLL.GetDataForNursingStationVitals(paramData("IpNO"), 100, "")

        _GenFun.ConvertToDate(paramData("FromDate"), Frmdate, "dd/MM/yyyy")
        _GenFun.ConvertToDate(paramData("ToDate"), Todate, "dd/MM/yyyy")

        ' This is the same date window as in TprChartGraph: from the start of FromDate through the
        ' whole of ToDate, with no date condition for "PR" callers.
        If paramData("CallFrom") <> "PR" Then
            FltInpNo = "VTD_DATE >= '" & Frmdate & "' and VTD_DATE < '" & Todate.AddDays(1) & "'"
        End If
        ' The existence check comes before CopyToDataTable, because that call throws on an empty
        ' row set.
        If dtVitals.Select(FltInpNo).Count > 0 Then
            dtVitalsFilter = dtVitals.Select(FltInpNo, "VTD_DATE").CopyToDataTable

            If dtVitalsFilter.Select("Temperature<>0 or Pulse<>0 or Respiration<>0 or SBP<>0  or DBP<>0 or SPO2<>0 or PCO2<>0 or ETCO2<>0 or HCO3<>0 or CVP<>0 or RBS<>0 ").Length > 0 Then
                ' The root element is chart rather than graph, and point values are shown. The
                ' rest of the XML follows the same layout: categories first, then datasets.
                sb.Append("<chart palette='2'  hovercapbg='FFCCFF' toolTipBorder='FFFF99' divLineColor='FFFFFF' divLineAlpha='80' bgcolor='FFFFFF' showShadow='2' showValues='1' canvasBgColor='FFFFFF' canvasBorderColor='FFFFFF' canvasBorderThickness='1' canvasBaseColor='FFFFFF' zeroPlaneColor='FFFFFF' canvasBaseAlpha='50' divLineIsDashed='0' divLineDashLen='0' divLineDashGap='0' numberPrefix='' numberSuffix='' chartTopMargin='30' chartBottomMargin='40'  chartLeftMargin='40'  chartRightMargin='40' useRoundEdges='2' legendBorderAlpha='1' >")
                '-Alert icon Generation----------------
                If paramData("Temp") = True Then

                    strTemp = "<dataset seriesName='Temperature(" & IIf(HospitalSettingsDto.DefaultUnitOfTemp = "F", "F", "C") & ")' color='66FF33'>"
                End If
                If paramData("Pulse") = True Then
                    strPulse = "<dataset seriesName='Pulse(/min)' color='CC0000'>"
                End If
                If paramData("Resp") = True Then
                    strResp = "<dataset seriesName='Respiration(/min)' color='0099FF'>"
                End If
                If paramData("SBP") = True Then

                    strSBP = "<dataset seriesName='SBP(mmHg)' color='FF33FF'>"
                End If

                If paramData("DBP") = True Then
                    strDBP = "<dataset seriesName='DBP(mmHg)' color='CC9900'>"
                End If
                If paramData("Spo2") = True Then

                    strSpo2 = "<dataset seriesName='SPO2(%)' color='999999'>"
                End If
                If paramData("PCO2") = True Then
                    strPCO2 = "<dataset seriesName='PCO2(%)' color='993300'>"
                End If
                If paramData("ETCO2") = True Then
                    strETCO2 = "<dataset seriesName='ETCO2(%)' color='003300'>"
                End If
                If paramData("HCO2") = True Then
                    strHCO2 = "<dataset seriesName='HCO3(%)' color='FFCC66'>"
                End If
                If paramData("CVP") = True Then
                    strCVP = "<dataset seriesName='CVP(mm/H2O)' color='0033FF'>"
                End If
                If paramData("Ph") = True Then
                    strpH = "<dataset seriesName='pH' color='00FFFF'>"

                End If
                If paramData("FHS") = True Then

                    strFHS = "<dataset seriesName='FHS(bpm)' color='FF33CC'>"
                End If
                If paramData("RBS") = True Then
                    strRBS = "<dataset seriesName='GRBS(mg/dL)' color='8A2BE2'>"

                End If
                sb.Append("<categories>")
                sbTable.AppendLine("<label class='SubText' style='background-color: rgb(218, 14, 60);margin-left: 12px;'>Time Alert & Red flag</label>")
                sbTable.AppendLine("<div style='height: 350px;width:100%'>")
                sbTable.AppendLine("<table width='100%' class='CommonTable'>")
                If dtVitalsFilter.Select("(Temperature<TEMP_PANIC_MIN or Temperature>TEMP_PANIC_MAX) or (Pulse<PULSE_PANIC_MIN or Pulse>PULSE_PANIC_MAX)  or( Respiration<RESP_PANIC_MIN or Respiration>RESP_PANIC_MAX ) or (SBP<SBP_PANIC_MIN or SBP>SBP_PANIC_MAX)  or (DBP<DBP_PANIC_MIN or DBP>DBP_PANIC_MAX) or (SPO2<SPO2_PANIC_MIN and SPO2>SPO2_PANIC_MAX )").Length > 0 Then
                    panicTempCell = True
                End If
                Dim tempC As Double
                ' Only rows with a non-zero vital are charted, in time order. Each adds exactly
                ' one category and one set to each selected series, so the datasets stay aligned
                ' with the categories.
                For Each dr As DataRow In dtVitalsFilter.Select("Temperature<>0 or Pulse<>0 or Respiration<>0 or SBP<>0  or DBP<>0 or SPO2<>0 or PCO2<>0 or ETCO2<>0 or HCO3<>0 or CVP<>0 or RBS<>0", "VTD_DATE")
                    tempC = 0
                    ' In Fahrenheit mode, the FarenHeat column is used only when TEMPERATURE is
                    ' non-zero, so a missing reading stays 0; in Celsius mode, TEMPERATURE is used
                    ' directly.
                    If HospitalSettingsDto.DefaultUnitOfTemp = "F" Then
                        If Not dr("TEMPERATURE") = 0 Then
                            tempC = CDbl(dr("FarenHeat"))
                        End If
                    Else
                        tempC = CDbl(dr("TEMPERATURE"))
                    End If

                    ' Each reading is its own category, labelled dd/MM/yyyy hh:mm:ss tt.
                    sb.Append("<category Label='" & _GenFun.GetDateString(dr("VTD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "'/>")
                    If (((Not tempC = 0) And Not (dr("TEMP_PANIC_MAX") = 0)) And ((tempC < dr("TEMP_PANIC_MIN")) Or (tempC > dr("TEMP_PANIC_MAX")))) _
                                Or ((Not dr("Pulse") = 0 And Not dr("PULSE_PANIC_MAX") = 0) And ((dr("Pulse") < dr("PULSE_PANIC_MIN")) Or (dr("Pulse") > dr("PULSE_PANIC_MAX")))) _
                                Or ((Not dr("Respiration") = 0 And Not dr("RESP_PANIC_MAX") = 0) And ((dr("Respiration") < dr("RESP_PANIC_MIN")) Or (dr("Respiration") > dr("RESP_PANIC_MAX")))) _
                                Or ((Not dr("SBP") = 0 And Not dr("SBP_PANIC_MAX") = 0) And ((dr("SBP") < dr("SBP_PANIC_MIN")) Or (dr("SBP") > dr("SBP_PANIC_MAX")))) _
                                Or ((Not dr("DBP") = 0 And Not dr("DBP_PANIC_MAX") = 0) And ((dr("DBP") < dr("DBP_PANIC_MIN")) Or (dr("DBP") > dr("DBP_PANIC_MAX")))) _
                                Or ((Not dr("SPO2") = 0 And Not dr("SPO2_PANIC_MAX") = 0) And ((dr("SPO2") < dr("SPO2_PANIC_MIN")) Or (dr("SPO2") > dr("SPO2_PANIC_MAX")))) Then
                        ' The header row follows the same rule as in TprChartGraph, with
                        ' temperature compared in the displayed unit.
                        sbTable.AppendLine("<tr>")
                        sbTable.AppendLine("<th colspan='3'>" & _GenFun.GetDateString(dr("VTD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "</th>")
                        sbTable.AppendLine("</tr>")
                    End If
                    If paramData("Temp") = True Then
                        ' A temperature of 0 or below becomes an empty set, which leaves a gap in
                        ' the line.
                        If tempC > 0 Then
                            strTemp += "<set value='" & tempC & "' /> "
                        Else
                            strTemp += "<set value='' /> "
                        End If

                        If (Not dr("TEMP_PANIC_MIN") = 0 Or Not dr("TEMP_PANIC_MAX") = 0) AndAlso (Not tempC = 0 And (tempC < dr("TEMP_PANIC_MIN") Or tempC > dr("TEMP_PANIC_MAX"))) Then

                            panicPulseCell = True
                            sbTable.AppendLine("<tr>")
                            sbTable.AppendLine("<td>Temperature</td>")
                            sbTable.AppendLine("<td>:</td>")
                            sbTable.AppendLine("<td><b style='color:red;'>" & tempC & "</b> " & IIf(HospitalSettingsDto.DefaultUnitOfTemp = "F", "<sup>o</sup>F", "<sup>o</sup>C") & "</td>")
                            sbTable.AppendLine("</tr>")

                        End If


                    End If

                    '-----------------------
                    If paramData("Pulse") = True Then
                        ' Val parses the leading number of the value's text; a pulse of 0 or below
                        ' becomes an empty set. The respiration series below follows the same
                        ' rule.
                        If Val(dr("PULSE")) > 0 Then
                            strPulse = strPulse & "<set value='" & dr("PULSE") & "' /> "
                        Else
                            strPulse += "<set value='' /> "
                        End If

                        If (Not dr("PULSE_PANIC_MIN") = 0 Or Not dr("PULSE_PANIC_MAX") = 0) AndAlso (Not dr("Pulse") = 0 And (dr("PULSE") < dr("PULSE_PANIC_MIN") Or dr("PULSE") > dr("PULSE_PANIC_MAX"))) Then

                            panicPulseCell = True
                            sbTable.AppendLine("<tr>")
                            sbTable.AppendLine("<td>Pulse</td>")
                            sbTable.AppendLine("<td>:</td>")
                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("PULSE") & "</b> (/min)</td>")
                            sbTable.AppendLine("</tr>")

                        End If
                    End If
                    '------------------------
                    If paramData("Resp") = True Then
                        If Val(dr("RESPIRATION")) > 0 Then
                            strResp = strResp & "<set value='" & dr("RESPIRATION") & "' /> "
                        Else
                            strResp += "<set value='' /> "
                        End If

                        If (Not dr("RESP_PANIC_MIN") = 0 Or Not dr("RESP_PANIC_MAX") = 0) AndAlso (Not dr("Respiration") = 0 And (dr("RESPIRATION") < dr("RESP_PANIC_MIN") Or dr("RESPIRATION") > dr("RESP_PANIC_MAX"))) Then

                            panicPulseCell = True
                            sbTable.AppendLine("<tr>")
                            sbTable.AppendLine("<td>Respiration</td>")
                            sbTable.AppendLine("<td>:</td>")
                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("RESPIRATION") & "</b> (/min)</td>")
                            sbTable.AppendLine("</tr>")

                        End If
                    End If
                    '------------------------
                    If paramData("SBP") = True Then
                        ' SBP, DBP and SPO2 are written as they stand, with no zero check, so a 0
                        ' is plotted as a point at zero rather than as a gap.
                        strSBP = strSBP + "<set value='" & dr("SBP") & "' /> "


                        If (Not dr("SBP_PANIC_MIN") = 0 Or Not dr("SBP_PANIC_MAX") = 0) AndAlso (Not dr("SBP") = 0 And (dr("SBP") < dr("SBP_PANIC_MIN") Or dr("SBP") > dr("SBP_PANIC_MAX"))) Then

                            panicPulseCell = True
                            sbTable.AppendLine("<tr>")
                            sbTable.AppendLine("<td>SBP</td>")
                            sbTable.AppendLine("<td>:</td>")
                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("SBP") & "</b>  (mmHg)</td>")
                            sbTable.AppendLine("</tr>")

                        End If

                    End If
                    '--------------------------------------------------------------------------
                    If paramData("DBP") = True Then
                        strDBP = strDBP + "<set value='" & dr("DBP") & "' /> "


                        If (Not dr("DBP_PANIC_MIN") = 0 Or Not dr("DBP_PANIC_MAX") = 0) AndAlso (Not dr("DBP") = 0 And (dr("DBP") < dr("DBP_PANIC_MIN") Or dr("DBP") > dr("DBP_PANIC_MAX"))) Then

                            panicPulseCell = True
                            sbTable.AppendLine("<tr>")
                            sbTable.AppendLine("<td>DBP</td>")
                            sbTable.AppendLine("<td>:</td>")
                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("DBP") & "</b> (mmHg)</td>")
                            sbTable.AppendLine("</tr>")

                        End If

                    End If
                    '---------------------------------------------
                    If paramData("Spo2") = True Then
                        strSpo2 = strSpo2 & "<set value='" & dr("SPO2") & "' /> "

                        If (Not dr("SPO2_PANIC_MIN") = 0 Or Not dr("SPO2_PANIC_MAX") = 0) AndAlso (Not dr("SPO2") = 0 And (dr("SPO2") < dr("SPO2_PANIC_MIN") Or dr("SPO2") > dr("SPO2_PANIC_MAX"))) Then

                            panicPulseCell = True
                            sbTable.AppendLine("<tr>")
                            sbTable.AppendLine("<td>SPO2</td>")
                            sbTable.AppendLine("<td>:</td>")
                            sbTable.AppendLine("<td><b style='color:red;'>" & dr("SPO2") & "</b> (%)</td>")
                            sbTable.AppendLine("</tr>")

                        End If

                    End If
                    ' The remaining series are also written raw with no alert rows; the HCO2 flag
                    ' draws from the HCO3 column.
                    If paramData("PCO2") = True Then

                        strPCO2 = strPCO2 & "<set value='" & dr("PCO2") & "' /> "


                    End If
                    If paramData("ETCO2") = True Then

                        strETCO2 = strETCO2 & "<set value='" & dr("ETCO2") & "' /> "

                    End If
                    If paramData("HCO2") = True Then

                        strHCO2 = strHCO2 & "<set value='" & dr("HCO3") & "' /> "

                    End If
                    If paramData("CVP") = True Then

                        strCVP = strCVP & "<set value='" & dr("CVP") & "' /> "


                    End If
                    If paramData("Ph") = True Then
                        strpH = strpH & "<set value='" & dr("PH") & "' /> "

                    End If
                    If paramData("FHS") = True Then

                        strFHS = strFHS & "<set value='" & dr("FHS") & "' /> "

                    End If
                    If paramData("RBS") = True Then
                        strRBS = strRBS & "<set value='" & dr("RBS") & "' /> "
                    End If
                Next
                sb.Append("</categories>")
                sbTable.AppendLine("</table></div>")
                If paramData("Temp") = True Then
                    strTemp += "</dataset>"
                End If
                If paramData("Pulse") = True Then
                    strPulse += "</dataset>"
                End If
                If paramData("Resp") = True Then
                    strResp += "</dataset>"
                End If
                If paramData("SBP") = True Then

                    strSBP += "</dataset>"
                End If

                If paramData("DBP") = True Then
                    strDBP += "</dataset>"
                End If
                If paramData("Spo2") = True Then

                    strSpo2 += "</dataset>"
                End If
                If paramData("PCO2") = True Then
                    strPCO2 += "</dataset>"
                End If
                If paramData("ETCO2") = True Then
                    strETCO2 += "</dataset>"

                End If
                If paramData("HCO2") = True Then
                    strHCO2 += "</dataset>"
                End If
                If paramData("CVP") = True Then
                    strCVP += "</dataset>"
                End If
                If paramData("Ph") = True Then
                    strpH += "</dataset>"
                End If
                If paramData("FHS") = True Then

                    strFHS += "</dataset>"
                End If
                If paramData("RBS") = True Then
                    strRBS += "</dataset>"
                End If

                ' The datasets follow the categories in a fixed order, and the chart element is
                ' closed in the same append.
                sb.Append(strTemp & strPulse & strResp & strSBP & strDBP & strSpo2 & strPCO2 & strETCO2 & strHCO2 & strCVP & strpH & strFHS & strRBS & "</chart>")
            End If
        End If
        ' The return rule matches TprChartGraph: the alert HTML comes after "|" only for "PNOTES"
        ' callers with a listed out-of-range value. With no chartable rows, the result is an empty
        ' string.
        If panicPulseCell = True And paramData("CallFrom") = "PNOTES" Then
            Return sb.ToString() & "|" & sbTable.ToString()
        Else
            Return sb.ToString()
        End If

    End Function

#End Region


End Class
