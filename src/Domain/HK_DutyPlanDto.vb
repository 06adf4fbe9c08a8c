Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>A housekeeping duty plan (HK_DUTYPLAN) with its detail rows.</summary>
    Public Class HK_DutyPlanDto
        Public Property FromDate As Date
        Public Property ToDate As Date
        Public Property Remarks As String = ""
        ''' <summary>M monthly, W weekly, D daily.</summary>
        Public Property SheduleType As String = ""
        Public Property DPDetailsList As New List(Of HK_DutyPlanDetailDto)
    End Class
End Namespace
