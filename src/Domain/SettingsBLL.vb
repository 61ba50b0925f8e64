Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL
        ''' <summary>
        ''' The hospital's settings from the HOSPITALSETTINGS row.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim settings As New HospitalSettingsDto
            Dim table As DataTable = DataAccess.GetDataTable("SELECT HSC_APPOINTMENTMODE, HSC_WEBIMAGEPATH, HSN_DECIMAL FROM HOSPITALSETTINGS")
            ' With no HOSPITALSETTINGS row, the DTO comes back with its default values and no
            ' error is raised.
            If table.Rows.Count > 0 Then
                ' Only the first row is read; any further rows are ignored.
                Dim row As DataRow = table.Rows(0)
                ' The stored text is matched to an enum member name with case ignored.
                settings.AppointmentMode = CType([Enum].Parse(GetType(HospitalSettingsDto.AppointmentModes), row("HSC_APPOINTMENTMODE").ToString(), True), HospitalSettingsDto.AppointmentModes)
                settings.WebImagePath = row("HSC_WEBIMAGEPATH").ToString()
                ' CInt throws on a null HSN_DECIMAL, and that exception reaches the caller.
                settings.HospitalDecimal = CInt(row("HSN_DECIMAL"))
            End If
            Return settings
        End Function
    End Class
End Namespace
