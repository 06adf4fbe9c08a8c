Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>A facility of the hospital.</summary>
    Public Class FacilityDto
    End Class
End Namespace
