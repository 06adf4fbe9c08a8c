Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>The hospital's settings, as SettingsBLL hands them to the pages.</summary>
    Public Class HospitalSettingsDto
    End Class
End Namespace
