Namespace Cylaza.Mediware.CAS.Core
    Public Class CASettingsBLL
        ''' <summary>The triage level with that code, or all of them for "".</summary>
        Public Function LoadTriageMaster(ByVal sTriageCode As String) As DataTable
            Return DBHelper.GetDataTable("SELECT TRIAGE_DEFAULT AS TriageDefault, COLOR AS color, LEGEND_NAME AS LegendName, TRIAGE_NAME AS TriageName " &
                                         "FROM TRIAGE_MASTER WHERE $1 = '' OR TRIAGE_DEFAULT = $1", sTriageCode)
        End Function
    End Class
End Namespace
