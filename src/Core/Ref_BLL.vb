Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Reference data's business class; the housekeeping page only creates it.</summary>
    Public Class Ref_BLL
    End Class
End Namespace
