Namespace Cylaza.Sysatro.CAS.Core
    Public Class SettingsBLL
        ''' <summary>
        ''' Hands back a new, empty settings object on each call; no database read happens.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Return New HospitalSettingsDto
        End Function
    End Class
End Namespace
