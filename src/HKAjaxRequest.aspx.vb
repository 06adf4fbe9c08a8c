Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Globalization
Imports System.Net.Mail
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Reflection

''' <summary>
''' Page that answers AJAX calls from the housekeeping screens by writing HTML fragments straight
''' into the response instead of rendering a page. Page_Load picks a handler from the ReqType
''' parameter. Most handlers are Subs that build markup in a StringBuilder from HouseKeepingBLL
''' tables and call Response.Write themselves. SetOutLet and the table-based GetDutyPlan and
''' GetDutyPlanEx overloads return strings instead, and their callers write or embed the result. No
''' handler keeps state between requests; every call rebuilds its fragment from fresh queries.
''' </summary>
Public Class HKAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Entry point for every request. A missing or empty Session("UserCode") stops the request with
    ''' the plain text "Session Expired." before any parameter is read. Otherwise ReqType chooses
    ''' one handler, and request values are passed on as strings. Any exception that escapes a
    ''' handler is logged here with the raw URL, and the client gets whatever had been written
    ''' before the failure, or nothing at all.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim BuildingCode As String = ""
        Dim FloorCode As String = ""
        Dim LocCode As String = ""
        Dim empStatus As String = ""
        ' Len of an unset session entry (Nothing) is 0, so an expired or never-set session takes
        ' this branch in the same way as an empty user code.
        If Len(Session("UserCode")) <= 0 Then
            Response.Write("Session Expired.")
        Else

            Try
                ' Request(...) looks the key up across query string, form, cookies and server
                ' variables, so the client may send ReqType by GET or POST. A value that matches
                ' none of the cases below falls through silently and produces an empty response
                ' body.
                Select Case Request("ReqType")
                    Case "Outlet-NameSelection"
                        ' SetOutLet is the only handler here that returns its markup rather than
                        ' writing it, which is why its result is written at this point.
                        Response.Write(SetOutLet(Request("OutCode")))
                    Case "NS-BedStatus"

                        Dim _NsCode As String = ""
                        ' Absent parameters become an empty code, False and an empty date.
                        ' GetNsRoomFull reads those as all nursing stations, no employee names and
                        ' today's date.
                        If IsNothing(Request("NsCode")) Then
                            _NsCode = ""
                        Else
                            _NsCode = Request("NsCode")
                        End If
                        Dim _showEmp As Boolean = False
                        If IsNothing(Request("showEmp")) Then
                            _showEmp = False
                        Else
                            ' Implicit String to Boolean conversion: "True" and "False" in any
                            ' case convert, and numeric text converts too ("0" gives False, "1"
                            ' gives True). Any other text throws InvalidCastException, which the
                            ' outer Catch logs, leaving the response empty.
                            _showEmp = Request("showEmp")
                        End If
                        Dim _ShowDate As String = ""
                        If IsNothing(Request("ShowDate")) Then
                            _ShowDate = ""
                        Else
                            _ShowDate = Request("ShowDate")
                        End If
                        ' Both branches make the same call; GetNsRoomFull decides between one
                        ' station and all stations from whether the trimmed code is empty.
                        If _NsCode.Trim.Length > 0 Then
                            GetNsRoomFull(_NsCode, _showEmp, _ShowDate)
                        Else
                            GetNsRoomFull(_NsCode, _showEmp, _ShowDate)
                        End If
                    Case "HK-BSLegend"
                        GetLegends("BS")
                    Case "HK-LSLegend"
                        Dim _frmForm As String = ""
                        ' Only the presence of a "loc" parameter matters, not its value. Any value
                        ' makes GetLegends drop the Fumigation, Renovation and occupied entries
                        ' from the location-status legend.
                        If Not IsNothing(Request("loc")) Then
                            _frmForm = "loc"
                        Else
                            _frmForm = ""
                        End If
                        GetLegends("LS", _frmForm)
                    Case "LocationStatus"
                        ' The dropdowns send "0" to mean "no filter". Such a value leaves the
                        ' local empty, and GetLocations then adds no clause for that level. Any
                        ' other value is passed through as a code to filter on.
                        If Request("BldCod") <> "0" Then
                            BuildingCode = Request("BldCod")
                        End If
                        If Request("FloorCod") <> "0" Then
                            FloorCode = Request("FloorCod")
                        End If
                        If Request("LocCod") <> "0" Then
                            LocCode = Request("LocCod")
                        End If
                        ' EmStatus only acts as a switch: GetLocations adds employee names when
                        ' this string is non-empty after trimming and ignores its content.
                        If Request("EmStatus") <> "0" Then
                            empStatus = Request("EmStatus")
                        End If
                        ' ShowDate is expected as dd/MM/yyyy. An empty value makes GetLocations
                        ' use today's date for the employee lookup.
                        Dim _ShowDate As String = Request("ShowDate")
                        GetLocations(BuildingCode, FloorCode, LocCode, empStatus, _ShowDate)
                    Case "HK-DutyPlan"
                        ' Renders the blank duty plan entry form. The building, floor and employee
                        ' parameters are forwarded as received.
                        GetDutyPlan(Request("BldCod"), Request("FloorCod"), Request("EmpCod"))
                    Case "HK-DutyPlanEx"
                        ' Renders one building/floor block for the duty plan form. It is filtered
                        ' by whichever of the two codes is non-empty.
                        GetDutyPlanEx(Request("BldCod"), Request("FloorCod"))
                    Case "Hk_DutyPlanRetrival"
                        ' Rebuilds the duty plan form around a saved plan. Mode "E" pre-fills
                        ' dates, remarks and schedule type; any other mode uses default dates.
                        RetriveDutyPlan(Request("dpSlCode"), Request("Mode"))
                    Case "HK_FloorComboFilling"
                        ' Returns only the floor <select> for the given building, so the client
                        ' can swap it in when the building choice changes.
                        RetriveFloor(Request("BldCod"))
                    Case "RoomDisplay"
                        Dim _showEmp As Boolean = False
                        If IsNothing(Request("showEmp")) Then
                            _showEmp = False
                        Else
                            _showEmp = Request("showEmp")
                        End If
                        Dim _ShowDate As String = ""
                        If IsNothing(Request("ShowDate")) Then
                            _ShowDate = ""
                        Else
                            _ShowDate = Request("ShowDate")
                        End If
                        ' Unlike NS-BedStatus, the nursing station code is read from "nsCode"
                        ' (lower-case n) and passed without a null check.
                        RoomDisplay(Request("nsCode"), _showEmp, _ShowDate)

                    Case "GET-HK-Employees"
                        ' The employee search ignores department. An empty department code is
                        ' passed, and only the typed Filter text narrows the list.
                        HouseKeeping_Employees("", Request.Item("Filter"))
                    Case "HK-GetDEPT_NSnames"
                        ' senderName is echoed back as the third argument of the client callback,
                        ' so the caller can tell which input asked for the list.
                        HK_GetDEPT_NSnames(Request.Item("Filter"), Request.Item("senderName"))


                End Select
            Catch ex As Exception
                ' Handlers that have their own Try blocks log and swallow their own errors. Only
                ' exceptions thrown outside those blocks, or by handlers without one, reach this
                ' logger.
                Dim _GenFun As New GenFunction
                _GenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Looks up an outlet by code with the fixed "H" argument and returns its description wrapped
    ''' in a styled paragraph. There is no local Try. An empty result makes Rows(0) throw, and
    ''' Page_Load logs it, so nothing is written.
    ''' </summary>
    Public Function SetOutLet(ByVal ouCode As String) As String
        Dim _NurseStationBll As New NurseStationBLL
        Dim mSb As New StringBuilder
        Dim _dt As DataTable
        Dim _returnString As String
        Dim _ouCode As String = ouCode.Trim
        _dt = _NurseStationBll.GetOutlets(_ouCode, "H", "", "")
        Dim _ouName As String = ""
        ' Only the first row is read; any further rows the BLL returns for the same code are
        ' ignored.
        _ouName = _dt.Rows(0).Item("OUC_DESC").ToString
        mSb.AppendLine("<p style='border-radius: 10px; background-color: rgb(141, 143, 134); color: white; font-size: 10px;'>" & _ouName & "</p>")

        _returnString = mSb.ToString
        Return _returnString
    End Function

    ''' <summary>
    ''' Builds the bed-status shell: a header for each nursing station with its code in a hidden
    ''' input, followed by an empty group div for the client to fill. Then comes a summary panel
    ''' whose count labels are also left empty. Nothing in this class calls it from Page_Load.
    ''' </summary>
    Private Sub NS_GetBedStatus(ByVal OutletCode As String, Optional ByVal nsCode As String = "")
        Dim _GenFun As New GenFunction

        Dim _nsListDt As DataTable
        Dim mSb As StringBuilder
        Dim HK_BLL As HouseKeepingBLL
        Dim _SettingsBLL As SettingsBLL
        Dim _HospitalSettingsDto As HospitalSettingsDto
        Dim nscountHidden As Integer

        Try
            'Bed Status
            _nsListDt = New DataTable
            mSb = New StringBuilder
            HK_BLL = New HouseKeepingBLL
            _SettingsBLL = New SettingsBLL
            _HospitalSettingsDto = New HospitalSettingsDto


            _HospitalSettingsDto = _SettingsBLL.GetHospitalSettings

            mSb.AppendLine("<div style='height:100%' id='DivDashBoard022' class='DivDashBoard022'>")
            mSb.AppendLine("<h1>Bed Status</h1>")
            mSb.AppendLine("<div class='DivDashContainer'>")
            mSb.AppendLine("<input type='text' name='search' class='input_single dispNone' placeholder='Search'>")
            ' An empty code loads every station on a bed. Otherwise a SQL clause for one NS_CODE
            ' is passed, with embedded single quotes doubled so they stay inside the literal.
            If IsNothing(nsCode) Or nsCode.Trim = "" Then
                _nsListDt = HK_BLL.GetNursingStationOnBed("")
            Else
                _nsListDt = HK_BLL.GetNursingStationOnBed(" and NS_CODE='" & nsCode.Replace("'", "''") & "'")
            End If
            'Room Loop
            For Each _ndRow As DataRow In _nsListDt.Rows
                mSb.AppendLine("<div  class='divRoomStatusHeader RoomNsHeader' >" & _ndRow("NSC_DESC") & "<input type='hidden' value='" & _ndRow("NS_CODE") & "' class='hidNsCode' /></div>")
                mSb.AppendLine("  <div class='clear'></div>")
                ' The counter numbers the group divs from 1 (divTableStatus1, divTableStatus2,
                ' ...), giving the client a handle per station. It also serves as the empty check
                ' below: with no stations it stays 0.
                nscountHidden = nscountHidden + 1
                mSb.AppendLine("<div class='divRoomStatusGroup' id='divTableStatus" & nscountHidden & "'>")
                mSb.AppendLine("</div>")
            Next


            If nscountHidden = 0 Then


                mSb.AppendLine("<div>")
                mSb.AppendLine("Bed Status Not Avaialbe !")
                mSb.AppendLine("</div>")


            End If

            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")

            ' The summary labels (lblRequested, lblOnCleaning, lblAvailable, lblNotReady) are
            ' emitted without values; this method computes no counts.
            mSb.AppendLine("   <div id='DivRightSummary022' class='LGShadow'>       ")
            mSb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;z-index: 20;position: absolute;left: -3px;'/></div>                  ")
            mSb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Informations</h1>  ")
            mSb.AppendLine("      <!-- Summary Values and Notes -->         ")
            mSb.AppendLine("   <div id='' style='top: -9px;' class='LGShadow'>       ")
            mSb.AppendLine(" 	<h1 style='margin-top: 0px;font-size: 12px;'>Nursing Station : <label class='lblNs'><label/></h1>")
            mSb.AppendLine("      <!-- Summary Values and Notes -->         ")
            mSb.AppendLine("   <div/>")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblRequested'></label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Requested</div>          ")
            mSb.AppendLine("     </div>")

            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblOnCleaning'></label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>On Cleaning</div>          ")
            mSb.AppendLine("     </div>")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblAvailable'></label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Cleaned</div>          ")
            mSb.AppendLine("     </div>")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblNotReady'></label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Not Ready</div>          ")
            mSb.AppendLine("     </div>")
            mSb.AppendLine("     </div>")
            Response.Write(mSb.ToString)
        Catch ex As Exception

            ' Errors are logged with the method name and raw URL, and the response is left with
            ' nothing written by this method.
            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Renders one div for each bed of a nursing station. Each div is styled by the bed's latest
    ''' cleaning status and carries the request date and time as data attributes. It optionally
    ''' lists the employees rostered on that bed for the chosen date. Trailing hidden inputs carry
    ''' the requested, on-cleaning, available and not-ready counts so the client can fill its
    ''' summary without another call.
    ''' </summary>
    Private Sub RoomDisplay(ByVal NSCode As String, Optional ByVal ShowEmp As Boolean = False, Optional ByVal ShowDate As String = "")
        Dim _NurseStationDt As New DataTable
        Dim _HouseKeepingBll As New HouseKeepingBLL
        Dim mSB As New StringBuilder
        Dim _GenFun As New GenFunction
        Dim testDate As Date
        Dim _ReturnString As String
        Dim _HalRomStatus As New DataTable
        Dim BcStatus As String = ""
        mSB = New StringBuilder

        Dim available As Integer
        Dim onCleaning As Integer
        Dim reqCount As Integer
        Dim notReady As Integer
        Dim renovation As Integer

        Try
            ' A supplied date must parse as dd/MM/yyyy through GenFunction.ConvertToDate. When
            ' that reports failure, a short error paragraph is written and the method returns
            ' before any query runs.
            If ShowDate.Trim.Length > 0 Then
                If _GenFun.ConvertToDate(ShowDate, testDate, "dd/MM/yyyy") = False Then
                    mSB.AppendLine("<p>Worng Date Format!</p>")
                    _GenFun.AddToLogFile("HKAjaxRequest GetNsRoomFull() Status Error -Worng Date Format! ")
                    Response.Write(mSB.ToString)
                    Exit Sub
                End If
            Else
                ' With no date given, today's date is formatted as dd/MM/yyyy and parsed back,
                ' which yields today with no time part. Only the date part is used later, in the
                ' duty plan filter.
                DateTime.TryParseExact(Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, testDate)

            End If



            ' The counters and objects are reset again here, inside the Try, even though they were
            ' created at declaration. The values that feed the output all start from zero at this
            ' point.
            renovation = 0
            notReady = 0
            onCleaning = 0
            available = 0
            reqCount = 0
            _ReturnString = ""
            _NurseStationDt = New DataTable
            _HouseKeepingBll = New HouseKeepingBLL
            _GenFun = New GenFunction
            _HalRomStatus = New DataTable
            ' GetBedDet is asked for the beds of this station only. An empty NSCode is passed as
            ' is and its meaning is left to the BLL.
            _NurseStationDt = _HouseKeepingBll.GetBedDet("", NSCode, "")
            Dim _BedOccupied As Boolean
            If _NurseStationDt.Rows.Count > 0 Then

                For Each orow As DataRow In _NurseStationDt.Rows
                    ' A BDC_OCCUP of "O" marks the bed occupied, which adds the small "O" badge
                    ' before the bed number.
                    _BedOccupied = orow("BDC_OCCUP").ToString = "O"
                    _HalRomStatus.Clear()
                    ' The cleaning status is fetched per bed, so a station with 40 beds makes 40
                    ' status queries, plus 40 more when ShowEmp is on.
                    _HalRomStatus = _HouseKeepingBll.GetBedClStatus(orow("BD_CODE"))
                    Dim _Status As String
                    Dim _StatReqDate As String = ""
                    Dim _StatReqTime As String = ""
                    _Status = ""
                    If _HalRomStatus.Rows.Count > 0 Then

                        ' Only the first status row is used. When the bed has no status row,
                        ' _Status stays empty and the bed falls into Case Else below.
                        _Status = _HalRomStatus.Rows(0).Item("statusinfo").ToString.Trim
                        ' A null ReqDate leaves both strings empty, so the data-ReqDate and
                        ' data-ReqTime attributes render as empty values.
                        If Not IsDBNull(_HalRomStatus.Rows(0).Item("ReqDate")) Then
                            _StatReqDate = CDate(_HalRomStatus.Rows(0).Item("ReqDate")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                            ' The "hh:mm tt" format gives 12-hour time with an AM/PM marker, with
                            ' the invariant culture fixing the marker text; 14:05 becomes "02:05
                            ' PM".
                            _StatReqTime = CDate(_HalRomStatus.Rows(0).Item("ReqDate")).ToString("hh:mm tt", CultureInfo.InvariantCulture)
                        End If

                    End If
                    Dim occupAloc As String = ""

                    ' Maps the status letter to the CSS class the client styles on: R Requested, O
                    ' OnCleaning, C Available, N NotReady, F Fumigation, E Renovation. F is not
                    ' counted. A bed with no or an unrecognised status is counted as available but
                    ' keeps an empty class.
                    Select Case _Status.Trim
                        Case "R"
                            BcStatus = "Requested"
                            reqCount = reqCount + 1
                        Case "O"
                            BcStatus = "OnCleaning"
                            onCleaning = onCleaning + 1
                        Case "C"
                            BcStatus = "Available"
                            available = available + 1
                            ' Cleaned beds get an inline black text colour marked important, so it
                            ' overrides the colour the stylesheet would give the status class.
                            occupAloc = "style='color:black ! important'"
                        Case "N"
                            BcStatus = "NotReady"
                            notReady = notReady + 1
                        Case "F"
                            BcStatus = "Fumigation"
                        Case "E"
                            BcStatus = "Renovation"
                            ' Renovation is tallied, but the hidden inputs written after the loop
                            ' carry only the requested, on-cleaning, available and not-ready
                            ' counts.
                            renovation = renovation + 1
                        Case Else
                            available = available + 1

                    End Select
                    Dim _OccupStatus As String = ""
                    If _BedOccupied Then
                        _OccupStatus = "<span class='OccupaidStatus'>O</span>"
                    Else
                        _OccupStatus = ""
                    End If
                    ' With ShowEmp on, the duty plan detail for this bed and date is queried. The
                    ' employee names are joined with commas and placed in a label after the bed
                    ' number.
                    If ShowEmp Then
                        Dim dtLoc As New DataTable
                        Dim _EmpList As String = ""
                        Dim _EmpFinal As String = ""
                        ' The date is formatted with the invariant culture to match the
                        ' 'dd/MM/yyyy' mask given to to_date. The database therefore reads the
                        ' same day whatever the server culture is.
                        dtLoc = _HouseKeepingBll.GetEmployeBasedLocPlanDetail("AND HK_DUTYPLANDETL.BD_CODE='" & orow("BD_CODE").ToString.Trim & "' and HK_DUTYPLANDETL.DPD_SDATE=to_date('" & testDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/MM/yyyy')")
                        For Each _RowLos As DataRow In dtLoc.Rows
                            _EmpList = _EmpList & _RowLos("EMC_NAME").ToString.Trim & ","
                        Next

                        ' TrimEnd drops the trailing separator from the joined names: "ANNA,JOHN,"
                        ' becomes "ANNA,JOHN", and a bed with nobody rostered gives an empty
                        ' label.
                        _EmpFinal = _EmpList.Trim.TrimEnd(",")

                        mSB.AppendLine("<div class='bedno_clm " & BcStatus & "' " & occupAloc & " data-ReqDate='" & _StatReqDate & "'  data-ReqTime='" & _StatReqTime & "' >" & _OccupStatus & "<label class='lblBedNo'>" & orow("BDC_NO") & "</label>" & "&nbsp;" & "&nbsp;" & "<label class='Employee' >" & _EmpFinal & "</label>" & "<input type='hidden' value='" & orow("BD_CODE") & "' class='hidBdNo' /></div>")
                    Else
                        mSB.AppendLine("<div class='bedno_clm " & BcStatus & "'  " & occupAloc & " data-ReqDate='" & _StatReqDate & "'  data-ReqTime='" & _StatReqTime & "' >" & _OccupStatus & "<label class='lblBedNo'>" & orow("BDC_NO") & "</label>" & "<input type='hidden' value='" & orow("BD_CODE") & "' class='hidBdNo' /></div>")
                    End If

                    ' Resetting the class matters because Case Else does not assign BcStatus.
                    ' Without this reset, a bed with no status would inherit the previous bed's
                    ' class.
                    BcStatus = ""
                Next
                ' Four hidden inputs carry the tallies to the client; the class names hidreq,
                ' hidOncle, hidAvai and hidNotR are what the client reads.
                mSB.AppendLine("<input type='hidden' class='hidreq' value='" & reqCount & "' />" & "<input type='hidden' class='hidOncle' value='" & onCleaning & "' />" & "<input type='hidden' class='hidAvai' value='" & available & "' />" & "<input type='hidden' class='hidNotR' value='" & notReady & "' />")
                mSB.AppendLine("</div>")
            Else
                ' A station with no beds gets a single message instead of bed divs and hidden
                ' counters.
                mSB.AppendLine("<div style='color: white;'><label>Currently No Bed is In this Nursing Station</label></div> ")
            End If


            Response.Write(mSB.ToString)
            Exit Sub
        Catch ex As Exception
            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)

        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Writes the colour legend for a screen. "BS" (bed status) and "LS" (location status) are
    ''' matched after upper-casing and trimming, so "bs " also works. Any other type writes an empty
    ''' string.
    ''' </summary>
    Private Sub GetLegends(ByVal LegendType As String, Optional ByVal frmForm As String = "")
        Dim _GenFun As New GenFunction
        Try
            Dim _Html As New StringBuilder
            Select Case LegendType.ToUpper.Trim
                Case "BS"
                    _Html.AppendLine("<div class='occupied Legend LGShadow'>Occupied</div>  ")
                    _Html.AppendLine("<div class='Multiple Legend LGShadow'>Multiple Occupancy</div>   ")
                    _Html.AppendLine("<div class='Discharged Legend LGShadow'> Discharged</div>        ")
                    _Html.AppendLine("<div class='Not Legend LGShadow'>Not Ready</div>      ")
                    _Html.AppendLine("<div class='Fumigation Legend LGShadow'>Fumigation</div>         ")
                    _Html.AppendLine("<div class='Renovation Legend LGShadow'>Renovation</div>         ")
                    _Html.AppendLine("<div class='Available Legend LGShadow'>Available</div>           ")
                    _Html.AppendLine("<div class='Requested Legend LGShadow'>Requested</div>           ")
                    _Html.AppendLine("<div class='OnCleaning Legend LGShadow'>On Cleaning</div>           ")
                    _Html.AppendLine("<div class='Cleaned Legend LGShadow'>Cleaned</div>           ")
                    ' The BS and LS legends both emit the same hidden txtScreen input with the
                    ' value 'Bs'.
                    _Html.AppendLine("<input type='hidden' id='txtScreen' value='Bs'>       ")
                Case "LS"
                    _Html.AppendLine("<div class='Requested Legend LGShadow'>Requested</div>           ")
                    _Html.AppendLine("<div class='OnCleaning Legend LGShadow'>On Cleaning</div>           ")
                    _Html.AppendLine("<div class='Hold Legend LGShadow'>On Hold</div>           ")
                    _Html.AppendLine("<div class='Cleaned Legend LGShadow'>Cleaned</div>           ")
                    _Html.AppendLine("<div class='Not Legend LGShadow'>Not Ready</div>      ")
                    _Html.AppendLine("<input type='hidden' id='txtScreen' value='Bs'>       ")
                    ' An empty frmForm, meaning the request carried no "loc" parameter, adds the
                    ' Fumigation, Renovation and occupied-badge entries. The location screen
                    ' passes "loc" and leaves them out.
                    If frmForm.Trim.Length <= 0 Then
                        _Html.AppendLine("<div class='Fumigation Legend LGShadow'>Fumigation</div>         ")
                        _Html.AppendLine("<div class='Renovation Legend LGShadow'>Renovation</div>         ")
                        _Html.AppendLine("<div class='OccupaidStatus'>O</div><div style='margin-top: 4px;margin-left: -4px;'>Bed/Room Occupied</div>")
                    End If

            End Select
            Response.Write(_Html.ToString)
        Catch ex As Exception
            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Autocomplete list of diet types. Each item calls InsertDietTypeList with the description and
    ''' code, and the typed text is shown in red inside the description.
    ''' </summary>
    Private Sub NS_GetDietTypeList(Optional ByVal Searchval As String = "")


        Dim _InPatDietBookingBLL As New InPatDietBookingBLL

        Dim _dtdata As New DataTable
        Dim _Html As New StringBuilder
        Try

            _dtdata = _InPatDietBookingBLL.GetDietTypeList(Searchval, "")
            If _dtdata.Rows.Count > 0 Then
                _Html.AppendLine("<Ul>")
                For Each Row As DataRow In _dtdata.Rows
                    ' Only "." is escaped before the search text is used as a regex pattern; other
                    ' metacharacters keep their regex meaning. An empty Searchval matches at every
                    ' position: "AB" becomes span, A, span, B, span, with each span empty.
                    _Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDietTypeList('" & Row("DietDesc") & "','" & Row("DietCode") & "');"">" & Regex.Replace(Row("DietDesc").ToString, Searchval.Replace(".", "\."), ("<span style='color:red'>" & Searchval & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
                _Html.AppendLine("</Ul>")
            Else
                ' An empty result still returns a list, holding one red "No Data Found" item, so
                ' the client's dropdown always has content to show.
                _Html.AppendLine("<Ul>")
                _Html.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                _Html.AppendLine("</Ul>")
            End If

            Response.Write(_Html.ToString)
        Catch ex As Exception
            ' Unlike most handlers in this class, these list builders write the exception message
            ' to the client instead of logging it.
            Response.Write(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Same list pattern as the diet type list, but for supply times narrowed by DietCode. Items
    ''' call InsertSupplyTimeListDietType.
    ''' </summary>
    Private Sub NS_GetSupplyTimeListDietType(Optional ByVal Searchval As String = "", Optional ByVal DietCode As String = "")


        Dim _InPatDietBookingBLL As New InPatDietBookingBLL

        Dim _dtdata As New DataTable
        Dim _Html As New StringBuilder
        Try

            _dtdata = _InPatDietBookingBLL.GetSupplyTimeList(Searchval, DietCode, "", "")
            If _dtdata.Rows.Count > 0 Then
                _Html.AppendLine("<Ul>")
                For Each Row As DataRow In _dtdata.Rows
                    _Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSupplyTimeListDietType('" & Row("SuplyTimDesc") & "','" & Row("SuplyCode") & "');"">" & Regex.Replace(Row("SuplyTimDesc").ToString, Searchval.Replace(".", "\."), ("<span style='color:red'>" & Searchval & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
                _Html.AppendLine("</Ul>")
            Else
                _Html.AppendLine("<Ul>")
                _Html.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                _Html.AppendLine("</Ul>")
            End If

            Response.Write(_Html.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Supply times without a diet code filter, feeding the InsertSupplyTimeListExtraFoodType
    ''' callback instead of the diet-type one.
    ''' </summary>
    Private Sub NS_GetSupplyTimeListExtraFoodType(Optional ByVal Searchval As String = "")


        Dim _InPatDietBookingBLL As New InPatDietBookingBLL

        Dim _dtdata As New DataTable
        Dim _Html As New StringBuilder
        Try

            _dtdata = _InPatDietBookingBLL.GetSupplyTimeList(Searchval, "", "", "")
            If _dtdata.Rows.Count > 0 Then
                _Html.AppendLine("<Ul>")
                For Each Row As DataRow In _dtdata.Rows
                    _Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSupplyTimeListExtraFoodType('" & Row("SuplyTimDesc") & "','" & Row("SuplyCode") & "');"">" & Regex.Replace(Row("SuplyTimDesc").ToString, Searchval.Replace(".", "\."), ("<span style='color:red'>" & Searchval & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
                _Html.AppendLine("</Ul>")
            Else
                _Html.AppendLine("<Ul>")
                _Html.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                _Html.AppendLine("</Ul>")
            End If

            Response.Write(_Html.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try


    End Sub


    ''' <summary>
    ''' Extra food types in the same autocomplete pattern, with items calling
    ''' InsertExtraFoodTypeList.
    ''' </summary>
    Private Sub NS_GetExtraFoodTypeList(Optional ByVal Searchval As String = "")


        Dim _InPatDietBookingBLL As New InPatDietBookingBLL

        Dim _dtdata As New DataTable
        Dim _Html As New StringBuilder
        Try

            _dtdata = _InPatDietBookingBLL.GetExtraFoodTypeList(Searchval, "", "", "")
            If _dtdata.Rows.Count > 0 Then
                _Html.AppendLine("<Ul>")
                For Each Row As DataRow In _dtdata.Rows
                    _Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertExtraFoodTypeList('" & Row("FdDesc") & "','" & Row("FdCode") & "');"">" & Regex.Replace(Row("FdDesc").ToString, Searchval.Replace(".", "\."), ("<span style='color:red'>" & Searchval & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
                _Html.AppendLine("</Ul>")
            Else
                _Html.AppendLine("<Ul>")
                _Html.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                _Html.AppendLine("</Ul>")
            End If

            Response.Write(_Html.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Doctor autocomplete. The name is matched with LIKE '%WORD%' on the upper-cased word. When
    ''' DoCode is sent, the results are limited to doctors sharing that doctor's SP_CODE. Items call
    ''' InsertDoctor1.
    ''' </summary>
    Private Sub NS_GetDoctorList1(ByVal sWord As String)
        Dim _dtBll As New DoctorBLL
        Dim mdt As New DataTable
        Dim mSb As New StringBuilder
        Dim sFilter As String
        Try
            ' The subquery takes SP_CODE from the DOCTOR row whose DO_CODE equals the sent code,
            ' so the list stays within one specialty code.
            If Request("DoCode") <> "" Then
                sFilter = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim.Replace("'", "''") & "')"
            Else
                sFilter = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            End If
            mdt = _dtBll.GetDatatable(sFilter, "", "", "")
            ' The list tags are only written when rows exist, so no match produces an empty
            ' response rather than an empty list.
            If mdt.Rows.Count > 0 Then mSb.AppendLine("<Ul>")
            ' When ctrlId is present, it becomes the middle callback argument. It is
            ' JavaScript-string encoded first and then HTML-attribute encoded, because it sits
            ' inside a JS literal inside an onclick attribute.
            If Request.Item("ctrlId") <> "" Then
                For Each orow As DataRow In mdt.Rows
                    ' The highlight uses the word as typed rather than upper-cased, with
                    ' IgnoreCase, so "smi" marks "SMI" in "SMITH" and displays it as "smi".
                    mSb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor1('" & orow("DocName") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request.Item("ctrlId"))) & "','" & orow("DoCode") & "');"">" & Regex.Replace(orow("DocName").ToString, sWord.Replace(".", "\."), ("<span style='color:red'>" & sWord & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
            Else
                For Each orow As DataRow In mdt.Rows
                    mSb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor1('" & orow("DocName") & "','" & orow("DoCode") & "');"">" & Regex.Replace(orow("DocName").ToString, sWord.Replace(".", "\."), ("<span style='color:red'>" & sWord & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
            End If
            If mdt.Rows.Count > 0 Then mSb.AppendLine("</Ul>")
            Response.Write(mSb.ToString)
        Catch ex As Exception
            Dim _GenFun As New GenFunction
            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same doctor search as NS_GetDoctorList1, differing only in the client callback,
    ''' InsertDoctor2.
    ''' </summary>
    Private Sub NS_GetDoctorList2(ByVal sWord As String)
        Dim _dtBll As New DoctorBLL
        Dim mdt As New DataTable
        Dim mSb As New StringBuilder
        Dim sFilter As String
        Try
            If Request("DoCode") <> "" Then
                sFilter = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim.Replace("'", "''") & "')"
            Else
                sFilter = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            End If
            mdt = _dtBll.GetDatatable(sFilter, "", "", "")
            If mdt.Rows.Count > 0 Then mSb.AppendLine("<Ul>")
            If Request.Item("ctrlId") <> "" Then
                For Each orow As DataRow In mdt.Rows
                    mSb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor2('" & orow("DocName") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request.Item("ctrlId"))) & "','" & orow("DoCode") & "');"">" & Regex.Replace(orow("DocName").ToString, sWord.Replace(".", "\."), ("<span style='color:red'>" & sWord & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
            Else
                For Each orow As DataRow In mdt.Rows
                    mSb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor2('" & orow("DocName") & "','" & orow("DoCode") & "');"">" & Regex.Replace(orow("DocName").ToString, sWord.Replace(".", "\."), ("<span style='color:red'>" & sWord & "</span>"), RegexOptions.IgnoreCase) & "</a></li>")
                Next
            End If
            If mdt.Rows.Count > 0 Then mSb.AppendLine("</Ul>")
            Response.Write(mSb.ToString)
        Catch ex As Exception
            Dim _GenFun As New GenFunction
            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the Location Status screen. Buildings are sorted by name; for each, its floors are
    ''' sorted by description, and for each floor its active locations appear as status-coloured
    ''' spans, optionally with the rostered employees. A summary panel follows, counting R, O, C and
    ''' N statuses over the same filtered location set.
    ''' </summary>
    Private Sub GetLocations(Optional ByVal _buildCode As String = "", Optional ByVal _FlorCode As String = "", Optional ByVal _locCode As String = "", Optional ByVal showEmpStatus As String = "", Optional ByVal ShowDate As String = "")
        Dim _GenFun As New GenFunction
        Dim filterVal As String = ""
        Dim filterFlor As String = ""
        Dim filterLoc As String = ""
        Dim filterpart As String = ""
        Dim _HouseKeepingBLL As HouseKeepingBLL
        Dim _HospitalSettingsDto As New HospitalSettingsDto
        Dim _ReturnString As String
        Dim mSb As New StringBuilder
        Dim buildCount As Integer = 0
        Dim florCount As Integer = 0
        Dim _SettingsBLL As New SettingsBLL

        Dim _buildName As String = ""
        Dim tempCondition As String = ""
        Dim _bedCat As String = ""
        Dim formDate As Date

        Dim dt As New DataTable
        Dim dtFlor As New DataTable
        Dim dtRoom As New DataTable

        ' The date check runs before the Try. A bad date writes the error paragraph and returns
        ' before any markup or query.
        If ShowDate.Trim.Length > 0 Then
            If _GenFun.ConvertToDate(ShowDate, formDate, "dd/MM/yyyy") = False Then
                mSb.AppendLine("<p>Worng Date Format!</p>")
                _GenFun.AddToLogFile("HKAjaxRequest Location Status Error -Worng Date Format! ")
                Response.Write(mSb.ToString)
                Exit Sub
            End If
        Else
            ' With no date given, today's date with no time part is used for the employee lookup.
            DateTime.TryParseExact(Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, formDate)
        End If

        Try

            _HospitalSettingsDto = _SettingsBLL.GetHospitalSettings

            _HouseKeepingBLL = New HouseKeepingBLL
            ' filterpart collects every active filter for the summary query at the end, so the
            ' counts match what the grid shows. Building B1 with floor F2 gives " AND
            ' L.HLC_STATUS='Y'  AND L.BUILD_CODE='B1'  AND L.FLOOR_CODE='F2' ".
            filterpart = " AND  L.HLC_STATUS='Y' "
            If _buildCode.Trim.Length > 0 Then
                ' The building filter is built without a leading AND, unlike the L.-prefixed
                ' clauses, in the form passed to GetBuilding.
                filterVal = filterVal & " BUILD_CODE='" & _buildCode.Trim.Replace("'", "''") & "'"
                filterpart = filterpart & " AND L.BUILD_CODE='" & _buildCode.Trim.Replace("'", "''") & "' "
            End If
            If _FlorCode.Trim.Length > 0 Then
                ' filterFlor is a DataTable.Select expression, applied in memory to each
                ' building's floor rows below rather than sent to the database.
                filterFlor = " FLOOR_CODE='" & _FlorCode.Trim.Replace("'", "''") & "'"
                filterpart = filterpart & " AND L.FLOOR_CODE='" & _FlorCode.Trim.Replace("'", "''") & "' "
            Else
                filterFlor = ""

            End If
            If _locCode.Trim.Length > 0 Then

                ' filterLoc is added to every floor's location query, so a location filter narrows
                ' each floor to that one HL_CODE.
                filterLoc = filterLoc & " AND L.HL_CODE='" & _locCode.Trim.Replace("'", "''") & "'"
                filterpart = filterpart & " AND L.HL_CODE='" & _locCode.Trim.Replace("'", "''") & "' "
            End If

            _HouseKeepingBLL = New HouseKeepingBLL
            dt = New DataTable
            dt = _HouseKeepingBLL.GetBuilding(filterVal)

            'Building Loop
            mSb.AppendLine("<div style='height:100%' id='DivDashBoardOP' class='LGBorder'>")
            mSb.AppendLine("<h1 style='margin-top:0px'>Location Status</h1>")
            mSb.AppendLine("<div class='DivDashContainer' style='overflow-x: hidden;'>")

            mSb.AppendLine("<input type='text' name='search' class='input_single' style='display:none;' placeholder='Search'>")

            ' The empty filter with the BUILD_NAME sort returns every building row ordered by
            ' name. buildCount rises once per row, and the header's group id is built from it.
            For Each row1 As DataRow In dt.Select("", "BUILD_NAME")

                buildCount = buildCount + 1

                ' _buildName holds whichever header text was written last, a building name or a
                ' floor description. A differing name writes a new header; when text was already
                ' written before, a "</div>" closes the group that header opened.
                If _buildName <> row1("BUILD_NAME") Then
                    If _buildName <> "" Then
                        mSb.AppendLine("</div>")
                    End If
                    mSb.AppendLine("<div  class='BuildingNameDiv divRoomStatusHeader' style='color:white;width:99%'>" & row1("BUILD_NAME") & "</div><div style='color:black'><div class='divRoomStatusGroup' id='divTableStatus" & buildCount & "'>")
                End If
                _buildName = row1("BUILD_NAME")
                'Start floor loop 
                dtFlor = _HouseKeepingBLL.GetFloorBsdBld(" AND L.BUILD_CODE='" & row1("BUILD_CODE").ToString.Trim & "'")

                For Each orowF As DataRow In dtFlor.Select(filterFlor, "FLOOR_DESC")
                    florCount = florCount + 1
                    If _buildName <> orowF("FLOOR_DESC") Then
                        If _buildName <> "" Then
                            mSb.AppendLine("</div>")
                        End If
                        ' Floor group ids are "divTableStatus1" followed by the floor counter, so
                        ' floor 1 gets divTableStatus11 and floor 12 gets divTableStatus112. The
                        ' counter keeps rising across buildings.
                        mSb.AppendLine("<div class='divfloorHeader florhead'>" & orowF("FLOOR_DESC") & "</div><div class='divRoomStatusGroup' id='divTableStatus1" & florCount & "'>")

                    End If
                    _buildName = orowF("FLOOR_DESC")
                    tempCondition = ""

                    tempCondition = " AND L.FLOOR_CODE='" & orowF("FLOOR_CODE").ToString.Trim & "'"

                    If filterLoc.Trim.Length > 0 Then
                        tempCondition = tempCondition & filterLoc
                    End If

                    ' The location query is restricted to the current building and floor, plus the
                    ' optional location code carried in tempCondition.
                    dtRoom = _HouseKeepingBLL.RetriveHKLocation("", " AND L.HLC_STATUS='Y' AND L.BUILD_CODE='" & row1("BUILD_CODE").ToString.Trim & "'" & tempCondition & " AND L.HLC_STATUS='Y'")
                    Dim _locStatus As String = ""
                    For Each _orow2 As DataRow In dtRoom.Select("", "BUILD_NAME")
                        _locStatus = ""
                        Dim _loccssName As String
                        _bedCat = ""
                        _loccssName = ""

                        ' _bedCat, not _loccssName, goes into the span's class and hidden label. A
                        ' two-word value such as "On Cleaning" therefore yields the classes "On"
                        ' and "Cleaning". There is no Case Else, so an unknown status leaves both
                        ' class and style empty.
                        Select Case _orow2("CL_STATUS")
                            Case "R"
                                _loccssName = "Requested"
                                _bedCat = "Requested"
                                _locStatus = "style='overflow:hidden'"
                            Case "O"
                                _loccssName = "OnCleaning"
                                _bedCat = "On Cleaning"
                                _locStatus = "style='overflow:hidden'"
                            Case "C"
                                _loccssName = "Available"
                                _locStatus = "style='color:black ! important;overflow:hidden'"
                                _bedCat = "Available"
                            Case "N"
                                _loccssName = "NotReady"
                                _bedCat = "Not Ready"
                                _locStatus = "style='overflow:hidden'"

                            Case "F"
                                _loccssName = "Fumigation"
                                _bedCat = "Fumigation"
                                _locStatus = "style='overflow:hidden'"
                            Case "E"
                                _loccssName = "Renovation"
                                _bedCat = "Renovation"
                                _locStatus = "style='overflow:hidden'"
                            Case "H"
                                _loccssName = "Hold"
                                _bedCat = "On Hold"
                                _locStatus = "style='overflow:hidden'"
                        End Select

                        Dim _Empname As String = ""
                        Dim _EmpFinal As String = ""

                        ' Any non-empty showEmpStatus turns on the employee lookup: the duty plan
                        ' detail is matched by HL_CODE and the chosen date, and the names are
                        ' joined with commas.
                        If showEmpStatus.Trim.Length > 0 Then
                            Dim _locEmp As New DataTable

                            _locEmp = _HouseKeepingBLL.GetEmployeBasedLocPlanDetail(" AND HK_DUTYPLANDETL.DPD_SDATE=TO_DATE('" & formDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/MM/yyyy') AND HK_DUTYPLANDETL.HL_CODE='" & _orow2("HL_CODE").ToString.Trim & "'")
                            For Each _RowLos As DataRow In _locEmp.Rows
                                _Empname = _Empname & _RowLos("EMC_NAME").ToString.Trim & ","
                            Next

                            _EmpFinal = _Empname.Trim.TrimEnd(",")

                            ' Every location is preceded by a hidden input whose id and value are
                            ' both its HL_CODE, which the client uses to find the location.
                            mSb.AppendLine("<input type=hidden class='hidHlCode' id='" & _orow2("HL_CODE").ToString.Trim & "' value='" & _orow2("HL_CODE").ToString.Trim & "'>")
                            mSb.AppendLine("<span class='AutoHeight bedno_clm locWidth " & _bedCat & "'    " & _locStatus & " title='" & _orow2("HLC_LOCATION").ToString.Trim & "' ><label class='lName'>" & _orow2("HLC_LOCATION").ToString.Trim & "</label></br>" & "<label class='Employee EmployeeLOC' >" & _EmpFinal & "</labe><label  style='display:none'>" & _bedCat & " </label></span>")


                        Else
                            mSb.AppendLine("<input type=hidden class='hidHlCode' id='" & _orow2("HL_CODE").ToString.Trim & "' value='" & _orow2("HL_CODE").ToString.Trim & "'>")
                            mSb.AppendLine("<span class='bedno_clm locWidth " & _bedCat & "'     " & _locStatus & " title='" & _orow2("HLC_LOCATION").ToString.Trim & "'><label class='lName'>" & _orow2("HLC_LOCATION").ToString.Trim & "</label><label  style='display:none'>" & _bedCat & " </label></span>")

                        End If

                    Next
                Next
                ' Closes the building's group after all of its floors have been written.
                mSb.AppendLine("</div>")
            Next
            mSb.AppendLine("</div>")

            ' buildCount is zero only when GetBuilding returned no rows for the filter.
            If buildCount = 0 Then
                mSb.AppendLine("<div>")
                mSb.AppendLine("Location Status Not Avaialbe !")
                mSb.AppendLine("</div>")


            End If
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")


            dt = New DataTable
            ' The summary query reuses filterpart rather than the per-floor queries, so it covers
            ' every active location in the selected scope in one call.
            dt = _HouseKeepingBLL.RetriveHKLocation("", filterpart)

            ' Get Summary Value From Summary Data Table


            mSb.AppendLine("   <div id='DivRightSummary022' class=' ' style='top: 145px;'>       ")
            mSb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt=' ' title='Hide Summary [Alt + X]' accesskey='X' style='top: 200px;z-index: 20;position: absolute;left: -3px;'/></div>                  ")
            mSb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Informations</h1>  ")


            ' DataTable.Select counts rows by status letter in memory. With 3 R rows and 2 C rows,
            ' Requested shows 3 and Cleaned shows 2. The O and N counts follow the same pattern.
            Dim _loCount As Integer = dt.Select("[CL_STATUS] in ('R')").Count
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'>" & _loCount & "</div>")
            mSb.AppendLine("         <div class='SummaryNote'>Requested</div>          ")
            mSb.AppendLine("     </div>")

            _loCount = dt.Select("[CL_STATUS] in ('O')").Count
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'>" & _loCount & "</div>")
            mSb.AppendLine("         <div class='SummaryNote'>On Cleaning</div>          ")
            mSb.AppendLine("     </div>")
            _loCount = dt.Select("[CL_STATUS] in ('C')").Count
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'>" & _loCount & "</div>")
            mSb.AppendLine("         <div class='SummaryNote'>Cleaned</div>   ")
            mSb.AppendLine("     </div>")
            _loCount = dt.Select("[CL_STATUS] in ('N')").Count
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'>" & _loCount & "</div>")
            mSb.AppendLine("         <div class='SummaryNote'>Not Ready</div>          ")
            mSb.AppendLine("     </div>")
            mSb.AppendLine("     </div>")


            Response.Write(mSb.ToString)
        Catch ex As Exception

            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        Finally
            ' The tables are disposed in Finally whether the build succeeded or failed. dt has by
            ' now been replaced by the summary table, so that is the one disposed.
            _HouseKeepingBLL = Nothing
            _GenFun = Nothing
            dt.Dispose()
            dtFlor.Dispose()
            dtRoom.Dispose()
            _HospitalSettingsDto = Nothing
            _SettingsBLL = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Renders the blank duty plan entry form. It has employee, shift and weekly-off selects and an
    ''' add-employee button, above an empty employee table. Monthly, weekly and daily schedule
    ''' radios sit beside a date range. Remarks, building and floor selects go with an ADD button,
    ''' followed by an empty DivLoadBl container and save/clear buttons.
    ''' </summary>
    Private Sub GetDutyPlan(Optional ByVal _bldCode As String = "", Optional ByVal _florCode As String = "", Optional ByVal _empCode As String = "")
        Dim _GenFun As New GenFunction
        Dim _HouseKeepingBLL As New HouseKeepingBLL
        Dim _ReturnString As String
        Dim mSb As New StringBuilder
        Dim dtLocD As New DataTable
        Dim dtRomSD As New DataTable
        Dim _dt As New DataTable

        Try
            mSb.AppendLine(" <div id='DivDashBoardOP1' class=' ' style='display:flex;width:auto;border: 1px solid #e4e4e4;padding:2px;height: 470px;background-color: rgba(255,255,255,.5);margin: 10px 10px 10px;'>")
            mSb.AppendLine(" <div id='EmployeeDiv'  class='LGBorder' style='width: 99%; margin-bottom: 0px;height: auto;top: 0px;min-height: 128PX;margin-right: 0px;'> ")
            mSb.AppendLine(" <table style='width:48%'>")
            mSb.AppendLine(" <tr><td style='vertical-align:top;'>")
            mSb.AppendLine("<div style='width:100%;' style='width:97%;' >")
            mSb.AppendLine("<div class='divHeader'>")
            mSb.AppendLine("<label style='display:none;'>Employee </label>")
            mSb.AppendLine("<select name='cmbEmployee' id='cmbEmployee' tabindex='1' runat='server' class='cmbEmployee StyleCombo' style='width:30%;'>")
            mSb.AppendLine("<option value='NON'>SELECT EMPLOYEE</option>")

            _dt = New DataTable
            ' Employees of the "HK" group fill the employee select. The leading 'NON' option
            ' stands for no selection.
            _dt = _HouseKeepingBLL.GetEmployee("HK", "", "")

            For Each row As DataRow In _dt.Rows
                mSb.Append("<option value='" & row("EMPCODE") & "'>" & row("EMPNAME") & "</option>")
            Next
            _dt.Dispose()
            mSb.AppendLine("</select>")


            'Shift
            mSb.AppendLine("<label style='display:none;'>Shift  </label>")
            mSb.AppendLine("<select name='cmbShift' id='cmbShift' tabindex='2' class='cmbShift StyleCombo' style='width:30%;'>")
            mSb.AppendLine("<option value='NON'>SELECT SHIFT</option>")
            _dt = New DataTable

            _dt = _HouseKeepingBLL.GetHkShift("")
            For Each row As DataRow In _dt.Rows
                mSb.Append("<option value='" & row("SH_CODE") & "'>" & row("SHC_NAME") & "</option>")
            Next
            _dt.Dispose()
            mSb.AppendLine("</select>")

            'Weekly Off.
            mSb.AppendLine("<label style='display:none;'>Weekly Off  </label>")
            mSb.AppendLine("<select name='cmbWOff' id='cmbWOff' tabindex='3' class='cmbWOff StyleCombo' style='width:30%;'>")
            ' 'select' marks that no choice has been made yet, while 'NON' is a real choice
            ' meaning the employee has no weekly off day.
            mSb.AppendLine("<option value='select'>SELECT WEEKOFF</option>")
            mSb.AppendLine("<option value='NON'>No Week Off</option>")
            mSb.AppendLine("<option value='SUN'>SUNDAY</option>")
            mSb.AppendLine("<option value='MON'>MONDAY</option>")
            mSb.AppendLine("<option value='TUE'>TUESDAY</option>")
            mSb.AppendLine("<option value='WED'>WEDNESDAY</option>")
            mSb.AppendLine("<option value='THU'>THURSDAY</option>")
            mSb.AppendLine("<option value='FRI'>FRIDAY</option>")
            mSb.AppendLine("<option value='SAT'>SATURDAY</option>")
            mSb.AppendLine("</select>")

            mSb.AppendLine("<img  title='Add Employee' tabindex='5' src='../img/AddMaster.png' class='imgAddEmployee NewButton' style='top: 6px;padding:1px;'>")

            mSb.AppendLine("</div>")
            'table 
            mSb.AppendLine("<div id='divbody' class='LGBorder' style=' height: 104px; overflow: auto; width:100%;margin-left: 0px;'>")
            mSb.AppendLine("     <table width='100%' border='0' cellspacing='0' cellpadding='0' class='tblEmpDisplay CommonTable' style='padding:0px;padding-top:10px;'> ")
            mSb.AppendLine("       <tr>        ")
            mSb.AppendLine("         <th align='left'>Name</th>        ")
            mSb.AppendLine("         <th align='left'>Shift</th>       ")
            mSb.AppendLine("         <th align='left'>Off Day</th>     ")
            mSb.AppendLine("         <th align='center'>&nbsp;</th>      ")
            mSb.AppendLine("       </tr>       ")
            mSb.AppendLine("     </table>   ")
            mSb.AppendLine("</div>")
            mSb.AppendLine("<div>")
            mSb.AppendLine(" </td>")
            mSb.AppendLine(" <td>")

            ' Date Start 
            mSb.AppendLine("<div class='DivCon' style='width: 50%;height: 80%;max-height: 128px;position: absolute;right: 1%;top: 9px;'>")
            mSb.AppendLine(" <table width='100%' height:'100%'; class='EntryTlb' border='0' cellspacing='0' cellpadding='0'>       ")
            mSb.AppendLine("  <tr>       ")
            mSb.AppendLine("    <td>     ")
            mSb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0'>    ")

            mSb.AppendLine("  	<tr>     ")
            mSb.AppendLine("    <td style='white-space: nowrap;width:3%;'>     ")
            mSb.AppendLine("    <input type='radio' tabindex='6' class='RadioMonthly' runat='server' checked='true' onclick='afunctionforName(this);' name='RadShe' id='RadioMonthly'>        ")
            mSb.AppendLine("    <label for='RadioMonthly'>Monthly</label>            ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("    <td style='white-space: nowrap;width: 3%;'>     ")
            mSb.AppendLine("    	<input type='radio' tabindex='7' runat='server' onclick='afunctionforName(this);' class='RadioWeakely' name='RadShe' id='RadioWeakely' k=''>   ")
            mSb.AppendLine("     	<label for='RadioWeakely'>Weekly</label>          ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("    <td style='white-space: nowrap;width: 10%;'>     ")
            mSb.AppendLine("    	<input type='radio' tabindex='8' runat='server' onclick='afunctionforName(this);' class='RadioDaily' name='RadShe' id='RadioDaily'>   ")
            mSb.AppendLine("     	<label for='RadioDaily'>Daily</label>          ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("    <td style='white-space: nowrap;width: 10%;padding-left: 6px;'> ")
            mSb.AppendLine("    	<label style='vertical-align: -webkit-baseline-middle;'>  From Date</label>   ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("    <td style='white-space: nowrap;width: 10%;'> ")
            ' Format uses the current culture, and "/" in a custom pattern is replaced by that
            ' culture's date separator. The default From date is today.
            mSb.AppendLine("    	<input type='text' placeholder='Schedule From' tabindex='8' readonly='readonly' onkeypress='return numOnly(event)' id='txtFromDate' readonly='readonly' value='" & Format(Date.Now, "dd/MM/yyyy") & "' autocomplete='off' style='width: 100px; text-align:left;   height: 12px;' class='Mandatory txtFromDate input_single' ></input> <input type='hidden'   class='hidFrmDate' />")
            mSb.AppendLine("    </td>    ")

            mSb.AppendLine("    <td style='white-space: nowrap;width: 1%;'>     ")
            mSb.AppendLine("    <label style='vertical-align: -webkit-baseline-middle;margin-left: 10px;'>  To Date</label> ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("    <td style='white-space: nowrap;width: 10%;'>     ")
            ' The default To date is one month later. AddMonths clamps to the month's last day, so
            ' the 31st of January becomes the 28th or 29th of February.
            mSb.AppendLine("        <input type='text' placeholder='Schedule To' tabindex='9' onkeypress='return numOnly(event)' autocomplete='off' style='width: 100px; height: 12px; text-align:left;' readonly='readonly' id='txtToDate' value='" & Format(Date.Now.AddMonths(1), "dd/MM/yyyy") & "'   class='Mandatory txtToDate input_single '  ></input> <input type='hidden'   class='hidToDate' />")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("  </tr>      ")
            mSb.AppendLine("</table>     ")
            mSb.AppendLine("</td>        ")

            mSb.AppendLine(" <td colspan='2' align='center'  ><input type='button' title='Add New Building And Floor Block' tabindex='13' id='btnAdd' style='width:70px;height:25px;top:21'   value='ADD' class='NewButton' /></td>   ")
            mSb.AppendLine("  </tr>      ")

            mSb.AppendLine("  <tr>       ")
            mSb.AppendLine("    <td>     ")

            mSb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' style='margin-top: 17px;'>    ")
            mSb.AppendLine("      <tr>   ")

            mSb.AppendLine("        <td style='white-space: nowrap; width:5%;'>            ")
            mSb.AppendLine("        <label>Remarks</label>     ")
            mSb.AppendLine("        </td>  ")
            mSb.AppendLine("        <td style='white-space: nowrap; width:30%;'>            ")
            mSb.AppendLine("        <input type='text' id='txtRemarks' maxlength='150' autocomplete='off' tabindex='10' placeholder='Remarks' style='width: 66%;; text-align:left;  height: 12px;' class='Mandatory txtRemarks input_single '>   ")

            mSb.AppendLine("        </td>           ")
            mSb.AppendLine("        <td style='white-space: nowrap; width:13%;'>            ")
            mSb.AppendLine("        <label style='margin-left: 10px;' >Building</label>    ")
            mSb.AppendLine("        </td>  ")
            mSb.AppendLine("        <td style='white-space: nowrap; width:23%;'>            ")

            'Building Fillout
            dtLocD = New DataTable
            ' All buildings fill the building select. The first building's floors then pre-fill
            ' the floor select, so the two agree on first load.
            dtLocD = _HouseKeepingBLL.GetBuilding("")
            mSb.AppendLine("<select name='cmbBuilding' id='cmbBuilding' tabindex='11' runat='server' style='text-align:left;width:82%;' class='cmbBuilding StyleCombo' >")
            For Each row2 As DataRow In dtLocD.Rows
                mSb.Append("<option value='" & row2("BUILD_CODE") & "'>" & row2("BUILD_NAME") & "</option>")
            Next
            mSb.AppendLine("        </td>")
            mSb.AppendLine("        <td style='white-space: nowrap; width:6%;'>            ")
            mSb.AppendLine("        <label>Floor</label>")
            mSb.AppendLine("        </td>")
            mSb.AppendLine("        <td style='white-space: nowrap; width:10%;'>            ")
            'Floor
            dtRomSD = New DataTable
            Dim _filter As String = ""
            ' Rows(0) needs at least one building. With none, this throws, the Catch logs it, and
            ' nothing is written to the response.
            _filter = " AND BUILD_CODE='" & dtLocD.Rows.Item(0).Item("BUILD_CODE").ToString.Trim & "' "
            dtRomSD = _HouseKeepingBLL.RetriveBuildingFloor(_filter)

            mSb.AppendLine("<div id='DivFloorCmb' style='  margin-left: 0PX;    margin-top: 0PX; top: 3px;'><select name='cmbFloorF' id='cmbFloorF' tabindex='12' runat='server' style='text-align:left; width:81%;margin-top: -3px;' class='cmbFloorF StyleCombo' >")
            For Each row2 As DataRow In dtRomSD.Rows
                mSb.Append("<option value='" & row2("FLOOR_CODE") & "'>" & row2("FLOOR_DESC") & "</option>")
            Next
            dtRomSD.Dispose()
            dtLocD.Dispose()
            mSb.AppendLine("        </select> </div>      ")
            mSb.AppendLine("        </td>           ")
            mSb.AppendLine("      </tr>")
            mSb.AppendLine("    </table>  ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("  </tr>")
            mSb.AppendLine("</table>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("  </tr>")
            mSb.AppendLine("</table>")
            mSb.AppendLine("<div  id='DivMain' class='' " & " style='height: 310px;'>")
            mSb.AppendLine("<div  class='DivLoadBl' >")
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")

            mSb.AppendLine("<div id='BottomSaveDiv' class='LGBorder LGShadow'>")
            mSb.AppendLine("<input type='button' tabindex='18' title='Save Duty Plan' accesskey='s' style='width:126px;height:30px;top:-4px;' id='btnSaveDutyPlan' value='SaveDutyPlan[Alt+S]' class='NewButton'>")
            mSb.AppendLine("<input type='button' tabindex='19' title='Clear'accesskey='c' style='width:100px;height:30px;top:-4px;' id='btnCanel' value='Clear[Alt+C]' class='NewButton'></div>")

            Response.Write(mSb.ToString)
        Catch ex As Exception

            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
            ' _dt is disposed in both Catch and Finally; disposing a DataTable twice does not
            ' throw.
            _dt.Dispose()

        Finally
            _dt.Dispose()
            _HouseKeepingBLL = Nothing
            _GenFun = Nothing

            ' Clearing the builder after Response.Write has no effect on what was sent, because
            ' the text was already written.
            mSb.Clear()


        End Try

    End Sub

    ''' <summary>
    ''' Renders one building/floor block for the duty plan form, using the first row
    ''' RetriveBuildingFloor returns for the filter. It holds the block's codes in hidden inputs and
    ''' a title of building &gt; floor. A location select with the floor's active locations and a
    ''' room select with its beds follow, each with select-all, add button and empty container. No
    ''' matching floor writes an empty string.
    ''' </summary>
    Private Sub GetDutyPlanEx(Optional ByVal _bldCode As String = "", Optional ByVal _florCode As String = "")
        Dim _GenFun As New GenFunction
        Dim _HouseKeepingBLL As New HouseKeepingBLL
        Dim _ReturnString As String
        Dim mSb As New StringBuilder

        Dim dtRomSD As New DataTable
        Dim dtFlor As DataTable
        Dim sbLoc As New StringBuilder
        Dim _filter As String = ""
        Try

            ' With both codes empty the filter is empty, and the block is still drawn from the
            ' first floor row returned.
            If _bldCode.Trim.Length > 0 Then
                _filter = _filter & " AND BUILD_CODE='" & _bldCode.Replace("'", "''") & "' "
            End If
            If _florCode.Trim.Length > 0 Then
                _filter = _filter & " AND FLOOR_CODE='" & _florCode.Replace("'", "''") & "' "
            End If

            dtFlor = _HouseKeepingBLL.RetriveBuildingFloor(_filter)


            If dtFlor.Rows.Count > 0 Then

                mSb.AppendLine("<div  class='FloorDiv cssFloor' id='floordiv' style='width:97%;'>")
                ' The building and floor codes go into hidden inputs with the classes hidBlcodePa
                ' and hidFlcodePa, which the client reads to know which block a chosen item
                ' belongs to.
                mSb.AppendLine("<input type='hidden' value='" & dtFlor.Rows.Item(0)("BUILD_CODE").Trim.ToString & "' class='hidBlcodePa'/> <input type='hidden' value='" & dtFlor.Rows.Item(0)("FLOOR_CODE").Trim.ToString & "' class='hidFlcodePa'/>")
                mSb.AppendLine("<h1 style='background-color: rgb(180,180,180);text-align: center;color:black;'>" & dtFlor.Rows.Item(0)("BUILD_NAME").Trim.ToString & " > " & dtFlor.Rows.Item(0)("FLOOR_DESC").Trim.ToString)
                mSb.AppendLine("<label></label> </h1>")
                mSb.AppendLine("<div id='LocationDiv' class='LocationDiv  LGBorder' style='height:122px;'>")
                mSb.AppendLine("<div class='locRomDivHeader divHeader'>")
                mSb.AppendLine("<label>Location</label>")
                mSb.AppendLine("<select name='cmbLocation' id='cmbLocation' tabindex='14'  class='cmbLocation StyleCombo' >")
                dtRomSD = New DataTable

                ' Only active locations (HLC_STATUS 'Y') on this building and floor are offered.
                dtRomSD = _HouseKeepingBLL.RetriveHKLocation("", " AND L.HLC_STATUS='Y' AND L.FLOOR_CODE='" & dtFlor.Rows.Item(0)("FLOOR_CODE").Trim.ToString & "' AND L.BUILD_CODE='" & dtFlor.Rows.Item(0)("BUILD_CODE").Trim.ToString & "' ")
                For Each orow2 As DataRow In dtRomSD.Rows
                    mSb.Append("<option value='" & orow2("HL_CODE") & "'>" & orow2("HLC_LOCATION") & "</option>")
                    sbLoc.Append("<option value='" & orow2("HL_CODE") & "'>" & orow2("HLC_LOCATION") & "</option>")
                Next
                dtRomSD.Dispose()
                mSb.AppendLine("</select>")
                mSb.AppendLine("<input type='checkbox' name='chklocation'   runat='server'  title='SelectAll' id='chklocation' tabindex='16'  class='checkbox chklocation'  style='height: 20px;font-size: 30px; width: 17px;' >")
                mSb.AppendLine("<img  title='Add Location' tabindex='15'  src='../img/AddMaster.png' class='imgAddLocation NewButton' style='top: 6px;padding:1px;'>")
                mSb.AppendLine("</div>")
                mSb.AppendLine("<div id='DivContents' class='DivContents'>")
                mSb.AppendLine("</div>")
                mSb.AppendLine("</div>")
                'Room DIV

                mSb.AppendLine(" <div id='RoomDiv' class='rommDiv LGBorder' style='height:122px;'>")
                mSb.AppendLine("<div class='locRomDivHeader divHeader'>")
                mSb.AppendLine("<label>Room/BED</label>")
                mSb.AppendLine("<select name='cmbRoom' id='cmbRoom' tabindex='16'  runat='server'  class='cmbRoom StyleCombo' >")
                dtRomSD = New DataTable
                ' Rooms are found through the nursing stations on the floor. This filter is passed
                ' without a leading AND, unlike the location filter above.
                dtRomSD = _HouseKeepingBLL.GetHkroomsBasedOnFloor(" NURSTATION.FLOOR_CODE='" & dtFlor.Rows.Item(0)("FLOOR_CODE").Trim.ToString & "'  AND NURSTATION.BUILD_CODE='" & dtFlor.Rows.Item(0)("BUILD_CODE").Trim.ToString & "'")
                For Each orow2 As DataRow In dtRomSD.Rows
                    mSb.Append("<option value='" & orow2("BD_CODE") & "'>" & orow2("BDC_NO") & "</option>")
                Next
                dtRomSD.Dispose()
                mSb.AppendLine("</select>")
                mSb.AppendLine("<input type='checkbox' name='chkroom' title='SelectAll'  runat='server'  id='chkroom' tabindex='16'  class='chkroom checkbox'  style='height: 20px;font-size: 30px; width: 17px;' >")
                mSb.AppendLine("<img  title='Add Room' tabindex='17'  src='../img/AddMaster.png' class='imgAddRoom NewButton' style='top: 6px;padding:1px;'>")
                mSb.AppendLine("</div>")
                mSb.AppendLine("<div class='divRooms RoomDiv' >")

                mSb.AppendLine(" </div>")

                mSb.AppendLine(" </div>")

                mSb.AppendLine(" </div>")
            End If
            Response.Write(mSb.ToString)

        Catch ex As Exception


            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
            dtRomSD.Dispose()
            dtFlor.Dispose()
        Finally
            dtFlor.Dispose()
            dtRomSD.Dispose()
            _HouseKeepingBLL = Nothing
            _GenFun = Nothing

            mSb.Clear()

        End Try

    End Sub

    ''' <summary>
    ''' Loads a saved duty plan by serial code and spreads its detail rows over four tables:
    ''' employee/shift/week-off, locations, rooms and building/floor pairs. Each table is reduced to
    ''' distinct rows and passed, with a one-row header table, to the GetDutyPlan function. The HTML
    ''' it returns is written out. There is no Try here, so a failure surfaces in Page_Load's
    ''' logger.
    ''' </summary>
    Private Sub RetriveDutyPlan(Optional ByVal dpSlCode As String = "", Optional ByVal Mode As String = "")
        Dim _HouseKeepingBLL As New HouseKeepingBLL
        Dim dt As DataTable
        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim dt4 As New DataTable
        '         ONLY EMP SHIFT WOFF ADD BUTTON
        Dim dtEmp As DataTable
        'ONLY LOCATIONS
        Dim dtLoc As DataTable
        ' ONLY ROOMS
        Dim dtRom As DataTable
        'ONLY BUILDING FLOOR
        Dim dtMaindetl As DataTable
        Dim drow As DataRow
        Dim drowMainDet As DataRow
        Dim drowLoc As DataRow
        Dim drowRom As DataRow
        Dim drowDateRemarks As DataRow

        dtEmp = New DataTable
        dtLoc = New DataTable
        dtRom = New DataTable
        dtMaindetl = New DataTable

        ' A one-row table carries the plan header (dates, remarks, schedule type) into GetDutyPlan
        ' together with the detail tables. Its columns are strings, so the dates are stored as
        ' text.
        Dim dtDateReMarkDetl As New DataTable
        dtDateReMarkDetl.Columns.Add("FrmDate", GetType(String))
        dtDateReMarkDetl.Columns.Add("ToDate", GetType(String))
        dtDateReMarkDetl.Columns.Add("REmarks", GetType(String))
        dtDateReMarkDetl.Columns.Add("SH_Type", GetType(String))
        drowDateRemarks = dtDateReMarkDetl.NewRow


        Dim _dutyPlanDto As HK_DutyPlanDto
        _dutyPlanDto = _HouseKeepingBLL.GetDutyPlan(dpSlCode.Trim)
        drowDateRemarks("FrmDate") = _dutyPlanDto.FromDate
        drowDateRemarks("ToDate") = _dutyPlanDto.ToDate
        drowDateRemarks("REmarks") = _dutyPlanDto.Remarks
        drowDateRemarks("SH_Type") = _dutyPlanDto.SheduleType
        dtDateReMarkDetl.Rows.Add(drowDateRemarks)
        dtDateReMarkDetl.AcceptChanges()

        dtEmp.Columns.Add("ECode", GetType(String))
        dtEmp.Columns.Add("ShCode", GetType(String))
        dtEmp.Columns.Add("WekCode", GetType(String))

        dtLoc.Columns.Add("LocCode", GetType(String))
        dtLoc.Columns.Add("BlCode", GetType(String))
        dtLoc.Columns.Add("FlCode", GetType(String))

        dtRom.Columns.Add("Rcode", GetType(String))
        dtRom.Columns.Add("BlCode", GetType(String))
        dtRom.Columns.Add("FlCode", GetType(String))
        dtRom.Columns.Add("NsCode", GetType(String))


        dtMaindetl.Columns.Add("BlCode", GetType(String))
        dtMaindetl.Columns.Add("FlCode", GetType(String))


        ' Every detail row adds one employee row and one building/floor row. It adds a location
        ' row only when it has a location code, and a room row only when it has both a bed code
        ' and a nursing station code.
        For Each _dutyDetl As HK_DutyPlanDetailDto In _dutyPlanDto.DPDetailsList
            drow = dtEmp.NewRow
            drow("ECode") = _dutyDetl.EmployeeCode
            drow("ShCode") = _dutyDetl.ShiftCode
            drow("WekCode") = _dutyDetl.sWeakelyOff
            dtEmp.Rows.Add(drow)
            dtEmp.AcceptChanges()
            ' A detail with location L1 and no bed adds employee, location and building/floor rows
            ' but no room row.
            If _dutyDetl.HospLocationCode.ToString.Trim.Length > 0 Then
                drowLoc = dtLoc.NewRow
                drowLoc("LocCode") = _dutyDetl.HospLocationCode
                drowLoc("BlCode") = _dutyDetl.sBldCode
                drowLoc("FlCode") = _dutyDetl.sFlCode
                dtLoc.Rows.Add(drowLoc)
                dtLoc.AcceptChanges()
            End If

            If _dutyDetl.BedCode.Trim.Length > 0 And _dutyDetl.NSCode.Trim.Length > 0 Then
                drowRom = dtRom.NewRow
                drowRom("Rcode") = _dutyDetl.BedCode
                drowRom("BlCode") = _dutyDetl.sBldCode
                drowRom("FlCode") = _dutyDetl.sFlCode
                drowRom("NsCode") = _dutyDetl.NSCode
                dtRom.Rows.Add(drowRom)
                dtRom.AcceptChanges()
            End If
            drowMainDet = dtMaindetl.NewRow
            drowMainDet("BlCode") = _dutyDetl.sBldCode
            drowMainDet("FlCode") = _dutyDetl.sFlCode
            dtMaindetl.Rows.Add(drowMainDet)
            dtMaindetl.AcceptChanges()

        Next

        ' ToTable(True) keeps distinct rows across all columns. Five details for the same
        ' employee, shift and week-off collapse to one table row, and two details on the same
        ' building/floor give one floor block.
        dt4 = dtMaindetl.DefaultView.ToTable(True)
        dt = dtEmp.DefaultView.ToTable(True)

        dt1 = dtLoc.DefaultView.ToTable(True)

        dt2 = dtRom.DefaultView.ToTable(True)


        Dim _Dutyplan As String
        ' Passing five DataTables and a mode string resolves to the Function overload of
        ' GetDutyPlan, not the Sub of the same name.
        _Dutyplan = GetDutyPlan(dt, dt1, dt2, dt4, dtDateReMarkDetl, Mode)
        Response.Write(_Dutyplan)
    End Sub


    ''' <summary>
    ''' Registers a client script block with ScriptManager. addScriptTag wraps the code in a jQuery
    ''' document-ready call. The key joins the current time, to the second, with a Rnd value, so two
    ''' blocks registered within the same second still get different keys and both are emitted.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " & Script & "});"

        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)

    End Sub

    ''' <summary>
    ''' Builds the duty plan edit form around existing data and returns it as a string. Employee,
    ''' shift and week-off rows come from _dtEmpDist, and the floor blocks are nested from
    ''' GetDutyPlanEx. In mode "E" the header table fills dates, remarks and the checked schedule
    ''' radio. A failure is logged, and the function then returns Nothing, so the caller writes
    ''' nothing.
    ''' </summary>
    Private Function GetDutyPlan(ByVal _dtEmpDist As DataTable, ByVal _dtLocDist As DataTable, ByVal _dtRomDist As DataTable, ByVal _dtmainDist As DataTable, ByVal _dtDateRemark As DataTable, ByVal Mode As String) As String
        Dim _GenFun As New GenFunction
        Dim _HouseKeepingBLL As HouseKeepingBLL
        Dim _ReturnString As String
        Dim mSb As New StringBuilder
        Dim dt As New DataTable
        Dim dtLocD As New DataTable
        Dim dtRomSD As New DataTable
        Dim _dt As New DataTable
        Dim _filter As String
        Dim srWekOff As String
        _HouseKeepingBLL = New HouseKeepingBLL
        srWekOff = ""
        _filter = ""
        Dim _FrmDate As Date = Nothing
        Dim _ToDate As Date = Nothing
        Dim _ReMarks As String = ""
        Dim _scheduleTyp As String = ""

        If Mode = "E" Then
            ' The header columns are strings, so these assignments convert the text back to Date
            ' implicitly; the dates make a round trip through text between the two methods.
            _FrmDate = _dtDateRemark.Rows(0).Item("FrmDate")
            _ToDate = _dtDateRemark.Rows(0).Item("ToDate")
            _ReMarks = _dtDateRemark.Rows(0).Item("REmarks")
            _scheduleTyp = _dtDateRemark.Rows(0).Item("SH_Type")
        Else
            ' For a Date, Nothing is its default value. These values are only formatted in the
            ' Mode "E" branches, so the default never reaches the page.
            _FrmDate = Nothing
            _ToDate = Nothing
            _ReMarks = ""

        End If

        Try
            mSb.AppendLine(" <div id='DivDashBoardOP' class=' ' style='display:flex;width:auto;border: 1px solid #e4e4e4;padding:2px;height: 470px;'>")
            mSb.AppendLine(" <div id='EmployeeDiv'  class='LGBorder' style='width: 99%; margin-bottom: 0px;height: auto;top: 0px;min-height: 128PX;margin-right: 0px;'> ")
            mSb.AppendLine(" <table style='width: 48%;'>")
            mSb.AppendLine(" <tr><td style='vertical-align:top;'>")
            mSb.AppendLine("<div style='height: 111px;border: 1px solid #e4e4e4;width: 100%;overflow:  auto;'>")
            mSb.AppendLine("<div class='divHeader'   style='width:auto;'>")
            mSb.AppendLine("<label>Employee</label>")
            mSb.AppendLine("<select name='cmbEmployee' id='cmbEmployee' tabindex='1' runat='server' class='cmbEmployee StyleCombo' style='width:30%;'>")
            dt = New DataTable
            dt = _HouseKeepingBLL.GetEmployee("HK", "", "")

            For Each row As DataRow In dt.Rows
                mSb.Append("<option value='" & row("EMPCODE") & "'>" & row("EMPNAME") & "</option>")
            Next
            dt.Dispose()
            mSb.AppendLine("</select>")
            mSb.AppendLine("<label>Shift</label>")
            mSb.AppendLine("<select name='cmbShift' tabindex='4' class='cmbShift StyleCombo' style='width:50px;'>")

            _dt = New DataTable

            _dt = _HouseKeepingBLL.GetHkShift("")
            For Each row As DataRow In _dt.Rows
                mSb.Append("<option value='" & row("SH_CODE") & "'>" & row("SHC_NAME") & "</option>")
            Next
            _dt.Dispose()
            mSb.AppendLine("</select>")

            'Weekly Off.
            mSb.AppendLine("<label>Weekly Off</label>")
            mSb.AppendLine("<select name='cmbWOff' tabindex='5'  class='cmbWOff StyleCombo' style='width:50px;'>")
            mSb.AppendLine("<option value='NON'>No Week Off</option>")
            mSb.AppendLine("<option value='SUN'>SUNDAY</option>")
            mSb.AppendLine("<option value='MON'>MONDAY</option>")
            mSb.AppendLine("<option value='TUE'>TUE</option>")
            mSb.AppendLine("<option value='WED'>WEDNESDAY</option>")
            mSb.AppendLine("<option value='THU'>THURSDAY</option>")
            mSb.AppendLine("<option value='FRI'>FRIDAY</option>")
            mSb.AppendLine("<option value='SAT'>SATURDAY</option>")
            mSb.AppendLine("</select>")
            mSb.AppendLine("<img  title='Add Employee' tabindex='6'  src='../img/AddMaster.png' class='imgAddEmployee NewButton' style='top: 6px;padding:1px;'>")
            mSb.AppendLine("</div>")

            'table 
            mSb.AppendLine("     <table width='100%' border='0' cellspacing='0' cellpadding='0' class='tblEmpDisplay CommonTable' style='padding:0px;padding-top:10px;' > ")
            mSb.AppendLine("       <tr>        ")
            mSb.AppendLine("         <th align='left'>Name</th>        ")
            mSb.AppendLine("         <th align='left'>Shift</th>       ")
            mSb.AppendLine("         <th align='left'>Off Day</th>     ")
            mSb.AppendLine("         <th align='center'>&nbsp;</th>      ")
            mSb.AppendLine("       </tr>       ")

            For Each dr As DataRow In _dtEmpDist.Rows

                Dim _EmpDesc As New DataTable
                Dim _ShiftDesc As New DataTable
                ' Shift and employee names are looked up per plan row, two queries per employee,
                ' to show readable names beside the hidden codes.
                _ShiftDesc = _HouseKeepingBLL.GetHkShift("SHIFTMAST.SH_CODE='" & dr("ShCode").ToString & "'")
                _EmpDesc = _HouseKeepingBLL.GetEmployee("HK", " AND EMPMASTER.EM_CODE='" & dr("ECode").ToString & "'")
                ' Week-off codes map to the labels used by the select; "TUE" is shown as "TUE"
                ' while the other days are spelled out.
                Select Case dr("WekCode").ToString
                    Case "NON"
                        srWekOff = "No Week Off"
                    Case "SUN"
                        srWekOff = "SUNDAY"
                    Case "MON"
                        srWekOff = "MONDAY"
                    Case "TUE"
                        srWekOff = "TUE"
                    Case "WED"
                        srWekOff = "WEDNESDAY"
                    Case "THU"
                        srWekOff = "THURSDAY"
                    Case "FRI"
                        srWekOff = "FRIDAY"
                    Case "SAT"
                        srWekOff = "SATURDAY"


                End Select

                mSb.AppendLine("       <tr>        ")
                ' Rows(0) assumes the employee and shift codes still exist. A missing one throws,
                ' and the Catch makes the whole function return Nothing.
                mSb.AppendLine("       <td> <label class='lblEmpName'>" & _EmpDesc.Rows.Item(0).Item("EMPNAME").ToString.Trim & "</label>   </td>   ")
                mSb.AppendLine("       <td><label class='lblShiftName'> " & _ShiftDesc.Rows.Item(0).Item("SHC_NAME").ToString.Trim & "  </label> </td>   ")
                mSb.AppendLine("       <td><label class='lblWofName'> " & srWekOff & " </label> </td>   ")
                ' The hidden inputs hold employee, shift and week-off codes, which the client
                ' reads back when saving.
                mSb.AppendLine("       <td><input type='hidden' value=" & _EmpDesc.Rows.Item(0).Item("EMPCODE").ToString.Trim & "   class='hidEmpCode' /><input type='hidden' value=" & _ShiftDesc.Rows.Item(0).Item("SH_CODE").ToString.Trim & "   class='hidShiftCode' /><input type='hidden'  value=" & dr("WekCode").ToString.Trim & "  class='hidWOffCode' /> <input type='image' src='../img/closeBtn.gif' class='btnDelEmp btnDelEmpCon' title='Delete Employee Schedule'></td>   ")
                mSb.AppendLine("       </tr>       ")

            Next
            mSb.AppendLine("     </table>   ")
            mSb.AppendLine("<div>")
            mSb.AppendLine(" </td>")
            mSb.AppendLine(" <td>")
            mSb.AppendLine("<div class='DivCon' style='width: 50%;height: 100px;position: absolute;right: 1%;top: 9px;'>")
            mSb.AppendLine(" <table width='100%' class='EntryTlb' border='0' cellspacing='0' cellpadding='5'>       ")
            mSb.AppendLine("  <tr>       ")
            mSb.AppendLine("    <td>     ")
            mSb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0'>    ")

            mSb.AppendLine("  	<tr>     ")
            mSb.AppendLine("    <td style='white-space: nowrap;width:3%;'>     ")
            ' Schedule type "M", "W" or "D" decides which radio is rendered with checked and an
            ' onload handler; the other two are rendered plain.
            If _scheduleTyp = "M" Then
                mSb.AppendLine("         <input type='radio' tabindex='7' runat='server' onload='afunctionforName(this);' onclick='afunctionforName(this);' class='RadioMonthly' checked ='checked' name='RadShe' id='RadioMonthly' ></input>")
            Else
                mSb.AppendLine("     <input type='radio' tabindex='7' class='RadioMonthly' runat='server' checked='true' onclick='afunctionforName(this);' name='RadShe' id='RadioMonthly'>")
            End If
            mSb.AppendLine("    <label for='RadioMonthly'>Monthly</label>    ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("    <td style='white-space: nowrap;width: 3%;'>    ")
            If _scheduleTyp = "W" Then
                mSb.AppendLine("    <input type='radio' tabindex='8'  checked ='checked' onload='afunctionforName(this);' onclick='afunctionforName(this);' runat='server' class='RadioWeakely' name='RadShe' id='RadioWeakely'  ></input>    ")
            Else
                mSb.AppendLine("      <input type='radio' tabindex='8' runat='server' onclick='afunctionforName(this);' class='RadioWeakely' name='RadShe' id='RadioWeakely'>    ")
            End If
            mSb.AppendLine("     	<label for='RadioWeakely'>Weekly</label>     ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("    <td style='white-space: nowrap;width: 10%;'>  ")
            If _scheduleTyp = "D" Then
                mSb.AppendLine("    <input type='radio' tabindex='9'  checked ='checked' onload='afunctionforName(this);' onclick='afunctionforName(this);' runat='server' class='RadioDaily' name='RadShe' id='RadioDaily'  ></input>    ")
            Else
                mSb.AppendLine("      <input type='radio' tabindex='8' runat='server' onclick='afunctionforName(this);' class='RadioDaily' name='RadShe' id='RadioDaily'>    ")
            End If
            mSb.AppendLine("     	<label for='RadioDaily'>Daily</label>          ")
            mSb.AppendLine("    </td>    ")

            mSb.AppendLine("    <td style='white-space: nowrap;width: 24%; '> ")
            mSb.AppendLine("    	<label style='vertical-align: -webkit-baseline-middle;margin-left: 6%;'>  From Date</label>   ")
            ' Outside edit mode the dates default to today and one month later. In edit mode the
            ' saved dates are written into both the visible and the hidden input, formatted with
            ' the invariant culture.
            If Mode <> "E" Then
                mSb.AppendLine("        	<input type='text' placeholder='Schedule From' onkeypress='return numOnly(event)' readonly='readonly' tabindex='8' id='txtFromDate' value='" & Format(Date.Now, "dd/MM/yyyy") & "' autocomplete='off' style='width: 87px; text-align:left; height: 12px;' class='Mandatory txtFromDate input_single' ></input> <input type='hidden'   class='hidFrmDate' />")
            Else
                mSb.AppendLine("           <input type='text' placeholder='Schedule From' onkeypress='return numOnly(event)' readonly='readonly' id='txtFromDate' tabindex='9' autocomplete='off'    style='width: 87px; text-align:left;   height: 12px;' class='Mandatory txtFromDate input_single' value='" & _FrmDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' ></input> <input type='hidden'  value='" & _FrmDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' class='hidFrmDate' />")

            End If
            mSb.AppendLine("    </td>    ")

            mSb.AppendLine("    <td style='white-space: nowrap;width: 21%;'>  ")
            mSb.AppendLine("    <label style='vertical-align: -webkit-baseline-middle;margin-left: 0px; '>  To Date</label> ")
            If Mode <> "E" Then
                mSb.AppendLine("        <input type='text' placeholder='Schedule To' onkeypress='return numOnly(event)' tabindex='9' autocomplete='off' style='width: 87px; height: 12px; text-align:left;' readonly='readonly' id='txtToDate' value='" & Format(Date.Now.AddMonths(1), "dd/MM/yyyy") & "'   class='Mandatory txtToDate input_single '  ></input> <input type='hidden'   class='hidToDate' />")
            Else
                mSb.AppendLine("      <input type='text' placeholder='Schedule To' onkeypress='return numOnly(event)' tabindex='10' autocomplete='off'   style='width: 87px; text-align:left;   height: 12px; ' readonly='readonly' id='txtToDate'   class='Mandatory txtToDate input_single ' value='" & _ToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' ></input> <input type='hidden'  value=" & _ToDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " class='hidToDate' />")
            End If
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("  </tr>      ")
            mSb.AppendLine("</table>     ")
            mSb.AppendLine("</td>        ")

            mSb.AppendLine(" <td colspan='2' align='center' style='width: 20%;'> <input type='button' title='Add New Building And Floor Block' tabindex='13' id='btnAdd' value='ADD' class='NewButton' /></td>   ")
            mSb.AppendLine("  </tr>      ")


            mSb.AppendLine("  <tr>       ")
            mSb.AppendLine("    <td>     ")

            mSb.AppendLine("<div style='margin-top: -5px; width:100%; margin-left: 6%;'>")

            mSb.AppendLine("<div class='input_div' style='width:30%;'>")
            mSb.AppendLine("        <label style='margin-left: -9px;'>Remarks</label>     ")
            mSb.AppendLine("           <input type='text' autocomplete='off' maxlength='150' tabindex='11'  style='width: 97%; text-align:left;  height: 12px;' class='Mandatory txtRemarks input_single ' value='" & _ReMarks.Trim & "' ></input>")
            mSb.AppendLine("        </div>           ")
            mSb.AppendLine("<div class='input_div' style='width:30%;'>")

            mSb.AppendLine("        <label style='margin-left: 0px;'>Building</label>    ")

            dtLocD = New DataTable
            dtLocD = _HouseKeepingBLL.GetBuilding("")
            mSb.AppendLine("<select name='cmbBuilding' id='cmbBuilding' tabindex='11' runat='server' style='text-align:left;width:100%;' class='cmbBuilding StyleCombo' >")

            For Each row2 As DataRow In dtLocD.Rows
                mSb.Append("<option value='" & row2("BUILD_CODE") & "'>" & row2("BUILD_NAME") & "</option>")
            Next
            mSb.AppendLine("</select> ")
            mSb.AppendLine("</div>")
            'Floor
            mSb.AppendLine("<div class='input_div' style=''>")
            mSb.AppendLine("        <label>Floor</label>")

            dtRomSD = New DataTable
            _filter = ""
            ' The floor select is filled for the first building in the list, as in the blank form,
            ' and not for the buildings in the plan.
            _filter = " AND BUILD_CODE='" & dtLocD.Rows.Item(0).Item("BUILD_CODE").ToString.Trim & "' "
            dtRomSD = _HouseKeepingBLL.RetriveBuildingFloor(_filter)

            mSb.AppendLine("<div id='DivFloorCmb' style=' margin-left: 0%;   margin-top: 0%; top: 0px;'><select name='cmbFloorF' id='cmbFloorF' tabindex='12' runat='server' style='text-align:left; width:81%; margin-left: 0px;' class='cmbFloorF StyleCombo' >")

            For Each row2 As DataRow In dtRomSD.Rows
                mSb.Append("<option value='" & row2("FLOOR_CODE") & "'>" & row2("FLOOR_DESC") & "</option>")
            Next
            dtRomSD.Dispose()
            dtLocD.Dispose()
            mSb.AppendLine("        </select>    </div>   ")
            mSb.AppendLine("        </div>           ")
            mSb.AppendLine("        </div>           ")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("  </tr>")
            mSb.AppendLine("</table>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("    </td>    ")
            mSb.AppendLine("  </tr>")
            mSb.AppendLine("</table>")
            mSb.AppendLine("<div  id='DivMain' class='LGBorder ' style='bottom: 5px;position: absolute;box-sizing:  border-box;'>")
            mSb.AppendLine("<div  class='DivLoadBl'>")
            ' The nested floor blocks come from GetDutyPlanEx. If it returned Nothing, AppendLine
            ' adds just a line break and the block area stays empty.
            mSb.AppendLine(GetDutyPlanEx(_dtLocDist, _dtRomDist, _dtmainDist))
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")
            mSb.AppendLine("    </div>        ")
            mSb.AppendLine("<div id='BottomSaveDiv' class='LGBorder LGShadow'>")
            mSb.AppendLine("<input type='button' tabindex='18' title='Save Duty Plan' accesskey='s' style='width:126px;height:30px;top:-4px;' id='btnSaveDutyPlan' value='SaveDutyPlan[Alt+S]' class='NewButton'>")
            mSb.AppendLine("<input type='button' tabindex='19' title='Clear'accesskey='c' style='width:100px;height:30px;top:-4px;' id='btnCanel' value='Clear[Alt+C]' class='NewButton'></div>")
            mSb.AppendLine("</div>")
            ' The function's value is set from ToString before Finally clears the builder. The
            ' returned string is a separate copy and is not affected by the clear.
            GetDutyPlan = mSb.ToString

        Catch ex As Exception

            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
            _dt.Dispose()
        Finally
            _dt.Dispose()
            _HouseKeepingBLL = Nothing
            _GenFun = Nothing

            mSb.Clear()


        End Try

    End Function
    ''' <summary>
    ''' For each distinct building/floor pair, returns a block whose location and room dropdowns
    ''' leave out items already in the plan. Under each dropdown it lists the planned items as
    ''' removable chips with hidden codes. An empty pair table returns an empty string; a failure
    ''' returns Nothing.
    ''' </summary>
    Private Function GetDutyPlanEx(ByVal _dtLocDist As DataTable, ByVal _dtRomDist As DataTable, ByVal _dtmainDist As DataTable) As String
        Dim _GenFun As New GenFunction
        Dim _HouseKeepingBLL As New HouseKeepingBLL
        Dim _ReturnString As String
        Dim mSb As New StringBuilder

        Dim dtRomSD As New DataTable
        Dim dtRomSDAct As New DataTable
        Dim dtFlor As New DataTable
        Dim _filter As String = ""
        Try
            If _dtmainDist.Rows.Count > 0 Then
                For Each _mRow As DataRow In _dtmainDist.Rows
                    _filter = ""
                    _filter = _filter & " AND BUILD_CODE='" & _mRow("BlCode").Trim.ToString & "' "
                    _filter = _filter & " AND FLOOR_CODE='" & _mRow("FlCode").Trim.ToString & "' "
                    ' The floor lookup only supplies the block title. When the pair no longer
                    ' exists, the block is still drawn, with a "NO Building Found > NO Floor
                    ' Found" title.
                    dtFlor = _HouseKeepingBLL.RetriveBuildingFloor(_filter)
                    mSb.AppendLine("<div  class='FloorDiv cssFloor' style='width:97%; margin-left: 9px;'>")
                    mSb.AppendLine("<input type='hidden' value='" & _mRow("BlCode").Trim.ToString & "' class='hidBlcodePa'/> <input type='hidden' value='" & _mRow("FlCode").Trim.ToString & "' class='hidFlcodePa'/>")
                    If dtFlor.Rows.Count > 0 Then
                        mSb.AppendLine("<h1 style='background-color: rgb(180,180,180);text-align: center;color:black;'>" & dtFlor.Rows.Item(0)("BUILD_NAME").Trim.ToString & " > " & dtFlor.Rows.Item(0)("FLOOR_DESC").Trim.ToString & "")
                    Else
                        mSb.AppendLine("<h1>NO Building Found > NO Floor Found")
                    End If
                    mSb.AppendLine("<label></label> </h1>")
                    mSb.AppendLine("<div id='LocationDiv' class='LocationDiv LGBorder' style='width:47%;' >")
                    mSb.AppendLine("<div class='locRomDivHeader divHeader'>")
                    mSb.AppendLine("<label>Location</label>")
                    mSb.AppendLine("<select name='cmbLocation' id='cmbLocation' tabindex='15'  class='cmbLocation StyleCombo' >")
                    dtRomSD = New DataTable
                    dtRomSD = _HouseKeepingBLL.RetriveHKLocation("", "  AND L.HLC_STATUS='Y' AND L.FLOOR_CODE='" & _mRow("FlCode").Trim.ToString & "' AND L.BUILD_CODE='" & _mRow("BlCode").Trim.ToString & "'")

                    ' Planned locations are removed from the offered list. For unchanged rows,
                    ' Delete only marks the row, and AcceptChanges after each inner pass removes
                    ' it. Available L1, L2 and L3 with L2 planned leaves L1 and L3 in the
                    ' dropdown.
                    For Each _lRow As DataRow In _dtLocDist.Rows
                        For Each dr As DataRow In dtRomSD.Rows
                            If dr("HL_CODE").ToString.Trim = _lRow("LocCode").ToString.Trim And dr("BUILD_CODE").ToString.Trim = _lRow("BlCode").ToString.Trim And dr("FLOOR_CODE").ToString.Trim = _lRow("FlCode").ToString.Trim Then
                                dr.Delete()

                            End If
                            ' The loops stop early once the offered list is empty, since nothing
                            ' more can be removed from it.
                            If dtRomSD.Rows.Count > 0 Then
                            Else
                                Exit For
                            End If
                        Next
                        dtRomSD.AcceptChanges()
                        If dtRomSD.Rows.Count > 0 Then
                        Else
                            Exit For
                        End If
                    Next
                    For Each orow2 As DataRow In dtRomSD.Rows
                        mSb.Append("<option value='" & orow2("HL_CODE") & "'>" & orow2("HLC_LOCATION") & "</option>")
                    Next
                    dtRomSD.Dispose()
                    mSb.AppendLine("</select>")
                    mSb.AppendLine("<input type='checkbox' name='chklocation'  runat='server' title='SelectAll'  id='chklocation' tabindex='16'  class='checkbox chklocation'  style='height: 20px;font-size: 30px; width: 17px;' >")
                    mSb.AppendLine("<img  title='Add Location'  src='../img/AddMaster.png' tabindex='16' class='imgAddLocation NewButton' style='top: 6px;padding:1px;'>")
                    mSb.AppendLine("</div>")
                    mSb.AppendLine("<div id='DivContents' class='DivContents'>")

                    ' Each planned location is looked up again, restricted to this block's
                    ' building and floor. A location planned on another floor returns no row here
                    ' and is skipped, so each block shows only its own chips.
                    For Each _lRow As DataRow In _dtLocDist.Rows
                        dtRomSDAct = New DataTable
                        dtRomSDAct = _HouseKeepingBLL.RetriveHKLocation("", "  AND L.HLC_STATUS='Y' AND L.HL_CODE='" & _lRow("LocCode").ToString.Trim & "' AND L.BUILD_CODE='" & _mRow("BlCode").Trim.ToString & "' AND L.FLOOR_CODE='" & _mRow("FlCode").Trim.ToString & "'")
                        If dtRomSDAct.Rows.Count > 0 Then
                            ' Each chip keeps its building, floor and location codes in hidden
                            ' inputs (hidBlCodeLOC, hidFlCodeLOC, hidLocCode) for the client to
                            ' collect on save.
                            mSb.AppendLine("<div style='margin-top: 3px; width:13%;height:30px;' class='cssLocation LGShadow csslocationname' title=' " & dtRomSDAct.Rows.Item(0).Item("HLC_LOCATION").ToString & "'>" & dtRomSDAct.Rows.Item(0)("HLC_LOCATION").ToString & "<input type='hidden'   value='" & _mRow("BlCode").Trim.ToString & "'  class='hidBlCodeLOC'/><input type='hidden'   value='" & _mRow("FlCode").Trim.ToString & "'  class='hidFlCodeLOC'/><input type='hidden' id='hidval'  value='" & _lRow("LocCode").ToString.Trim & "'  class='hidLocCode'/><input type='image' src='../img/closeBtn.gif' class='csshohide btnDelLocCon btnDelRom btnDelEmp' title='Delete Location From Schedule'></div>")
                        End If
                    Next

                    mSb.AppendLine("</div>")
                    mSb.AppendLine("</div>")
                    'Room DIV

                    mSb.AppendLine(" <div id='RoomDiv' class='rommDiv RoomDiv LGBorder' style='width:47%;'>")
                    mSb.AppendLine("<div class='locRomDivHeader divHeader'>")
                    mSb.AppendLine("<label>Room/BED</label>")
                    mSb.AppendLine("<select name='cmbRoom' id='cmbRoom' tabindex='17'  runat='server'  class='cmbRoom StyleCombo' >")
                    dtRomSD = New DataTable
                    dtRomSD = _HouseKeepingBLL.GetHkroomsBasedOnFloor(" NURSTATION.FLOOR_CODE='" & _mRow("FlCode").Trim.ToString & "' AND NURSTATION.BUILD_CODE='" & _mRow("BlCode").Trim.ToString & "'")

                    ' Rooms use the same exclusion as locations, matching on BD_CODE together with
                    ' building and floor.
                    For Each _lRow As DataRow In _dtRomDist.Rows
                        For Each dr As DataRow In dtRomSD.Rows
                            If dr("BD_CODE").ToString.Trim = _lRow("Rcode").ToString.Trim And dr("BUILD_CODE").ToString.Trim = _lRow("BlCode").ToString.Trim And dr("FLOOR_CODE").ToString.Trim = _lRow("FlCode").ToString.Trim Then
                                dr.Delete()

                            End If
                            If dtRomSD.Rows.Count > 0 Then
                            Else
                                Exit For
                            End If
                        Next
                        dtRomSD.AcceptChanges()
                        If dtRomSD.Rows.Count > 0 Then
                        Else
                            Exit For
                        End If
                    Next
                    For Each orow2 As DataRow In dtRomSD.Rows
                        mSb.Append("<option value='" & orow2("BD_CODE") & "'>" & orow2("BDC_NO") & "</option>")
                    Next
                    dtRomSD.Dispose()
                    mSb.AppendLine("</select>")
                    mSb.AppendLine("<input type='checkbox' name='chkroom'   title='SelectAll' runat='server'  id='chkroom' tabindex='16' style='height: 20px;font-size: 30px;width: 17px;'  class='chkroom checkbox' >")
                    mSb.AppendLine("<img  title='Add Room'  src='../img/AddMaster.png' tabindex='18'  class='imgAddRoom NewButton' style='top: 6px;padding:1px;'>")
                    mSb.AppendLine("</div>")

                    mSb.AppendLine("<div class='divRooms RoomDiv'>")
                    For Each _lRow As DataRow In _dtRomDist.Rows
                        dtRomSDAct = New DataTable
                        ' Planned rooms are re-queried per block with this block's floor and
                        ' building. A room from another floor yields no row and so no chip.
                        dtRomSDAct = _HouseKeepingBLL.GetHkroomsBasedOnFloor(" BED.BD_CODE='" & _lRow("Rcode").Trim.ToString & "' AND NURSTATION.FLOOR_CODE='" & _mRow("FlCode").Trim.ToString & "' AND NURSTATION.BUILD_CODE='" & _mRow("BlCode").Trim.ToString & "'")
                        If dtRomSDAct.Rows.Count > 0 Then
                            ' The room chip carries bed, nursing station, floor and building
                            ' codes. All four come from the fresh query, not from the plan table.
                            mSb.AppendLine("<div class='cssRoom csslocationname'style='margin-top: 3px; width:13%;height:30px;'>" & dtRomSDAct.Rows.Item(0)("BDC_NO").ToString.Trim & "<input type='hidden'  value='" & dtRomSDAct.Rows.Item(0)("BD_CODE").ToString.Trim & "' class='hidRomCode'/><input type='hidden'  value='" & dtRomSDAct.Rows.Item(0)("NS_CODE").ToString.Trim & "' class='hidNsCodeROM'/><input type='hidden'  value='" & dtRomSDAct.Rows.Item(0)("FLOOR_CODE").ToString.Trim & "' class='hidFlCodeROM'/><input type='hidden'  value='" & dtRomSDAct.Rows.Item(0)("BUILD_CODE").ToString.Trim & "' class='hidBlCodeROM'/><input type='image' src='../img/closeBtn.gif' class='csshohide btnDelRomCon btnDelRom  btnDelEmp' title='Delete Rooms From Schedule'></div>")
                        End If
                        dtRomSDAct.Dispose()
                    Next

                    mSb.AppendLine(" </div>")

                    mSb.AppendLine(" </div>")

                    mSb.AppendLine(" </div>")
                Next
            End If

            GetDutyPlanEx = mSb.ToString

        Catch ex As Exception

            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
            ' Returning Nothing lets GetDutyPlan go on and append an empty block area instead of
            ' failing as a whole.
            GetDutyPlanEx = Nothing

        Finally
            dtFlor.Dispose()
            dtRomSD.Dispose()
            _HouseKeepingBLL = Nothing
            _GenFun = Nothing
            dtRomSDAct.Dispose()
            mSb.Clear()

        End Try

    End Function
    ''' <summary>
    ''' Writes only the floor &lt;select&gt; for one building. Codes and descriptions are
    ''' upper-cased, and the id and class match the floor select in the duty plan form, so the
    ''' client can replace it in place. An empty building code filters on BUILD_CODE=''.
    ''' </summary>
    Private Sub RetriveFloor(Optional ByVal _filter As String = "")
        Dim _GenFun As New GenFunction
        Dim _HouseKeepingBLL As HouseKeepingBLL
        Dim _ReturnString As String
        Dim mSb As StringBuilder
        mSb = New StringBuilder
        _HouseKeepingBLL = New HouseKeepingBLL
        Dim dt1 As DataTable
        Dim drowMainDet As DataRow
        Dim Sts_Filter As String = ""
        dt1 = New DataTable
        Try
            Sts_Filter = " AND BUILD_CODE='" & _filter.Trim.Replace("'", "''") & "' "
            dt1 = _HouseKeepingBLL.RetriveBuildingFloor(Sts_Filter)
            mSb.Append("<select name='cmbFloorF' id='cmbFloorF' tabindex='12' runat='server' style='text-align:left; width:81%;' class='cmbFloorF StyleCombo'>")
            For Each drowMainDet In dt1.Rows
                mSb.Append("<option value='" & drowMainDet("FLOOR_CODE").ToString.ToUpper.Trim & "'>" & drowMainDet("FLOOR_DESC").ToString.ToUpper.Trim & "</option>")
            Next
            mSb.Append(" </select>")
            Response.Write(mSb.ToString)
        Catch ex As Exception

            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        Finally
            _HouseKeepingBLL = Nothing
            _GenFun = Nothing

            mSb.Clear()

        End Try

    End Sub
    ''' <summary>
    ''' Employee autocomplete. It lists active "HK" employees whose upper-cased name starts with the
    ''' typed text and marks every space-separated word of the text in red. Each item calls
    ''' InsertEmployees with the code, an escaped name and the request's Type value.
    ''' </summary>
    Private Sub HouseKeeping_Employees(ByVal deptCode As String, Optional ByVal sFilter As String = "", Optional ByVal desig As String = "", Optional ByVal senderName As String = "")
        Dim _HouseKeepingBLL As New HouseKeepingBLL
        Dim _UText As String
        Dim mStr As New StringBuilder
        Dim dt As New DataTable
        _UText = ""
        Try
            ' The match is a prefix on the whole name: "AN" finds "ANNA" but not "JOHAN". nvl
            ' turns a null status into 'N', so employees with no status are left out.
            dt = _HouseKeepingBLL.GetEmployee("HK", "", "and nvl(EMPMASTER.EMC_STATUS,'N')='Y' and upper(EMC_NAME) like '" & sFilter.ToUpper.Replace("'", "''") & "%'")
            If dt.Rows.Count > 0 Then
                mStr.AppendLine("<Ul>")
            Else
                ' With no rows, only this message is sent: no list tags are opened, and the loop
                ' below adds nothing.
                Response.Write("<font color='red'>No employee exists in selected deparment</font>")
            End If

            ' Splitting on single spaces can yield empty pieces for repeated spaces; the length
            ' check below skips those.
            Dim aryfilter() As String = sFilter.Split(" ")
            Dim i As Integer
            For Each dr As DataRow In dt.Rows
                _UText = dr("EMPNAME").ToString
                For i = 0 To aryfilter.Count - 1
                    If aryfilter(i).Length > 0 Then
                        ' Matches are first wrapped in << and >> and turned into span tags only
                        ' after all words are done. A later word such as "RED" therefore can't
                        ' match inside an earlier word's "color:red" tag text. The search words
                        ' are used as regex patterns without escaping.
                        _UText = Regex.Replace(_UText, aryfilter(i), "<<" & aryfilter(i) & ">>", RegexOptions.IgnoreCase)
                    End If
                Next
                ' The replacement text is the word as typed, so typing "an" shows "ANNA" as
                ' "anNA", with the lower-case part in red.
                _UText = _UText.Replace("<<", "<span style='color:red'>")
                _UText = _UText.Replace(">>", "</span>")
                ' Backslashes are added before ".", "(", ")" and "'" in the name so it fits inside
                ' the single-quoted JS argument. The Type request value goes through JsHrefArg
                ' because it sits inside a javascript: href.
                mStr.AppendLine("<li><a href=""javascript:InsertEmployees('" & dr("EMPCODE").ToString.Trim & "','" & dr("EMPNAME").ToString.Trim.Replace(".", "\.").Replace("(", "\(").Replace(")", "\)").Replace("'", "\'") & "','" & JsHrefArg(Request("Type")) & "');"">" & _UText & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                mStr.AppendLine("</Ul>")
            End If

            Response.Write(mStr.ToString)
            Exit Sub
        Catch ex As Exception

            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            Dim _GenFun As New GenFunction
            _GenFun.AddToLogFile(_strError, ex)
        Finally
            dt.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Bed status screen for one nursing station, or for all of them when the code is empty. Beds
    ''' are grouped under a header per station and styled by their latest cleaning status, with an
    ''' on-hold request overriding it. It writes hidden counters, then a summary panel with
    ''' requested, on-cleaning, cleaned, not-ready, fumigation and renovation totals.
    ''' </summary>
    Private Sub GetNsRoomFull(ByVal NSCode As String, Optional ByVal ShowEmp As Boolean = False, Optional ByVal ShowDate As String = "")
        Dim _GenFun As New GenFunction
        Dim _dtBedStatus As DataTable
        Dim _dtBedDetail As DataTable
        Dim _ReturnString As String
        Dim mSb As StringBuilder
        Dim HK_BLL As HouseKeepingBLL
        Dim _SettingsBLL As SettingsBLL
        Dim _HospitalSettingsDto As New HospitalSettingsDto
        Dim targetDate As Date
        Dim _TempNs As String
        Dim requested As Integer = 0
        Dim oncleaning As Integer = 0
        Dim available As Integer = 0
        Dim notReady As Integer = 0
        Dim fumigationR As Integer = 0
        Dim renovationR As Integer = 0
        Dim BcStatus As String = ""
        Dim _statusInfo As String = ""
        Try

            _dtBedDetail = New DataTable
            _dtBedStatus = New DataTable
            mSb = New StringBuilder
            HK_BLL = New HouseKeepingBLL
            _SettingsBLL = New SettingsBLL
            _HospitalSettingsDto = New HospitalSettingsDto
            _TempNs = ""
            Dim bedCount As Integer = 0
            Dim _BedOccupied As Boolean
            ' A bad date writes the error paragraph and returns before any query. An empty date
            ' means today, which is used for the employee lookup.
            If ShowDate.Trim.Length > 0 Then
                If _GenFun.ConvertToDate(ShowDate, targetDate, "dd/MM/yyyy") = False Then
                    mSb.AppendLine("<p>Worng Date Format!</p>")
                    _GenFun.AddToLogFile("HKAjaxRequest GetNsRoomFull() Status Error -Worng Date Format! ")
                    Response.Write(mSb.ToString)
                    Exit Sub
                End If
            Else
                DateTime.TryParseExact(Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, targetDate)

            End If
            _HospitalSettingsDto = _SettingsBLL.GetHospitalSettings

            mSb.AppendLine("<div   id='DivDashBoardOP' class='LGBorder'>")
            mSb.AppendLine("<div style='text-transform:  uppercase;color: black;background-color: #e4e4e4;padding:10px;font-weight:bold!important;font-size:  14px;'>Bed Status</div>")
            mSb.AppendLine("<div class='DivDashContainer'  style='overflow-x: hidden;'>")

            mSb.AppendLine("<input type='text' name='search' class='input_single dispNone' placeholder='Search'>")
            _BedOccupied = False
            If NSCode.Trim.Length > 0 Then
                _dtBedDetail = HK_BLL.GetBedDet("", NSCode, "")
            Else
                _dtBedDetail = HK_BLL.GetBedDet("", "", "")
            End If
            _TempNs = ""
            If _dtBedDetail.Rows.Count > 0 Then
                'Room Loop
                For Each _ndRow As DataRow In _dtBedDetail.Rows
                    ' A new group starts whenever the station description differs from the
                    ' previous bed's. Rows must come ordered by station: W1, W1, W2 gives two
                    ' groups, but W1, W2, W1 gives three.
                    If _ndRow("NSC_DESC") <> _TempNs Then

                        bedCount = bedCount + 1

                        mSb.AppendLine("<div  class='divRoomStatusHeader RoomNsHeader'  title='divTableStatus" & bedCount & "'>" & _ndRow("NSC_DESC") & "<input type='hidden' value='" & _ndRow("NS_CODE") & "' class='hidNsCode'/></div>")
                        mSb.AppendLine("  <div class='clear'></div>")
                        mSb.AppendLine("<div class='divRoomStatusGroup' id='divTableStatus" & bedCount & "'>")
                        _TempNs = _ndRow("NSC_DESC")
                    End If

                    'Bed Loop From Nursing Station

                    _dtBedStatus = HK_BLL.GetBedClStatus(_ndRow("BD_CODE"))

                    _BedOccupied = _ndRow("BDC_OCCUP").ToString = "O"


                    Dim _Status As String
                    Dim _StatReqDate As String = ""
                    Dim _StatReqTime As String = ""

                    _Status = ""

                    If _dtBedStatus.Rows.Count > 0 Then

                        ' A REQ_STATUS of "H" wins over statusinfo, so a bed with a request on
                        ' hold shows as Hold whatever its cleaning state.
                        If _dtBedStatus.Rows(0).Item("REQ_STATUS").Trim = "H" Then
                            _Status = "H"
                        Else

                            _Status = _dtBedStatus.Rows(0).Item("statusinfo").Trim
                        End If
                        If Not IsDBNull(_dtBedStatus.Rows(0).Item("ReqDate")) Then
                            _StatReqDate = CDate(_dtBedStatus.Rows(0).Item("ReqDate")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                            _StatReqTime = CDate(_dtBedStatus.Rows(0).Item("ReqDate")).ToString("hh:mm tt", CultureInfo.InvariantCulture)
                        End If

                    End If

                    Dim _Bedclassremove As String = ""
                    ' Same letters as in RoomDisplay, plus H for Hold. Here unknown or missing
                    ' status gets the class "Cleaned" and counts as available. Fumigation and
                    ' renovation have their own counters; Hold is not counted.
                    Select Case _Status.Trim
                        Case "R"
                            BcStatus = "Requested"
                            _statusInfo = "Requested"
                            requested = requested + 1
                        Case "O"
                            BcStatus = "OnCleaning"
                            _statusInfo = "On Cleaning"
                            oncleaning = oncleaning + 1
                        Case "C"
                            BcStatus = "Available"
                            _statusInfo = "Available"
                            available = available + 1
                            ' As in RoomDisplay, cleaned beds get an inline black colour marked
                            ' important; the string is cleared after each bed.
                            _Bedclassremove = "style='color:black ! important'"
                        Case "N"
                            BcStatus = "NotReady"
                            _statusInfo = "Not Ready"
                            notReady = notReady + 1
                        Case "F"
                            BcStatus = "Fumigation"
                            _statusInfo = "Fumigation"
                            fumigationR = fumigationR + 1
                        Case "E"
                            BcStatus = "Renovation"
                            _statusInfo = "Renovation"
                            renovationR = renovationR + 1
                        Case "H"
                            BcStatus = "Hold"
                            _statusInfo = "On Hold"
                        Case Else
                            _statusInfo = "Cleaned"
                            BcStatus = "Cleaned"
                            available = available + 1

                    End Select
                    Dim _OccupStatus As String = ""
                    If _BedOccupied Then
                        _OccupStatus = "<span class='OccupaidStatus'>O</span>"
                    Else
                        _OccupStatus = ""
                    End If


                    If ShowEmp Then

                        Dim dtLoc As New DataTable
                        Dim _EmpList As String = ""
                        Dim _EmpFinal As String = ""
                        ' The date is formatted with the invariant culture to match the
                        ' 'dd/MM/yyyy' to_date mask. The query runs once per bed only when ShowEmp
                        ' is on.
                        dtLoc = HK_BLL.GetEmployeBasedLocPlanDetail("AND HK_DUTYPLANDETL.BD_CODE='" & _ndRow("BD_CODE").ToString.Trim & "' and HK_DUTYPLANDETL.DPD_SDATE=to_date('" & targetDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','dd/MM/yyyy')")
                        For Each _RowLos As DataRow In dtLoc.Rows
                            _EmpList = _EmpList & _RowLos("EMC_NAME").ToString.Trim & ","
                        Next

                        _EmpFinal = _EmpList.Trim.TrimEnd(",")


                        ' The hidden second lblBedNo label holds the readable status text, which
                        ' the client search box can match even though it isn't shown.
                        mSb.AppendLine("<div class='bedno_clm " & BcStatus & "' " & _Bedclassremove & " data-ReqDate='" & _StatReqDate & "'  data-ReqTime='" & _StatReqTime & "'>" & _OccupStatus & "<label class='lblBedNo'>" & _ndRow("BDC_NO") & " </label>" & "<br/>" & "<label class='Employee EmployeeBedno' >" & _EmpFinal & "</label>" & "<label class='lblBedNo' style='display:none'>" & _statusInfo & " </label>" & "<input type='hidden' value='" & _ndRow("BD_CODE") & "' class='hidBdNo' /></div>")
                    Else

                        mSb.AppendLine("<div class='bedno_clm " & BcStatus & "' " & _Bedclassremove & " data-ReqDate='" & _StatReqDate & "'  data-ReqTime='" & _StatReqTime & "'>" & _OccupStatus & "<label class='lblBedNo'>" & _ndRow("BDC_NO") & " </label>" & " <label class='lblBedNo' style='display:none'>" & _statusInfo & " </label>" & "<input type='hidden' value='" & _ndRow("BD_CODE") & "' class='hidBdNo' /></div>")

                    End If
                    _Bedclassremove = ""

                    BcStatus = ""

                Next

                ' nsDesc holds _TempNs after the loop, which is the description of the last
                ' station written. With several stations it names only that last one.
                mSb.AppendLine("<input type='hidden' class='nsDesc' value='" & _TempNs & "' />" & "<input type='hidden' class='hidreq' value='" & requested & "' />" & "<input type='hidden' class='hidOncle' value='" & oncleaning & "' />" & "<input type='hidden' class='hidAvai' value='" & available & "' />" & "<input type='hidden' class='hidNotR' value='" & notReady & "' />")

                mSb.AppendLine("</div>")
            Else
                mSb.AppendLine("<div style='color: white;'><label>Currently No Bed is In this Nursing Station</label></div> ")
            End If
            mSb.AppendLine("</div>")
            ' bedCount counts station groups, not beds: 3 stations with 10 beds each leave it at
            ' 3. It is zero only when no bed rows came back.
            If bedCount = 0 Then
                mSb.AppendLine("<div>")
                mSb.AppendLine("Bed Status Not Avaialbe !")
                mSb.AppendLine("</div>")
            End If
            mSb.AppendLine("</div>")
            mSb.AppendLine("</div>")

            mSb.AppendLine("   <div id='DivRightSummary022' class=' ' style='top: 145px;'>       ")
            mSb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt=' ' title='Hide Summary [Alt + X]' accesskey='X' style='top: 200px;z-index: 20;position: absolute;left: -3px;'/></div>                  ")
            mSb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Informations</h1>  ")
            mSb.AppendLine("      <!-- Summary Values and Notes -->         ")
            mSb.AppendLine("   <div id='idNs' style='top: -8px;' class='LGShadow'>       ")
            mSb.AppendLine(" 	<h1 id='idNs' style='margin-top: 0px;font-size: 12px;'>Nursing Station : <label class='lblNs'><label/></h1>")
            mSb.AppendLine("      <!-- Summary Values and Notes -->         ")
            mSb.AppendLine("   <div/>")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblRequested'>" & requested & "</label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Requested</div>          ")
            mSb.AppendLine("     </div>")

            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblOnCleaning'>" & oncleaning & "</label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>On Cleaning</div>          ")
            mSb.AppendLine("     </div>")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            ' The figure shown as "Cleaned" is the available counter, which covers status C plus
            ' beds with no or an unknown status.
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblAvailable'>" & available & "</label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Cleaned</div>          ")
            mSb.AppendLine("     </div>")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblNotReady'>" & notReady & "</label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Not Ready</div>          ")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            ' The fumigation and renovation totals reuse the lblNotReady class, so client code
            ' that selects lblNotReady by class finds three labels here.
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblNotReady'>" & fumigationR & "</label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Fumigation</div>          ")
            mSb.AppendLine("     <div class='SummaryMain'>       ")
            mSb.AppendLine("     	<div class='SummaryCount'><label class='lblNotReady'>" & renovationR & "</label></div>")
            mSb.AppendLine("         <div class='SummaryNote'>Renovation</div>          ")

            mSb.AppendLine("     </div>")
            mSb.AppendLine("     </div>")



            Response.Write(mSb.ToString)
        Catch ex As Exception
            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        Finally
        End Try


    End Sub
    Private Function JsHrefArg(ByVal value As String) As String
        Return Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(value))
    End Function

    ''' <summary>
    ''' Nursing station autocomplete. The upper-cased filter goes to GetNursingStationHK with "Y",
    ''' each word is marked in red, and each item calls InsertDepartmentNursingStation with the
    ''' code, the description and the sender name.
    ''' </summary>
    Private Sub HK_GetDEPT_NSnames(ByVal sFilter As String, ByVal senderName As String)

        Dim _HouseKeepingBLL As HouseKeepingBLL
        Dim _UText As String = ""
        Dim mStr As New StringBuilder
        Dim dt As DataTable
        dt = New DataTable

        _HouseKeepingBLL = New HouseKeepingBLL

        Try
            ' Upper-casing first means the query, the split and the highlight replacement all use
            ' upper case, so marked text appears upper-case.
            sFilter = sFilter.ToUpper


            dt = _HouseKeepingBLL.GetNursingStationHK(sFilter, "Y")
            ' Unlike the employee search, no matches give an empty response with no message.
            If dt.Rows.Count > 0 Then
                mStr.AppendLine("<Ul>")
            End If
            Dim aryfilter() As String = sFilter.Split(" ")
            Dim i As Integer
            For Each dr As DataRow In dt.Rows
                _UText = dr("NSC_DESC").ToString
                For i = 0 To aryfilter.Count - 1
                    If aryfilter(i).Length > 0 Then
                        ' Here ".", "(" and ")" are escaped before each word is used as a pattern,
                        ' so they match literally. The << >> placeholders keep later words from
                        ' matching inside earlier span tags.
                        _UText = Regex.Replace(_UText, aryfilter(i).Replace(".", "\.").Replace("(", "\(").Replace(")", "\)"), "<<" & aryfilter(i) & ">>", RegexOptions.IgnoreCase)
                    End If
                Next
                _UText = _UText.Replace("<<", "<span style='color:red'>")
                _UText = _UText.Replace(">>", "</span>")
                ' The station code and description are placed in the JS call as they are.
                ' senderName goes through JsHrefArg because it came from the request.
                mStr.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & dr("NS_CODE").ToString.Trim & "','" & dr("NSC_DESC").ToString.Trim & "','" & JsHrefArg(senderName) & "');"">" & _UText & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                mStr.AppendLine("</Ul>")
            End If
            Response.Write(mStr.ToString)
            Exit Sub
        Catch ex As Exception
            Dim _GenFun As New GenFunction
            Dim _strError As String = "Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl
            _GenFun.AddToLogFile(_strError, ex)
        Finally
            dt.Dispose()

        End Try
    End Sub
End Class
