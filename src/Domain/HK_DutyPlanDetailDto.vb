Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>A row of a duty plan (HK_DUTYPLANDETL): an employee's shift on a location or a bed.</summary>
    Public Class HK_DutyPlanDetailDto
        Public Property EmployeeCode As String = ""
        Public Property ShiftCode As String = ""
        ''' <summary>NON, or the weekly off day: SUN ... SAT.</summary>
        Public Property sWeakelyOff As String = ""
        Public Property HospLocationCode As String = ""
        Public Property sBldCode As String = ""
        Public Property sFlCode As String = ""
        Public Property BedCode As String = ""
        Public Property NSCode As String = ""
    End Class
End Namespace
