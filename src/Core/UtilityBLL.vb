Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Shared utilities' business class; the housekeeping page only creates it.</summary>
    Public Class UtilityBLL
    End Class
End Namespace
