Namespace Cylaza.Mediware.CAS.Domain
    Public Class ExternalAdmissionCancel
        Public Property PT_NO As String
        Public Property VisitNo As String
        ''' <summary>
        ''' EXT_SLNO as text, cast to int by the cancel query.
        ''' </summary>
        Public Property EXTSLNO As String
        Public Property DO_CODE As String
        Public Property RefDoCode As String
    End Class
End Namespace
