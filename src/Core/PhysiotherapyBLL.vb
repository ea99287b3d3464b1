Namespace Cylaza.Mediware.CAS.Core
    Public Class PhysiotherapyBLL
        ''' <summary>"P" for a physiotherapist, "" otherwise.</summary>
        Public Function GetPhysioDocType(ByVal sDoCode As String) As String
            ' An unknown doctor or a NULL PHYSIO_TYPE gives "".
            Return Convert.ToString(DBHelper.ExecuteScalar("SELECT PHYSIO_TYPE FROM DOCTOR_MASTER WHERE DO_CODE = $1", sDoCode))
        End Function
    End Class
End Namespace
