Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Housekeeping: beds and locations with their cleaning status, and the duty plans of the housekeeping staff.
    ''' The filters are SQL that the pages build; they are appended as they are.
    ''' </summary>
    Public Class HouseKeepingBLL
        ' The latest cleaning request (HK_CLEANREQ) of a bed or a location.
        Private Const LatestRequest As String = " ORDER BY REQ_DATE DESC, REQ_SLNO DESC LIMIT 1"

        ''' <summary>The beds, of one station where nsCode isn't empty, ordered by station, then bed number.</summary>
        Public Function GetBedDet(ByVal bedCode As String, ByVal nsCode As String, ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT N.NS_CODE, N.NSC_DESC, B.BD_CODE, B.BDC_NO, B.BDC_OCCUP FROM BED B JOIN NURSTATION N ON N.NS_CODE=B.NS_CODE" &
                " WHERE (@p0='' OR B.BD_CODE=@p0) AND (@p1='' OR B.NS_CODE=@p1) " & filter & " ORDER BY N.NSC_DESC, B.BDC_NO", bedCode, nsCode)
        End Function

        ''' <summary>statusinfo, ReqDate and REQ_STATUS of the bed's latest cleaning request; no row where it has none.</summary>
        Public Function GetBedClStatus(ByVal bedCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CL_STATUS AS statusinfo, REQ_DATE AS ReqDate, REQ_STATUS FROM HK_CLEANREQ WHERE BD_CODE=@p0" & LatestRequest, bedCode)
        End Function

        Public Function GetEmployeBasedLocPlanDetail(ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT EMPMASTER.EMC_NAME FROM HK_DUTYPLANDETL JOIN EMPMASTER ON EMPMASTER.EM_CODE=HK_DUTYPLANDETL.EM_CODE WHERE 1=1 " & filter & " ORDER BY EMPMASTER.EMC_NAME")
        End Function

        Public Function GetBuilding(ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT BUILD_CODE, BUILD_NAME FROM BUILDMAST" & DataAccess.Where(filter) & " ORDER BY BUILD_NAME")
        End Function

        ''' <summary>The floors that hold housekeeping locations (L).</summary>
        Public Function GetFloorBsdBld(ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DISTINCT F.FLOOR_CODE, F.FLOOR_DESC FROM HK_LOCATION L JOIN FLOORMAST F ON F.BUILD_CODE=L.BUILD_CODE AND F.FLOOR_CODE=L.FLOOR_CODE WHERE 1=1 " & filter)
        End Function

        ''' <summary>The housekeeping locations (L) with CL_STATUS: their latest request's status, H where it is on hold, C where there is none.</summary>
        Public Function RetriveHKLocation(ByVal code As String, ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT L.HL_CODE, L.HLC_LOCATION, CASE WHEN R.REQ_STATUS='H' THEN 'H' ELSE nvl(R.CL_STATUS,'C') END AS CL_STATUS, L.BUILD_CODE, B.BUILD_NAME, L.FLOOR_CODE" &
                " FROM HK_LOCATION L JOIN BUILDMAST B ON B.BUILD_CODE=L.BUILD_CODE" &
                " LEFT JOIN LATERAL (SELECT CL_STATUS, REQ_STATUS FROM HK_CLEANREQ WHERE HK_CLEANREQ.HL_CODE=L.HL_CODE" & LatestRequest & ") R ON TRUE" &
                " WHERE (@p0='' OR L.HL_CODE=@p0) " & filter & " ORDER BY L.HLC_LOCATION", code)
        End Function

        Public Function GetEmployee(ByVal deptCode As String, ByVal filter As String, Optional ByVal filter2 As String = "") As DataTable
            Return DataAccess.GetDataTable("SELECT EMPMASTER.EM_CODE AS EMPCODE, EMPMASTER.EMC_NAME AS EMPNAME FROM EMPMASTER WHERE EMPMASTER.DP_CODE=@p0 " & filter & " " & filter2 & " ORDER BY EMPMASTER.EMC_NAME", deptCode)
        End Function

        Public Function GetHkShift(ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT SHIFTMAST.SH_CODE, SHIFTMAST.SHC_NAME FROM SHIFTMAST" & DataAccess.Where(filter) & " ORDER BY SHIFTMAST.SH_CODE")
        End Function

        Public Function RetriveBuildingFloor(ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT FLOOR_CODE, FLOOR_DESC, BUILD_CODE, BUILD_NAME FROM FLOORMAST JOIN BUILDMAST USING (BUILD_CODE) WHERE 1=1 " & filter & " ORDER BY BUILD_CODE, FLOOR_CODE")
        End Function

        Public Function GetHkroomsBasedOnFloor(ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT BED.BD_CODE, BED.BDC_NO, BED.NS_CODE, NURSTATION.FLOOR_CODE, NURSTATION.BUILD_CODE FROM BED JOIN NURSTATION ON NURSTATION.NS_CODE=BED.NS_CODE" & DataAccess.Where(filter) & " ORDER BY BED.BDC_NO")
        End Function

        ''' <summary>The stations with that status whose name holds the search text.</summary>
        Public Function GetNursingStationHK(ByVal search As String, ByVal status As String) As DataTable
            Return DataAccess.GetDataTable("SELECT NS_CODE, NSC_DESC FROM NURSTATION WHERE NSC_STATUS=@p1 AND upper(NSC_DESC) LIKE '%' || @p0 || '%' ORDER BY NSC_DESC", search, status)
        End Function

        ''' <summary>The stations that have beds.</summary>
        Public Function GetNursingStationOnBed(ByVal filter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT NS_CODE, NSC_DESC FROM NURSTATION WHERE NS_CODE IN (SELECT NS_CODE FROM BED) " & filter & " ORDER BY NSC_DESC")
        End Function

        ''' <summary>The plan with its detail rows, a row per planned day.</summary>
        Public Function GetDutyPlan(ByVal planCode As String) As HK_DutyPlanDto
            Dim plan As New HK_DutyPlanDto
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT P.DP_FROMDATE, P.DP_TODATE, P.DP_REMARKS, P.DP_SHTYPE, D.EM_CODE, nvl(D.SH_CODE,'') AS SH_CODE, nvl(D.DPD_WOFF,'') AS DPD_WOFF," &
                " nvl(D.HL_CODE,'') AS HL_CODE, nvl(D.BUILD_CODE,'') AS BUILD_CODE, nvl(D.FLOOR_CODE,'') AS FLOOR_CODE, nvl(D.BD_CODE,'') AS BD_CODE, nvl(D.NS_CODE,'') AS NS_CODE" &
                " FROM HK_DUTYPLAN P LEFT JOIN HK_DUTYPLANDETL D ON D.DP_SLCODE=P.DP_SLCODE WHERE P.DP_SLCODE=@p0 ORDER BY D.DPD_SDATE", planCode)
            For Each row As DataRow In dt.Rows
                plan.FromDate = row("DP_FROMDATE")
                plan.ToDate = row("DP_TODATE")
                plan.Remarks = row("DP_REMARKS").ToString
                plan.SheduleType = row("DP_SHTYPE").ToString
                If Not IsDBNull(row("EM_CODE")) Then
                    plan.DPDetailsList.Add(New HK_DutyPlanDetailDto With {.EmployeeCode = row("EM_CODE"), .ShiftCode = row("SH_CODE"), .sWeakelyOff = row("DPD_WOFF"),
                        .HospLocationCode = row("HL_CODE"), .sBldCode = row("BUILD_CODE"), .sFlCode = row("FLOOR_CODE"), .BedCode = row("BD_CODE"), .NSCode = row("NS_CODE")})
                End If
            Next
            Return plan
        End Function
    End Class
End Namespace
