Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalSettingsDto
        ''' <summary>
        ''' Values match the APPOINTMENT_MODE column; under mode 1, the tests expect the visit's own
        ''' token on the TV display.
        ''' </summary>
        Public Enum AppointmentModes
            SimpleMode = 0
            TokenMode = 1
        End Enum
        Public Property AppointmentMode As AppointmentModes
        Public Property HideDrHomePageData As String
    End Class
End Namespace
