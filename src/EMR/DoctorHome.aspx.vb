Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI.HtmlControls

Partial Class EMR_DoctorHome
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Script calls this page method with the posted keys. It copies them into an admission record
    ''' for an empanelled patient and passes that record to the outpatient business layer. It
    ''' returns True once that call completes. It returns False when any step throws, including a
    ''' missing key, because Dictionary.Item raises KeyNotFoundException. The failure is logged
    ''' together with the request URL.
    ''' </summary>
    <WebMethod()>
    Public Shared Function EmpanellledAdmit(ByVal paramData As Dictionary(Of String, String)) As Boolean
        Dim _OutPatientBLL As New OutPatientBLL
        Dim _GenFun As New GenFunction
        Dim _EmpanelledAdmitDto As New EmpanelledAdmitDto
        Try
            _EmpanelledAdmitDto.PT_NO = paramData.Item("PTNo")
            _EmpanelledAdmitDto.DO_CODE = paramData.Item("DocCode")
            _EmpanelledAdmitDto.REF_DOCODE = paramData.Item("RefDocode")
            ' Val reads the leading numeric part and yields 0 for blank text, so "12y" becomes 12.
            ' Convert.ToInt32 then rounds the Double to the nearest even integer on a tie, so
            ' "2.5" gives 2 and "3.5" gives 4.
            _EmpanelledAdmitDto.DAY_AGE = Convert.ToInt32(Val(paramData.Item("DayAge")))
            _EmpanelledAdmitDto.MONTH_AGE = Convert.ToInt32(Val(paramData.Item("MonthAge")))
            _EmpanelledAdmitDto.YEAR_AGE = Convert.ToInt32(Val(paramData.Item("YearAge")))
            ' The admission date text must follow the day-first pattern "dd/MM/yyyy hh:mm tt",
            ' which uses a 12-hour clock and needs an AM/PM marker.
            _GenFun.ConvertToDate(paramData.Item("Admdate"), _EmpanelledAdmitDto.ADMIT_DATE, "dd/MM/yyyy hh:mm tt")
            _EmpanelledAdmitDto.BED_NO = paramData.Item("BedNo")
            _EmpanelledAdmitDto.REMARKS = paramData.Item("Remarks")
            _EmpanelledAdmitDto.VSCSlno = paramData.Item("VSCSlno")
            _OutPatientBLL.EmpanelledPatientAdmit(_EmpanelledAdmitDto)

        Catch ex As Exception
            Dim _GenFunction As New GenFunction
            _GenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sends a patient call to the waiting-area display. It reads the patient fields from the
    ''' request, may swap the posted token for the visit's serial number, looks up the doctor
    ''' session of the visit, and sends all of it through the outpatient layer. It returns the
    ''' layer's result, or a fixed apology when that result is empty. When anything throws it
    ''' returns an empty string, so the caller can tell a failure from an empty send.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SendTVDisplay(ByVal paramData As Dictionary(Of String, String)) As String

        Dim oOutpatientBLL As New OutPatientBLL
        Dim sResult As String = ""
        Dim _GenFun As New GenFunction
        Dim _DoctorSetDto As New DoctorSettingsDto
        Dim _HospitalSettingsDto As New HospitalSettingsDto
        Dim _SettingBll As New SettingsBLL
        Try
            Dim sPtNo As String = ""
            Dim sIPVNo As String = ""
            Dim sTokenno As String = ""
            Dim sGenderAge As String = ""
            Dim sPtName As String = ""
            Dim sVisitNo As String = ""
            Dim sDocSession As String = ""

            _HospitalSettingsDto = _SettingBll.GetHospitalSettings()
            ' Doctor settings are read for the DoCode held in the session, not for a code from the
            ' request, so this call depends on an active doctor session.
            _DoctorSetDto = _SettingBll.GetDoctorSettings(HttpContext.Current.Session("DoCode"))
            ' Each value is trimmed. A missing key throws KeyNotFoundException and a Nothing value
            ' throws on Trim, and both end in the catch.
            sPtNo = paramData.Item("ptno").Trim()
            sPtName = paramData.Item("ptname").Trim()
            sTokenno = paramData.Item("token").Trim()
            sGenderAge = paramData.Item("GenderAge").Trim()
            sVisitNo = paramData.Item("VisitNo").Trim()
            ' The posted token is kept unless two things hold: the hospital runs in a mode other
            ' than SimpleMode, and this doctor has TokenDispTV set to "Y". Only then is the token
            ' replaced by the visit's serial number.
            If _HospitalSettingsDto.AppointmentMode <> HospitalSettingsDto.AppointmentModes.SimpleMode And _DoctorSetDto.TokenDispTV = "Y" Then
                sTokenno = oOutpatientBLL.GetVisitSerialNo(sPtNo, sVisitNo)
                ' A serial number of "0" is treated as no token, so the display receives a blank
                ' token rather than 0.
                If sTokenno = "0" Then
                    sTokenno = ""
                End If
            End If
            sDocSession = oOutpatientBLL.GetVistDocSession(sPtNo, sVisitNo)

            sResult = oOutpatientBLL.SendTVDisplay(sPtNo, sPtName, sTokenno, sGenderAge, sDocSession)
            If sResult <> "" Then
                Return sResult
            Else
                Return "Sorry, something went wrong"
            End If
        Catch ex As Exception
            Dim _GenFunction As New GenFunction
            _GenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Records an external admission against a visit. Both dates are parsed with the day-first
    ''' pattern "dd/MM/yyyy". The visit, doctor, referring doctor and patient keys go straight from
    ''' the request to the patient layer, together with the fixed character "R". The layer's result
    ''' string is returned unchanged. Any exception, including a missing key, yields "Failed" and is
    ''' not logged.
    ''' </summary>
    <WebMethod()>
    Public Shared Function EMR_ExtAdmissionSave(ByVal paramData As Dictionary(Of String, String)) As String
        Dim _ptBLL As New PatientBLL
        Dim sResult As String
        Dim _GenFun As New GenFunction
        Try
            Dim DtAdmit As Date
            Dim DtVisit As Date
            _GenFun.ConvertToDate(paramData.Item("Admit_Date"), DtAdmit, "dd/MM/yyyy")
            _GenFun.ConvertToDate(paramData.Item("Visit_Date"), DtVisit, "dd/MM/yyyy")

            sResult = _ptBLL.PatientExternalAdmitSave(paramData.Item("Visit_No"), paramData.Item("Doc_Code"), "R"c, DtAdmit, paramData.Item("RefDoc_Code"), paramData.Item("PT_No"), DtVisit)
            Return sResult
        Catch ex As Exception
            Return "Failed"
        End Try

    End Function

    ''' <summary>
    ''' Cancels an external admission identified by patient, visit and admission serial number,
    ''' along with the treating and referring doctor codes. It returns True once the outpatient
    ''' layer's cancel call returns, without inspecting any outcome of that call. It returns False
    ''' when anything throws, and the exception is logged.
    ''' </summary>
    <WebMethod()>
    Public Shared Function ExternalAdmisionCancel(ByVal paramData As Dictionary(Of String, String)) As Boolean
        Dim _EmpanelBLL As New OutPatientBLL
        Dim _GenFun As New GenFunction
        Dim _CancelDto As New ExternalAdmissionCancel
        Try
            _CancelDto.PT_NO = paramData.Item("PtNo")
            _CancelDto.VisitNo = paramData.Item("VisitNo")
            _CancelDto.EXTSLNO = paramData.Item("AdmitSlno")
            _CancelDto.DO_CODE = paramData.Item("DocCode")
            _CancelDto.RefDoCode = paramData.Item("RefDocCode")
            _EmpanelBLL.EmpanelledAdmissionCancel(_CancelDto)
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Asks the patient layer whether this patient was referred for the given doctor and visit
    ''' date. The date is passed as the raw request string, whereas the external admission save
    ''' parses its dates. Any exception returns "Failed" without logging, so callers should treat
    ''' that text as an error marker distinct from the layer's own results.
    ''' </summary>
    <WebMethod()>
    Public Shared Function EMR_CheckRefrerrd(ByVal paramData As Dictionary(Of String, String)) As String
        Dim _ptBLL As New PatientBLL
        Dim sResult As String
        Try
            sResult = _ptBLL.PatientCheckReferred(paramData.Item("Doc_Code"), paramData.Item("PT_No"), paramData.Item("Visit_Date"))
            Return sResult
        Catch ex As Exception
            Return "Failed"
        End Try

    End Function

    ''' <summary>
    ''' Moves a patient's visit from the casualty doctor in the session to the logged-in user's
    ''' default doctor. The guards run in order, and the first that fails returns its message. The
    ''' casualty doctor must have no consultation for the visit yet, and the user must have a
    ''' default doctor. That doctor must differ from the casualty doctor and must have no visit for
    ''' the patient today. No consolidated bill may cover the two doctors. Only when every guard
    ''' passes is the change made and its result returned.
    ''' </summary>
    <WebMethod()>
    Public Shared Function ChangePtDoctor(ByVal paramData As Dictionary(Of String, String)) As String
        Try
            Dim _OpConsultDto As New OpConsultDto
            Dim _OpConsultBLL As New OpConsultBLL
            Dim _PatientBLL As New PatientBLL
            Dim _DoctorBLL As New DoctorBLL
            Dim sPTno As String = paramData.Item("PT_No")
            Dim sVisitNo As String = paramData.Item("Visit_No")
            Dim sCasualtyDOCode As String = HttpContext.Current.Session("DoCode")
            Dim sUserCode As String = HttpContext.Current.Session("UserCode")
            Dim dtDefaultdoctor As New DataTable
            Dim sDefaultdoctor As String = ""
            Dim sResult As String

            ' A consultation key of 0 is read as no consultation recorded by the casualty doctor
            ' for this visit; any other key blocks the change.
            _OpConsultDto = _OpConsultBLL.GetOpConsultation(sVisitNo, sPTno, sCasualtyDOCode, "N")
            If _OpConsultDto.OpnKey = 0 Then

                dtDefaultdoctor = _DoctorBLL.GetUserDefaultDoctor(sUserCode)

                ' Only the first row's DO_CODE is used. An empty table and a DBNull value both
                ' count as no default doctor.
                If dtDefaultdoctor.Rows.Count > 0 AndAlso Not IsDBNull(dtDefaultdoctor.Rows(0)("DO_CODE")) Then
                    sDefaultdoctor = dtDefaultdoctor.Rows(0)("DO_CODE")
                Else
                    Return "No default doctor set for user"
                End If

                If sDefaultdoctor = sCasualtyDOCode Then
                    Return "Default doctor cannot be same as casualty Doctor"
                End If

                If _PatientBLL.CheckIfPatientVisitForDoctorToday(sPTno, sDefaultdoctor) Then
                    Return "Visit already generated for default doctor"
                End If

                If _PatientBLL.CheckIfPatientConsolidatedBilled(sPTno, sCasualtyDOCode, sDefaultdoctor) Then
                    Return "Consolidate bill already generated, Change doctor is not permitted"
                End If

                ' The change itself is keyed by patient, visit, casualty doctor and user; the
                ' default doctor found above serves only the checks before this call.
                sResult = _PatientBLL.ChangePTDoctorFromCasualty(sPTno, sVisitNo, sCasualtyDOCode, sUserCode)
                Return sResult
            Else
                Return "Patient already consulted by doctor"
            End If


        Catch ex As Exception
            ' Exceptions here return a fixed text and are not logged.
            Return "Error while change"
        End Try

    End Function

    ''' <summary>
    ''' Marks a visit as being seen. The patient and visit numbers arrive as plain parameters rather
    ''' than a dictionary and are passed to the consultation layer, whose result is returned.
    ''' Exceptions are logged with the request URL.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SetAsBeingSeen(ByVal Ptno As String, ByVal VisitNo As String) As String
        Dim _GenFun As New GenFunction
        Dim sResult As String
        Try
            Dim _OpConsultBLL As New OpConsultBLL
            sResult = _OpConsultBLL.SetAsBeingSeen(Ptno, VisitNo)
            Return sResult
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the stopped-consultation serial number that the consultation layer finds for the
    ''' given doctor code. Page_Load runs the same lookup and writes the result into hdnStopSlno.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetConsultationConfirm(ByVal sData As Dictionary(Of String, String)) As String
        Dim _GenFun As New GenFunction

        Dim _OpConsultBLL As New OpConsultBLL
        Dim sStopSlno As String = ""
        Try
            sStopSlno = _OpConsultBLL.CheckStoppedConsultation(sData.Item("docode"))
            Return sStopSlno
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records a stop of consultation for a doctor. The from and to times must be 12-hour clock
    ''' strings with an AM/PM marker. They are passed with the status and remarks to the
    ''' consultation layer, and its result is returned.
    ''' </summary>
    <WebMethod()>
    Public Shared Function StopConsultation(ByVal paramData As Dictionary(Of String, String)) As String
        Dim _GenFun As New GenFunction
        Dim sResult As String
        Dim _OpConsultBLL As New OpConsultBLL
        Dim _stopfrom As Date
        Dim _stopTo As Date
        Try
            _GenFun.ConvertToTime(paramData.Item("StopFrom"), _stopfrom, "hh:mm tt")
            _GenFun.ConvertToTime(paramData.Item("StopTo"), _stopTo, "hh:mm tt")

            sResult = _OpConsultBLL.StopConsultation(paramData.Item("Status"), paramData.Item("docode"), paramData.Item("Remarks"), _stopfrom, _stopTo)

            Return sResult
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates the being-seen state of a patient visit for a doctor through the consultation layer.
    ''' The visit key is read as "Visitno" with a lowercase n, and this dictionary's default
    ''' comparer is case-sensitive, so script must send the key spelled exactly that way.
    ''' </summary>
    <WebMethod()>
    Public Shared Function EMRBeingSeenVisitUpdate(ByVal paramData As Dictionary(Of String, String)) As String

        Dim _OpConsultBLL As New OpConsultBLL
        Dim _GenFun As New GenFunction
        Dim sResult As String
        Try
            sResult = _OpConsultBLL.BeingSeenVisitUpdate(paramData.Item("PTNo"), paramData.Item("DocCode"), paramData.Item("Visitno"))
            Return sResult
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the automatic physiotherapy schedule insert for the session's doctor, but only when the
    ''' physiotherapy layer reports that doctor's type as "P". It returns the insert's outcome in
    ''' that case. For any other type it reaches End Function and returns the Boolean default False,
    ''' the same value given on an exception. Page_Load calls it on first load and ignores the
    ''' result.
    ''' </summary>
    Public Function PhysioAutoScheduleInsert() As Boolean
        Dim _PhysioScheduleBLL As New PhysiotherapyScheduleBLL
        Dim _PhysioBLL As New PhysiotherapyBLL
        Dim _GenFun As New GenFunction
        Dim sPhysioDoctype As String = ""
        Try
            sPhysioDoctype = _PhysioBLL.GetPhysioDocType(Session("DoCode"))
            If sPhysioDoctype = "P" Then
                If _PhysioScheduleBLL.PhysioTherapyAutoScheduleInsert(Session("DoCode"), sPhysioDoctype) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Styles the triage legend boxes from the triage master table. For each row it emits scripts
    ''' that colour, label, title and show the element whose id ends with that row's TriageDefault
    ''' value. For example, a row with TriageDefault "E" targets
    ''' DoctorContentPlaceHolder_divTriageE, which also gets white text. Page_Load calls this only
    ''' for casualty doctors.
    ''' </summary>
    Private Sub LoadTriage()
        Dim _GenFun As New GenFunction
        Try
            Dim objCASetting As New CASettingsBLL
            Dim dtTriage As New DataTable
            dtTriage = objCASetting.LoadTriageMaster("")
            ' When the lookup returns no rows, no script is emitted and the legend boxes stay as
            ' the markup defines them.
            If dtTriage.Rows.Count > 0 Then
                For Each drTriage As DataRow In dtTriage.Rows
                    _GenFun.RunScript(Me, "$('#DoctorContentPlaceHolder_divTriage" & drTriage.Item("TriageDefault") & "').css({'background-color':'" & drTriage.Item("color") & "','font-weight':'bold'});", False)
                    _GenFun.RunScript(Me, "$('#DoctorContentPlaceHolder_divTriage" & drTriage.Item("TriageDefault") & "').html('" & drTriage.Item("LegendName") & "');", False)
                    _GenFun.RunScript(Me, "$('#DoctorContentPlaceHolder_divTriage" & drTriage.Item("TriageDefault") & "').attr('title','Triage-" & drTriage.Item("TriageName") & "');", False)
                    _GenFun.RunScript(Me, "$('#DoctorContentPlaceHolder_divTriage" & drTriage.Item("TriageDefault") & "').show();", False)
                    If drTriage.Item("TriageDefault") = "E" Then
                        _GenFun.RunScript(Me, "$('#DoctorContentPlaceHolder_divTriage" & drTriage.Item("TriageDefault") & "').css('color','white');", False)
                    End If
                Next
            End If
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' On the first request only, it turns away the PR and PRSERVICE user codes with a
    ''' session-expired redirect and otherwise checks the session. It then copies three doctor
    ''' settings into hidden fields for script and applies a compact header layout when the hospital
    ''' hides home page data. Finally it runs the physiotherapy auto schedule. On every request,
    ''' postbacks included, it shows triage legends for a casualty doctor or hides the .radclass
    ''' elements otherwise. It also writes the stopped-consultation serial number into hdnStopSlno.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            If Not IsPostBack Then
                Dim _GenFunction As New GenFunction
                Dim _DoctorSetDto As New DoctorSettingsDto
                Dim _HospitalSettingsDto As New HospitalSettingsDto
                Dim _SettingBll As New SettingsBLL
                If Session("UserCode") = "PR" Or Session("UserCode") = "PRSERVICE" Then
                    ' Response.Redirect with default end-response ends the request through a
                    ' ThreadAbortException, so the rest of the block does not run. The outer catch
                    ' logs that exception before the runtime raises it again.
                    Response.Redirect("../ErrorForm.aspx?Message=Session Expired.")
                Else
                    _GenFunction.CheckSession()
                End If
                _DoctorSetDto = _SettingBll.GetDoctorSettings(Session("DoCode"))
                ' Any TokenDispTV value other than "N", including a blank one, sets the hidden
                ' field to "Y".
                If _DoctorSetDto.TokenDispTV = "N" Then
                    hdnTvToken.Value = "N"
                Else
                    hdnTvToken.Value = "Y"
                End If
                If _DoctorSetDto.HideOPResultView = True Then
                    hdnNotification.Value = "Y"
                Else
                    hdnNotification.Value = "N"
                End If
                If _DoctorSetDto.DefaultRefTransPatient = True Then
                    ' Assigning a Boolean to the hidden field's Value stores its string form,
                    ' "True" or "False", and script reads that text.
                    hdnDefaultRefTransCheck.Value = True
                Else
                    hdnDefaultRefTransCheck.Value = False
                End If
                _HospitalSettingsDto = _SettingBll.GetHospitalSettings()
                ' A setting of "Y" collapses the header, hides the search and date panels and
                ' clicks the in-patient menu; any other value just shows the date panel.
                If _HospitalSettingsDto.HideDrHomePageData = "Y" Then
                    _GenFunction.RunScript(Me, "$('#lblModuleTitle').css('margin-top','-36px');$('#lblHospital').css('margin-left','80px');$('#DivServerTime').css('right','10%');$('#mnuInPatients').click();$('#DivRightSummary').css('top','124px !important');$('#DivPatientSearch').hide();", True)
                    _GenFunction.RunScript(Me, "$('#DivProductLogo').css('height','46px');$('#DivProductLogo').css('width','100px');$('#DivTopMenu').css('top','15px');$('#DivNurseStation').css('top','47px');$('#DivTopHeader').css('height','46px');$('#imgProdLogo').css('height','40px');$('#tblIpList_filter').css('right','2.2%');$('#DivRightDate').hide();", True)

                Else
                    _GenFunction.RunScript(Me, "$('#DivRightDate').show();", True)
                End If
                PhysioAutoScheduleInsert()
            End If

            Dim GenFun As New GenFunction
            Dim _DoctorBLL As New DoctorBLL
            ' The doctor code here comes from the master page's hdnDocCode hidden field rather
            ' than the session, and this part runs on postbacks too. If the master has no such
            ' control, the cast fails and control passes to the catch.
            If _DoctorBLL.CheckCasualtyDoctor(CType(Page.Master.FindControl("hdnDocCode"), HtmlInputHidden).Value) Then
                LoadTriage()
            Else
                GenFun.RunScript(Me, "$('.radclass').hide();", False)
            End If
            '****Check if casualty doc has stopped consultation****
            Dim _OpConsultBLL As New OpConsultBLL
            ' The serial number is placed inside single quotes in the emitted script, so the
            ' hidden field receives it as text.
            Dim sStopSlno As String = _OpConsultBLL.CheckStoppedConsultation(CType(Page.Master.FindControl("hdnDocCode"), HtmlInputHidden).Value)
            GenFun.RunScript(Me, "$('#DoctorContentPlaceHolder_hdnStopSlno').val('" & sStopSlno & "');", False)
            '****Check if casualty doc has stopped consultation****
        Catch ex As Exception
            Dim _GenFunction As New GenFunction
            _GenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
