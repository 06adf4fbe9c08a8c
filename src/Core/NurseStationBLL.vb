Namespace Cylaza.Sysatro.CAS.Core
    Public Class NurseStationBLL
        ''' <summary>OU_CODE, OUC_DESC of the outlet with that code and type (H: hospital outlet); the filters (leading AND) are appended.</summary>
        Public Function GetOutlets(ByVal outletCode As String, ByVal outletType As String, Optional ByVal filter As String = "", Optional ByVal filter2 As String = "") As DataTable
            Return DataAccess.GetDataTable("SELECT OU_CODE, OUC_DESC FROM OUTLET WHERE OU_CODE=@p0 AND OUC_TYPE=@p1 " & filter & " " & filter2, outletCode, outletType)
        End Function
    End Class
End Namespace
