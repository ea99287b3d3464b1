Namespace Cylaza.Mediware.CAS.Core
    Public Class PatientBLL
        ''' <summary>Records the doctor's referral of the patient for admission under the empanelled doctor. Returns its serial number.</summary>
        Public Function PatientExternalAdmitSave(ByVal sVisitNo As String, ByVal sDoCode As String, ByVal cStatus As Char, ByVal dtAdmit As Date, ByVal sRefDoCode As String, ByVal sPtNo As String, ByVal dtVisit As Date) As String
            Return Convert.ToString(DBHelper.ExecuteScalar("INSERT INTO EXT_ADMISSION (VISIT_NO, DO_CODE, STATUS, ADMIT_DATE, REF_DOCODE, PT_NO, VISIT_DATE) VALUES ($1, $2, $3, $4, $5, $6, $7) RETURNING EXT_SLNO",
                                                           sVisitNo, sDoCode, cStatus.ToString(), dtAdmit, sRefDoCode, sPtNo, dtVisit.Date))
        End Function

        ''' <summary>"Y" when the doctor has a referral of the patient, not cancelled, on the visit date (dd/MM/yyyy).</summary>
        Public Function PatientCheckReferred(ByVal sDoCode As String, ByVal sPtNo As String, ByVal sVisitDate As String) As String
            Dim dtVisit As Date
            Call New GenFunction().ConvertToDate(sVisitDate, dtVisit, "dd/MM/yyyy")
            Dim lCount As Long = DBHelper.ExecuteScalar("SELECT count(*) FROM EXT_ADMISSION WHERE DO_CODE = $1 AND PT_NO = $2 AND VISIT_DATE = $3 AND STATUS = 'R' AND CANCEL_YN = 'N'", sDoCode, sPtNo, dtVisit)
            Return If(lCount > 0, "Y", "N")
        End Function

        Public Function CheckIfPatientVisitForDoctorToday(ByVal sPtNo As String, ByVal sDoCode As String) As Boolean
            Return CLng(DBHelper.ExecuteScalar("SELECT count(*) FROM OP_VISIT WHERE PT_NO = $1 AND DO_CODE = $2 AND VISIT_DATE = CURRENT_DATE", sPtNo, sDoCode)) > 0
        End Function

        ''' <summary>A consolidated bill today for the patient under either doctor.</summary>
        Public Function CheckIfPatientConsolidatedBilled(ByVal sPtNo As String, ByVal sCasualtyDoCode As String, ByVal sDefaultDoCode As String) As Boolean
            Return CLng(DBHelper.ExecuteScalar("SELECT count(*) FROM CONSOLIDATED_BILL WHERE PT_NO = $1 AND DO_CODE IN ($2, $3) AND BILL_DATE = CURRENT_DATE", sPtNo, sCasualtyDoCode, sDefaultDoCode)) > 0
        End Function

        ''' <summary>Moves the casualty visit to the user's default doctor.</summary>
        Public Function ChangePTDoctorFromCasualty(ByVal sPtNo As String, ByVal sVisitNo As String, ByVal sCasualtyDoCode As String, ByVal sUserCode As String) As String
            Dim sDefaultDoCode As String = Convert.ToString(New DoctorBLL().GetUserDefaultDoctor(sUserCode).Rows(0)("DO_CODE"))
            DBHelper.ExecuteNonQuery("UPDATE OP_VISIT SET DO_CODE = $1 WHERE PT_NO = $2 AND VISIT_NO = $3 AND DO_CODE = $4", sDefaultDoCode, sPtNo, sVisitNo, sCasualtyDoCode)
            Return "Patient moved to doctor " & sDefaultDoCode
        End Function
    End Class
End Namespace
