Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class OpConsultBLL
        ''' <summary>The doctor's consultation for the visit with that cancel flag; OpnKey 0 when there is none.</summary>
        Public Function GetOpConsultation(ByVal sVisitNo As String, ByVal sPtNo As String, ByVal sDoCode As String, ByVal sCancelYN As String) As OpConsultDto
            Dim oDto As New OpConsultDto
            oDto.OpnKey = CInt(If(DBHelper.ExecuteScalar("SELECT OPN_KEY FROM OP_CONSULT WHERE VISIT_NO = $1 AND PT_NO = $2 AND DO_CODE = $3 AND CANCEL_YN = $4", sVisitNo, sPtNo, sDoCode, sCancelYN), 0))
            Return oDto
        End Function

        Public Function SetAsBeingSeen(ByVal sPtNo As String, ByVal sVisitNo As String) As String
            Return DBHelper.ExecuteNonQuery("UPDATE OP_VISIT SET BEING_SEEN = 'Y' WHERE PT_NO = $1 AND VISIT_NO = $2", sPtNo, sVisitNo).ToString()
        End Function

        ''' <summary>Leaves this visit the only one of the doctor's visits today that is marked as being seen.</summary>
        Public Function BeingSeenVisitUpdate(ByVal sPtNo As String, ByVal sDoCode As String, ByVal sVisitNo As String) As String
            DBHelper.ExecuteNonQuery("UPDATE OP_VISIT SET BEING_SEEN = 'N' WHERE DO_CODE = $1 AND VISIT_DATE = CURRENT_DATE AND NOT (PT_NO = $2 AND VISIT_NO = $3)", sDoCode, sPtNo, sVisitNo)
            Return DBHelper.ExecuteNonQuery("UPDATE OP_VISIT SET BEING_SEEN = 'Y' WHERE DO_CODE = $1 AND PT_NO = $2 AND VISIT_NO = $3", sDoCode, sPtNo, sVisitNo).ToString()
        End Function

        ''' <summary>Status "S" stops the doctor's consultations from dtFrom to dtTo; any other status ends the open stop.
        ''' Returns the stop's serial number.</summary>
        Public Function StopConsultation(ByVal sStatus As String, ByVal sDoCode As String, ByVal sRemarks As String, ByVal dtFrom As Date, ByVal dtTo As Date) As String
            If sStatus = "S" Then
                Return Convert.ToString(DBHelper.ExecuteScalar("INSERT INTO CONSULT_STOP (DO_CODE, FROM_TIME, TO_TIME, REMARKS, STATUS) VALUES ($1, $2, $3, $4, 'S') RETURNING STOP_SLNO", sDoCode, dtFrom, dtTo, sRemarks))
            End If
            Return Convert.ToString(DBHelper.ExecuteScalar("UPDATE CONSULT_STOP SET STATUS = $2 WHERE DO_CODE = $1 AND STATUS = 'S' RETURNING STOP_SLNO", sDoCode, sStatus))
        End Function

        ''' <summary>The serial number of the doctor's open stop today, or "".</summary>
        Public Function CheckStoppedConsultation(ByVal sDoCode As String) As String
            Return Convert.ToString(DBHelper.ExecuteScalar("SELECT max(STOP_SLNO) FROM CONSULT_STOP WHERE DO_CODE = $1 AND STATUS = 'S' AND STOP_DATE = CURRENT_DATE", sDoCode))
        End Function
    End Class
End Namespace
