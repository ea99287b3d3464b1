Imports Xunit

Public Class ConsultationTests
    ''' <summary>
    ''' Inserts the visit straight into the database with fresh codes, so tests don't collide;
    ''' DOC_SESSION is always 'Evening'.
    ''' </summary>
    Private Shared Function NewVisit(ByVal sDoCode As String, Optional ByVal iToken As Integer = 0, Optional ByVal sBeingSeen As String = "N") As (PtNo As String, VisitNo As String)
        Dim oVisit = (Site.NewCode("P"), Site.NewCode("V"))
        Site.Sql("INSERT INTO OP_VISIT (PT_NO, VISIT_NO, DO_CODE, TOKEN_NO, DOC_SESSION, BEING_SEEN) VALUES ($1, $2, $3, $4, 'Evening', $5)", oVisit.Item1, oVisit.Item2, sDoCode, iToken, sBeingSeen)
        Return oVisit
    End Function

    <Fact>
    Public Sub SetAsBeingSeenMarksTheVisit()
        Dim oVisit = NewVisit("D1")
        ' "1" is the affected row count that SetAsBeingSeen returns as text.
        Assert.Equal("1", New Site().PageMethod("SetAsBeingSeen", New With {.Ptno = oVisit.PtNo, .VisitNo = oVisit.VisitNo}))
        Assert.Equal("Y", Site.Sql("SELECT BEING_SEEN FROM OP_VISIT WHERE VISIT_NO = $1", oVisit.VisitNo))
    End Sub

    <Fact>
    Public Sub BeingSeenVisitUpdateLeavesOnlyTheChosenVisitMarked()
        ' A fresh doctor means no other test's visits take part in the being-seen reset.
        Dim sDoCode As String = Site.NewDoctor()
        ' This visit is already marked, so the test shows that the update clears it.
        NewVisit(sDoCode, 0, "Y")
        Dim oChosen = NewVisit(sDoCode)
        Assert.Equal("1", New Site().ParamData("EMRBeingSeenVisitUpdate", "PTNo", oChosen.PtNo, "DocCode", sDoCode, "Visitno", oChosen.VisitNo))
        ' string_agg returns just the chosen visit number, with no comma, only when it is the
        ' single visit still marked.
        Assert.Equal(oChosen.VisitNo, Site.Sql("SELECT string_agg(VISIT_NO, ',') FROM OP_VISIT WHERE DO_CODE = $1 AND BEING_SEEN = 'Y'", sDoCode))
    End Sub

    <Fact>
    Public Sub SendTVDisplayQueuesTheVisitsTokenInTokenMode()
        ' Token display is on. In simple mode (0), the posted token "T9" is stored; in token mode
        ' (1), the visit's TOKEN_NO is stored, and a token of 0 shows as empty.
        Dim sDoCode As String = Site.NewDoctor("TOKEN_DISP_TV = 'Y'")
        Dim oSite As New Site
        oSite.SignIn("U1", sDoCode)
        Dim Send = Function(iToken As Integer)
                       Dim oVisit = NewVisit(sDoCode, iToken)
                       Assert.Equal("Sent to TV display", oSite.ParamData("SendTVDisplay", "ptno", oVisit.PtNo, "ptname", "Asha", "token", "T9", "GenderAge", "F/30", "VisitNo", oVisit.VisitNo))
                       ' DOC_SESSION comes from the visit row, not from the post.
                       Return Site.Sql("SELECT TOKEN_NO || '|' || DOC_SESSION FROM TV_DISPLAY WHERE PT_NO = $1", oVisit.PtNo)
                   End Function
        Assert.Equal("T9|Evening", Send(7))
        ' The Finally puts mode 0 back, since every test shares the one HOSPITAL_SETTINGS row.
        Try
            Site.Sql("UPDATE HOSPITAL_SETTINGS SET APPOINTMENT_MODE = 1")
            Assert.Equal({"7|Evening", "|Evening"}, {Send(7), Send(0)})
        Finally
            Site.Sql("UPDATE HOSPITAL_SETTINGS SET APPOINTMENT_MODE = 0")
        End Try
    End Sub

    <Fact>
    Public Sub StopAndResumeConsultation()
        Dim sDoCode As String = Site.NewDoctor()
        Dim oSite As New Site
        oSite.SignIn("U1", sDoCode)
        Dim Confirm = Function() oSite.PageMethod("GetConsultationConfirm", New With {.sData = New Dictionary(Of String, String) From {{"docode", sDoCode}}})
        ' The stop is posted as 12-hour times and stored as 14:30:00; the apostrophe in the
        ' remarks is stored as given.
        Dim sSlno As String = oSite.ParamData("StopConsultation", "Status", "S", "docode", sDoCode, "Remarks", "it's lunch", "StopFrom", "01:00 PM", "StopTo", "02:30 PM")
        Assert.Equal(sSlno, Confirm())
        ' The home page copies the open stop's serial into hdnStopSlno through its startup script.
        Assert.Contains("hdnStopSlno').val('" & sSlno & "');", oSite.Open("EMR/DoctorHome.aspx").Html)
        Assert.Equal("it's lunch 14:30:00", Site.Sql("SELECT concat_ws(' ', REMARKS, TO_TIME::time) FROM CONSULT_STOP WHERE STOP_SLNO = $1::int", sSlno))
        ' Any status other than "S" ends the open stop and returns that same serial.
        Assert.Equal(sSlno, oSite.ParamData("StopConsultation", "Status", "R", "docode", sDoCode, "Remarks", "", "StopFrom", "", "StopTo", ""))
        ' Once the stop is resumed, there is no open stop, so the confirm check answers "".
        Assert.Equal("", Confirm())
        Assert.Contains("hdnStopSlno').val('');", oSite.Open("EMR/DoctorHome.aspx").Html)
    End Sub

    <Fact>
    Public Sub ChangePtDoctorGivesEachOfItsAnswers()
        Dim sCasualty As String = Site.NewDoctor("CASUALTY_YN = 'Y'")
        Dim sSameUser As String = Site.NewCode("U")
        ' This user's default doctor is the casualty doctor itself, which triggers the same-doctor
        ' answer.
        Site.Sql("INSERT INTO USER_MASTER VALUES ($1, $2)", sSameUser, sCasualty)
        ' The session's codes count, not the posted ones.
        Dim Change = Function(oVisit As (PtNo As String, VisitNo As String), sUserCode As String)
                         Dim oSite As New Site
                         oSite.SignIn(sUserCode, sCasualty)
                         ' The posted Doc_Code and UserCode stay fixed, so only the signed-in user
                         ' changes the outcome.
                         Return oSite.ParamData("ChangePtDoctor", "PT_No", oVisit.PtNo, "Visit_No", oVisit.VisitNo, "Doc_Code", "D1", "UserCode", "U1")
                     End Function
        ' A fresh user code has no USER_MASTER row, so there is no default doctor.
        Assert.Equal("No default doctor set for user", Change(NewVisit(sCasualty), Site.NewCode("U")))
        Assert.Equal("Default doctor cannot be same as casualty Doctor", Change(NewVisit(sCasualty), sSameUser))

        ' Each of these visits gets one obstacle of its own, and the last gets none, so every
        ' answer is checked separately; U1's default doctor is D1.
        Dim oVisited = NewVisit(sCasualty), oBilled = NewVisit(sCasualty), oConsulted = NewVisit(sCasualty), oMoved = NewVisit(sCasualty)
        ' A second visit of the same patient with D1 counts as an existing visit for the default
        ' doctor.
        Site.Sql("INSERT INTO OP_VISIT (PT_NO, VISIT_NO, DO_CODE) VALUES ($1, 'V', 'D1')", oVisited.PtNo)
        ' A consolidated bill under the casualty doctor blocks the move.
        Site.Sql("INSERT INTO CONSOLIDATED_BILL (PT_NO, DO_CODE) VALUES ($1, $2)", oBilled.PtNo, sCasualty)
        Site.Sql("INSERT INTO OP_CONSULT (PT_NO, VISIT_NO, DO_CODE) VALUES ($1, $2, $3)", oConsulted.PtNo, oConsulted.VisitNo, sCasualty)
        Assert.Equal("Visit already generated for default doctor", Change(oVisited, "U1"))
        Assert.Equal("Consolidate bill already generated, Change doctor is not permitted", Change(oBilled, "U1"))
        Assert.Equal("Patient already consulted by doctor", Change(oConsulted, "U1"))
        Assert.Equal("Patient moved to doctor D1", Change(oMoved, "U1"))
        ' Only the unblocked visit has its doctor changed to D1.
        Assert.Equal("D1", Site.Sql("SELECT DO_CODE FROM OP_VISIT WHERE VISIT_NO = $1", oMoved.VisitNo))
    End Sub
End Class
