Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>In-patients' business class; the housekeeping page only creates it.</summary>
    Public Class InPatientBLL
    End Class
End Namespace
