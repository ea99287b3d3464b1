Namespace Cylaza.Mediware.CAS.Core
    Public Class PhysiotherapyScheduleBLL
        ''' <summary>Adds today's schedule row for each of the physiotherapist's plans that covers today, once.</summary>
        Public Function PhysioTherapyAutoScheduleInsert(ByVal sDoCode As String, ByVal sDocType As String) As Boolean
            ' NOT EXISTS keeps this to one row per plan per day, so repeated calls on the same day
            ' add nothing. BETWEEN is inclusive, so a plan that starts or ends today counts.
            DBHelper.ExecuteNonQuery("INSERT INTO PHYSIO_SCHEDULE (PLAN_SLNO, PT_NO, DO_CODE, SCH_DATE) " &
                                     "SELECT P.PLAN_SLNO, P.PT_NO, P.DO_CODE, CURRENT_DATE FROM PHYSIO_PLAN P " &
                                     "WHERE P.DO_CODE = $1 AND CURRENT_DATE BETWEEN P.FROM_DATE AND P.TO_DATE AND NOT EXISTS " &
                                     "(SELECT 1 FROM PHYSIO_SCHEDULE S WHERE S.PLAN_SLNO = P.PLAN_SLNO AND S.SCH_DATE = CURRENT_DATE)", sDoCode)
            ' The result is always True; a database failure surfaces as an exception instead.
            Return True
        End Function
    End Class
End Namespace
