Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalSettingsDto
        ''' <summary>
        ''' Token is 1, so the default value 0 names no mode.
        ''' </summary>
        Public Enum AppointmentModes
            Token = 1
        End Enum

        Public Property WebImagePath As String = ""
        Public Property AppointmentMode As AppointmentModes
    End Class
End Namespace
