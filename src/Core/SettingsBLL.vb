Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class SettingsBLL
        Public Function GetDoctorSettings(ByVal sDoCode As String) As DoctorSettingsDto
            Dim oDto As New DoctorSettingsDto
            ' If no row is found, the dto keeps its defaults: Nothing, False, False.
            Dim dt As DataTable = DBHelper.GetDataTable("SELECT TOKEN_DISP_TV, HIDE_OP_RESULT_VIEW, DEFAULT_REF_TRANS_PATIENT FROM DOCTOR_MASTER WHERE DO_CODE = $1", sDoCode)
            If dt.Rows.Count > 0 Then
                ' Each Object is converted implicitly to the property's type, so a DBNull column
                ' would fail here.
                oDto.TokenDispTV = dt.Rows(0)("TOKEN_DISP_TV")
                oDto.HideOPResultView = dt.Rows(0)("HIDE_OP_RESULT_VIEW")
                oDto.DefaultRefTransPatient = dt.Rows(0)("DEFAULT_REF_TRANS_PATIENT")
            End If
            Return oDto
        End Function

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim oDto As New HospitalSettingsDto
            ' The settings come from a single row; an empty table leaves SimpleMode and a Nothing
            ' HideDrHomePageData.
            Dim dt As DataTable = DBHelper.GetDataTable("SELECT APPOINTMENT_MODE, HIDE_DR_HOME_PAGE_DATA FROM HOSPITAL_SETTINGS LIMIT 1")
            If dt.Rows.Count > 0 Then
                ' The integer column converts straight to the enum, so 1 becomes TokenMode.
                oDto.AppointmentMode = dt.Rows(0)("APPOINTMENT_MODE")
                oDto.HideDrHomePageData = dt.Rows(0)("HIDE_DR_HOME_PAGE_DATA")
            End If
            Return oDto
        End Function
    End Class
End Namespace
