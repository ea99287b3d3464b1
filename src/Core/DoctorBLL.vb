Namespace Cylaza.Mediware.CAS.Core
    Public Class DoctorBLL
        Public Function CheckCasualtyDoctor(ByVal sDoCode As String) As Boolean
            ' count(*) comes back as a bigint, hence CLng; an unknown code counts 0 and gives
            ' False.
            Return CLng(DBHelper.ExecuteScalar("SELECT count(*) FROM DOCTOR_MASTER WHERE DO_CODE = $1 AND CASUALTY_YN = 'Y'", sDoCode)) > 0
        End Function

        ''' <summary>Column DO_CODE: the user's default doctor.</summary>
        Public Function GetUserDefaultDoctor(ByVal sUserCode As String) As DataTable
            ' An unknown user gives zero rows; the column alias lets callers read
            ' Rows(0)("DO_CODE").
            Return DBHelper.GetDataTable("SELECT DEFAULT_DOCODE AS DO_CODE FROM USER_MASTER WHERE USER_CODE = $1", sUserCode)
        End Function
    End Class
End Namespace
