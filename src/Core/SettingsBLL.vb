Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class SettingsBLL
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim objSetting As New HospitalSettingsDto
            ' Only the first settings row is read. With no rows, the result keeps its defaults: an
            ' empty WebImagePath and AppointmentMode 0.
            Dim dt As DataTable = GetDataTable("SELECT HSC_WEBIMAGEPATH, HSC_APPOINTMENTMODE FROM HOSPITALSETTINGS")
            If dt.Rows.Count > 0 Then
                objSetting.WebImagePath = dt.Rows(0)("HSC_WEBIMAGEPATH").ToString
                ' When the text does not parse, TryParse sets AppointmentMode to 0. Both "1" and
                ' "Token" give Token.
                [Enum].TryParse(dt.Rows(0)("HSC_APPOINTMENTMODE").ToString, objSetting.AppointmentMode)
            End If
            Return objSetting
        End Function
    End Class
End Namespace
