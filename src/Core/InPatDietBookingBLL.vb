Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Diet lists of the in-patients' diet booking; a search text matches anywhere in the description, and the filters (leading AND) are appended.</summary>
    Public Class InPatDietBookingBLL
        Public Function GetDietTypeList(ByVal search As String, Optional ByVal filter As String = "") As DataTable
            Return DataAccess.GetDataTable("SELECT DT_CODE AS DietCode, DTC_DESC AS DietDesc FROM DIETTYPE WHERE upper(DTC_DESC) LIKE '%' || upper(@p0) || '%' " & filter & " ORDER BY DTC_DESC", search)
        End Function

        ''' <summary>The supply times of the diet type, or all where dietCode is empty.</summary>
        Public Function GetSupplyTimeList(ByVal search As String, ByVal dietCode As String, Optional ByVal filter As String = "", Optional ByVal filter2 As String = "") As DataTable
            Return DataAccess.GetDataTable("SELECT ST_CODE AS SuplyCode, STC_DESC AS SuplyTimDesc FROM SUPPLYTIME WHERE upper(STC_DESC) LIKE '%' || upper(@p0) || '%' AND (@p1='' OR DT_CODE=@p1) " & filter & " " & filter2 & " ORDER BY STC_DESC", search, dietCode)
        End Function

        Public Function GetExtraFoodTypeList(ByVal search As String, Optional ByVal filter As String = "", Optional ByVal filter2 As String = "", Optional ByVal filter3 As String = "") As DataTable
            Return DataAccess.GetDataTable("SELECT FD_CODE AS FdCode, FDC_DESC AS FdDesc FROM EXTRAFOOD WHERE upper(FDC_DESC) LIKE '%' || upper(@p0) || '%' " & filter & " " & filter2 & " " & filter3 & " ORDER BY FDC_DESC", search)
        End Function
    End Class
End Namespace
