Namespace Cylaza.Mediware.CAS.Domain
    Public Class DoctorSettingsDto
        ''' <summary>
        ''' Text flag, stored as 'Y' or 'N' in the tests.
        ''' </summary>
        Public Property TokenDispTV As String
        Public Property HideOPResultView As Boolean
        Public Property DefaultRefTransPatient As Boolean
    End Class
End Namespace
