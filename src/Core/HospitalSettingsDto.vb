Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' The hospital's settings, as SettingsBLL.GetHospitalSettings reads them from HOSPITALSETTINGS.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Enum AppointmentModes
            Token
            Slot
            Duration
        End Enum

        Public Property AppointmentMode As AppointmentModes
        ''' <summary>The URL folder of the patient photos.</summary>
        Public Property WebImagePath As String = ""
        ''' <summary>How many decimals amounts are shown with.</summary>
        Public Property HospitalDecimal As Integer
    End Class
End Namespace
