Imports System.Text.RegularExpressions
Imports Xunit

Public Class HomePageTests
    <Fact>
    Public Sub WithoutASessionOrAsPrThePageEndsOnErrorForm()
        ' Without signing in, the request is redirected to ErrorForm with the session message.
        Dim oPage = New Site().Open("EMR/DoctorHome.aspx")
        Assert.Contains("/ErrorForm.aspx", oPage.Url)
        Assert.Contains("Session Expired.", oPage.Html)
        ' Signing in with user code "PR" also ends on ErrorForm.
        Assert.Contains("/ErrorForm.aspx", New Site().SignIn("PR", "D1").Url)
    End Sub

    <Fact>
    Public Sub SigningInOpensThePageForTheDoctor()
        Dim oPage = New Site().SignIn("U1", "D1")
        Assert.EndsWith("/EMR/DoctorHome.aspx", oPage.Url)
        ' The hidden field carries the doctor code from the session.
        Assert.Contains("hdnDocCode"" type=""hidden"" value=""D1""", oPage.Html)
    End Sub

    <Fact>
    Public Sub TheDoctorsSettingsFillTheHiddenFields()
        Dim Fields = Function(sDoCode As String)
                         Dim sHtml As String = New Site().SignIn("U1", sDoCode).Html
                         ' Picks the value of each hidden field whose id ends in "_" plus the
                         ' name; \w* lets an empty value match as "".
                         Return String.Join(",", {"hdnTvToken", "hdnNotification", "hdnDefaultRefTransCheck"}.Select(Function(sId) Regex.Match(sHtml, "_" & sId & """ type=""hidden"" value=""(\w*)").Groups(1).Value))
                     End Function
        ' TOKEN_DISP_TV 'N' shows as "N", HIDE_OP_RESULT_VIEW true shows as "Y" in
        ' hdnNotification, and the referral flag shows as "True".
        Assert.Equal("N,Y,True", Fields(Site.NewDoctor("TOKEN_DISP_TV = 'N', HIDE_OP_RESULT_VIEW = true, DEFAULT_REF_TRANS_PATIENT = true")))
        Assert.Equal("Y,N,False", Fields("D1"))
        ' An unknown doctor code gets the same values as D1.
        Assert.Equal("Y,N,False", Fields(Site.NewCode("UNKNOWN")))
    End Sub

    <Fact>
    Public Sub ACasualtyDoctorSeesTheTriageLegendAndOthersDoNot()
        Dim sHtml As String = New Site().SignIn("U1", Site.NewDoctor("CASUALTY_YN = 'Y'")).Html
        ' A casualty doctor sees all five triage divs; only E also gets white text.
        For Each sCode As String In {"I", "O", "W", "D", "E"}
            Assert.Contains("divTriage" & sCode & "').show();", sHtml)
            Assert.Equal(sCode = "E", sHtml.Contains("divTriage" & sCode & "').css('color','white');"))
        Next
        ' The expected legend is built from the E row of TRIAGE_MASTER, so the test follows
        ' whatever that row holds.
        Dim sRow() As String = Site.Sql("SELECT COLOR || '|' || LEGEND_NAME || '|' || TRIAGE_NAME FROM TRIAGE_MASTER WHERE TRIAGE_DEFAULT = 'E'").Split("|"c)
        Dim sDiv As String = "$('#DoctorContentPlaceHolder_divTriageE')"
        Assert.Contains(sDiv & ".css({'background-color':'" & sRow(0) & "','font-weight':'bold'});" & sDiv & ".html('" & sRow(1) & "');" & sDiv & ".attr('title','Triage-" & sRow(2) & "');", sHtml)
        ' The radclass elements stay visible for the casualty doctor and are hidden for D1.
        Assert.DoesNotContain("$('.radclass').hide();", sHtml)
        Assert.Contains("$('.radclass').hide();", New Site().SignIn("U1", "D1").Html)
    End Sub

    <Fact>
    Public Sub TheHospitalSettingHidesOrShowsTheHomeData()
        ' The Finally resets the flag to 'N', since the settings row is shared.
        Try
            Site.Sql("UPDATE HOSPITAL_SETTINGS SET HIDE_DR_HOME_PAGE_DATA = 'Y'")
            Dim sHtml As String = New Site().SignIn("U1", "D1").Html
            Assert.Contains("$('#DivPatientSearch').hide();", sHtml)
            Assert.Contains("$('#DivRightDate').hide();", sHtml)
        Finally
            Site.Sql("UPDATE HOSPITAL_SETTINGS SET HIDE_DR_HOME_PAGE_DATA = 'N'")
        End Try
        ' With the flag at 'N', the date area is shown.
        Assert.Contains("$('#DivRightDate').show();", New Site().SignIn("U1", "D1").Html)
    End Sub

    <Fact>
    Public Sub APhysiotherapistGetsTodaysScheduleForCurrentPlansOnce()
        Dim sPhysio As String = Site.NewDoctor("PHYSIO_TYPE = 'P'")
        ' Offsets are in days from today: -1 to 1 covers today, -9 to -1 ended yesterday, and D1's
        ' 0 to 0 covers today but belongs to another doctor.
        Dim NewPlan = Function(sDoCode As String, iFrom As Integer, iTo As Integer) Site.Sql("INSERT INTO PHYSIO_PLAN (PT_NO, DO_CODE, FROM_DATE, TO_DATE) VALUES ('P1', $1, CURRENT_DATE + $2, CURRENT_DATE + $3) RETURNING PLAN_SLNO", sDoCode, iFrom, iTo)
        Dim sPlans() As String = {NewPlan(sPhysio, -1, 1), NewPlan(sPhysio, -9, -1), NewPlan("D1", 0, 0)}
        Dim oSite As New Site
        oSite.SignIn("U1", sPhysio)
        ' Signing in already opened the home page, so this second load shows that no second
        ' schedule row is added.
        oSite.Open("EMR/DoctorHome.aspx")
        ' Signing in as D1 does not schedule D1's plan, which is why its count stays 0.
        Call New Site().SignIn("U1", "D1")
        Assert.Equal({"1", "0", "0"}, sPlans.Select(Function(sPlan) Site.Sql("SELECT count(*) FROM PHYSIO_SCHEDULE WHERE PLAN_SLNO = $1::int AND SCH_DATE = CURRENT_DATE", sPlan)))
    End Sub
End Class
