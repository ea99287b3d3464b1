Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultDto
        ''' <summary>
        ''' The OPN_KEY found, or 0 when there is none.
        ''' </summary>
        Public Property OpnKey As Integer
    End Class
End Namespace
