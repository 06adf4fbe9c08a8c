Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Laundry's business class; the housekeeping page only creates it.</summary>
    Public Class LaundryBLL
    End Class
End Namespace
