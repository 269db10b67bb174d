''' <summary>The progress-notes panel's MELD and MELD-Na scores from the latest lab results of the settings' tests.</summary>
Public Class MeldTests
    Private Const Query As String = "CallFrom=PNOTES&pt_No=P1&IpNo=IP2&AdmitDate=10/12/2026&Title=Notes"

    ''' <summary>
    ''' Dates are relative to now so the ages stay fixed: creatinine is 4 days old, bilirubin is
    ''' from today, and INR and sodium are 3 days old. The 40-day-old creatinine checks that only
    ''' the latest result counts, and ALB is not one of the score's tests.
    ''' </summary>
    Private Shared Function Results(ByVal creatinine As String, ByVal bilirubin As String, ByVal inr As String) As String
        Return PageTests.Patient &
            "INSERT INTO LabResult VALUES ('P1', 'CREAT', 9.9, 'mg/dL', datetime('now', 'localtime', '-40 days'));" &
            "INSERT INTO LabResult VALUES ('P1', 'CREAT', " & creatinine & ", 'mg/dL', datetime('now', 'localtime', 'start of day', '-4 days', '+8 hours'));" &
            "INSERT INTO LabResult VALUES ('P1', 'TBIL', " & bilirubin & ", 'mg/dL', datetime('now', 'localtime', 'start of day', '+1 minutes'));" &
            "INSERT INTO LabResult VALUES ('P1', 'INR', " & inr & ", NULL, datetime('now', 'localtime', 'start of day', '-3 days'));" &
            "INSERT INTO LabResult VALUES ('P1', 'NA', 131, 'mmol/L', datetime('now', 'localtime', 'start of day', '-3 days'));" &
            "INSERT INTO LabResult VALUES ('P1', 'ALB', 2.0, 'g/dL', datetime('now', 'localtime', 'start of day'));"
    End Function

    <Fact>
    Public Sub ScoresFromLatestResultsWithTheirAge()
        FillDatabase(Results("1.6", "2.5", "1.6"))
        ' With creatinine 1.6, bilirubin 2.5, INR 1.6 and sodium 131, the scores are 20 and 24 in
        ' green, and each result's age is listed.
        Dim html As String = ProcessPage(Query)
        Assert.Contains("<span id=""lblMeld"" class=""MeldScore"">20</span>", html)
        Assert.Contains("<span id=""lblMeldNA"" class=""MeldScore"">24</span>", html)
        ' Creatinine and INR are reported by their whole days of age, while a result from today
        ' reads Considered Today.
        Assert.Contains("<b>Creatinine</b> (1.6 mg/dL) Considered older than <b>4</b> days", html)
        Assert.Contains("<b>Bilirubin</b> (2.5 mg/dL) Considered Today", html)
        Assert.Contains("<b>INR</b> (1.6 ) Considered older than <b>3</b> days", html)
        Assert.Contains("$('#DivMELDDet').show();", html)
        Assert.Contains("$('#lblMeld,#lblMeldNA').css({'background-color':'rgb(13, 152, 47)'});", html)
        ' hdnMeld is 1 here, and 0 when the results are missing.
        Assert.Contains("id=""hdnMeld"" type=""hidden"" value=""1""", html)
    End Sub

    <Fact>
    Public Sub ScoreAbove21IsRedUnder17OrMissingIsHidden()
        ' Higher results give 27, which the page colours red.
        FillDatabase(Results("2.4", "3.4", "1.9"))
        Dim html As String = ProcessPage(Query)
        Assert.Contains("<span id=""lblMeld"" class=""MeldScore"">27</span>", html)
        Assert.Contains("$('#lblMeld,#lblMeldNA').css({'background-color':'rgb(255, 64, 8)'});", html)

        ' Low results give 6, and the MELD panel is hidden with no details shown.
        FillDatabase(Results("0.5", "0.8", "1.0"))
        html = ProcessPage(Query)
        Assert.Contains("<span id=""lblMeld"" class=""MeldScore"">6</span>", html)
        Assert.Contains("$('#DivMeld').hide();", html)
        Assert.DoesNotContain("$('#DivMELDDet').show();", html)

        ' With only a creatinine and no bilirubin or INR, the score is empty, the MELD-Na panel is
        ' hidden and hdnMeld is 0.
        FillDatabase(PageTests.Patient & "INSERT INTO LabResult VALUES ('P1', 'CREAT', 2.4, 'mg/dL', '2026-12-11 08:00:00');")
        html = ProcessPage(Query)
        Assert.Contains("<span id=""lblMeld"" class=""MeldScore""></span>", html)
        Assert.Contains("$('#DivMeldNA').hide();", html)
        Assert.Contains("id=""hdnMeld"" type=""hidden"" value=""0""", html)
    End Sub
End Class
