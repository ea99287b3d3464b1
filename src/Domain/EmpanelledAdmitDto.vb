Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Each property fills the EXT_ADMISSION column of the same name; age is split into days,
    ''' months and years, for example 3, 2 and 41.
    ''' </summary>
    Public Class EmpanelledAdmitDto
        Public Property PT_NO As String
        Public Property DO_CODE As String
        Public Property REF_DOCODE As String
        Public Property DAY_AGE As Integer
        Public Property MONTH_AGE As Integer
        Public Property YEAR_AGE As Integer
        Public Property ADMIT_DATE As Date
        Public Property BED_NO As String
        Public Property REMARKS As String
        Public Property VSCSlno As String
    End Class
End Namespace
