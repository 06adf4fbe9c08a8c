' What the page writes for each ReqType, read through the started site from the tests' own rows (rows.sql).

<Collection("Site")>
Public Class SessionAndLegendTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub RequestWithoutSignInAnswersSessionExpired()
        ' A new client with no cookie container sends no session cookie, so the page finds no
        ' UserCode; Site.Page cannot be used here because its client is signed in.
        Using client As New HttpClient With {.BaseAddress = New Uri(SiteFixture.Site)}
            Assert.Equal("Session Expired.", client.GetStringAsync("HK/HKAjaxRequest.aspx?ReqType=HK-LSLegend").Result)
        End Using
    End Sub

    <Fact>
    Public Sub LocationLegendIsLongAndShortWithLoc()
        ' loc=1 asks for the brief legend used on the location board; without it the full legend
        ' is written.
        Dim full = Site.Page("ReqType=HK-LSLegend")
        Dim brief = Site.Page("ReqType=HK-LSLegend&loc=1")
        ' On Hold and Not Ready belong to both legends, so each must appear in either answer.
        For Each html In {full, brief}
            Assert.Contains(">On Hold</div>", html)
            Assert.Contains(">Not Ready</div>", html)
        Next
        ' These entries belong only to the full legend: each must be present in full and absent
        ' from brief.
        For Each entry In {">Fumigation</div>", ">Renovation</div>", "Bed/Room Occupied"}
            Assert.Contains(entry, full)
            Assert.DoesNotContain(entry, brief)
        Next
    End Sub

    <Fact>
    Public Sub BedStatusLegendListsItsEntries()
        Dim html = Site.Page("ReqType=HK-BSLegend")
        For Each entry In {"Occupied", "Multiple Occupancy", "Discharged", "Not Ready", "Fumigation", "Renovation", "Available", "Requested", "On Cleaning", "Cleaned"}
            ' Removing the space after each closing bracket lets ">entry</div>" match whether or
            ' not the page writes a space before the entry text.
            Assert.Contains(">" & entry & "</div>", html.Replace("> ", ">"))
        Next
    End Sub

    <Fact>
    Public Sub OutletNameIsThatOfTheHospitalOutlet()
        ' OU1 is asked for with the outlet code; the answer must name MAIN OUTLET and must not
        ' carry the PHARMACY OUTLET text.
        Dim html = Site.Page("ReqType=Outlet-NameSelection&OutCode=OU1")
        Assert.Contains(">MAIN OUTLET</p>", html)
        Assert.DoesNotContain("PHARMACY OUTLET", html)
    End Sub
End Class

<Collection("Site")>
Public Class BedStatusTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    ' The status class of the bed with that number.
    Private Shared Function BedClass(ByVal html As String, ByVal bedNo As String) As String
        ' Group 1 holds the classes after bedno_clm, trimmed; the optional span skips the occupied
        ' marker, and \b stops "A-01" from matching "A-010"; where nothing matches,
        ' Groups(1).Value is "" and the assertion fails on an empty class.
        Return Regex.Match(html, "<div class='bedno_clm ([^']*)'[^>]*>(<span class='OccupaidStatus'>O</span>)?<label class='lblBedNo'>" & bedNo & "\b").Groups(1).Value.Trim
    End Function

    <Fact>
    Public Sub BoardClassesBedsByLatestRequestWithHoldFirst()
        Dim html = Site.Page("ReqType=NS-BedStatus")
        Assert.Contains(">WARD A<input type='hidden' value='NS1'", html)
        Assert.Contains(">WARD B<input type='hidden' value='NS2'", html)
        ' Each bed's class is its status; A-02 expects Hold, which by the test's name comes before
        ' the status of its latest request.
        Assert.Equal("Requested", BedClass(html, "A-01"))
        Assert.Equal("Hold", BedClass(html, "A-02"))
        Assert.Equal("Cleaned", BedClass(html, "A-03"))
        Assert.Equal("NotReady", BedClass(html, "B-01"))
        Assert.Equal("Fumigation", BedClass(html, "B-02"))
        ' The request date and time must be written as dd/MM/yyyy and hh:mm tt, with two spaces
        ' between the attributes, since the match is exact.
        Assert.Contains("data-ReqDate='16/12/2026'  data-ReqTime='09:30 AM'><span class='OccupaidStatus'>O</span><label class='lblBedNo'>A-01", html)
        ' Exactly one occupied marker across both wards: A-01 carries it and no other bed does.
        Assert.Equal(1, Regex.Matches(html, "OccupaidStatus").Count)
    End Sub

    <Fact>
    Public Sub BoardSummaryCountsEachStatus()
        Dim html = Site.Page("ReqType=NS-BedStatus")
        ' Summary converts the matched digits with CInt, and CInt("") throws, so a status with
        ' zero beds must still be written with a 0 count.
        Assert.Equal(1, SiteFixture.Summary(html, "Requested"))
        Assert.Equal(0, SiteFixture.Summary(html, "On Cleaning"))
        Assert.Equal(1, SiteFixture.Summary(html, "Cleaned"))
        Assert.Equal(1, SiteFixture.Summary(html, "Not Ready"))
        Assert.Equal(1, SiteFixture.Summary(html, "Fumigation"))
        Assert.Equal(0, SiteFixture.Summary(html, "Renovation"))
    End Sub

    <Fact>
    Public Sub StationBoardShowsTheEmployeesOfTheDate()
        ' NsCode=NS1 limits the board to WARD A; ShowDate picks the plan day whose employee is
        ' printed under the bed.
        Dim html = Site.Page("ReqType=NS-BedStatus&NsCode=NS1&showEmp=true&ShowDate=16/12/2026")
        Assert.DoesNotContain("WARD B", html)
        Assert.Contains("A-01 </label><br/><label class='Employee EmployeeBedno' >BOB BROWN</label>", html)
        ' The same bed on another day must show a different employee, so the date really selects
        ' the plan row.
        html = Site.Page("ReqType=NS-BedStatus&NsCode=NS1&showEmp=true&ShowDate=14/12/2026")
        Assert.Contains("A-01 </label><br/><label class='Employee EmployeeBedno' >ANNA SMITH</label>", html)
    End Sub

    <Fact>
    Public Sub BoardWithoutDateShowsTodaysEmployees()
        ' Without ShowDate the page is expected to take the current date when choosing the
        ' employee.
        Assert.Contains("B-02 </label><br/><label class='Employee EmployeeBedno' >ANNA SMITH</label>", Site.Page("ReqType=NS-BedStatus&NsCode=NS2&showEmp=true"))
    End Sub

    <Fact>
    Public Sub DateNotInDayMonthYearIsRefused()
        ' Both the bed board and the room display must refuse a date not written as dd/MM/yyyy,
        ' ISO dashes and dots alike, with the same message.
        Assert.Contains("Worng Date Format!", Site.Page("ReqType=NS-BedStatus&showEmp=true&ShowDate=2026-12-16"))
        Assert.Contains("Worng Date Format!", Site.Page("ReqType=RoomDisplay&nsCode=NS1&showEmp=true&ShowDate=16.12.2026"))
    End Sub

    <Fact>
    Public Sub RoomDisplayGivesTheStationsBedsWithHiddenCounts()
        Dim html = Site.Page("ReqType=RoomDisplay&nsCode=NS1&showEmp=true&ShowDate=16/12/2026")
        ' NS1 has three beds, each with one lblBedNo label.
        Assert.Equal(3, Regex.Matches(html, "class='lblBedNo'").Count)
        Assert.Contains("A-01</label>&nbsp;&nbsp;<label class='Employee' >BOB BROWN</label>", html)
        ' The room display writes one hidden count per status; for NS1 requested, on cleaning and
        ' available are 1 each.
        Assert.Contains("<input type='hidden' class='hidreq' value='1' /><input type='hidden' class='hidOncle' value='1' /><input type='hidden' class='hidAvai' value='1' />", html)
        ' An empty ShowDate is accepted rather than refused; NS2 gives 0 on cleaning, 0 available
        ' and 1 not ready.
        Assert.Contains("<input type='hidden' class='hidOncle' value='0' /><input type='hidden' class='hidAvai' value='0' /><input type='hidden' class='hidNotR' value='1' />",
                        Site.Page("ReqType=RoomDisplay&nsCode=NS2&ShowDate="))
    End Sub
End Class

<Collection("Site")>
Public Class LocationStatusTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub LocationsAreGroupedByBuildingAndFloorWithCounts()
        ' 0 means no filter for building, floor and location; (?s) lets . cross lines, so the
        ' pattern checks order: buildings, then floors by description (FIRST before GROUND), then
        ' locations by name.
        Dim html = Site.Page("ReqType=LocationStatus&BldCod=0&FloorCod=0&LocCod=0&EmStatus=0&ShowDate=")
        Assert.Matches("(?s)MAIN BLOCK</div>.*FIRST FLOOR</div>.*title='LAB'.*GROUND FLOOR</div>.*title='LOBBY'.*title='PHARMACY'.*WEST WING</div>.*WEST GROUND</div>.*title='WEST HALL'", html)
        Assert.Contains("locWidth On Hold'", html)
        ' OLD STORE must not appear on the board, whichever building or floor it has.
        Assert.DoesNotContain("OLD STORE", html)
        Assert.Equal(1, SiteFixture.Summary(html, "Requested"))
        Assert.Equal(1, SiteFixture.Summary(html, "On Cleaning"))
        Assert.Equal(1, SiteFixture.Summary(html, "Cleaned"))
        Assert.Equal(0, SiteFixture.Summary(html, "Not Ready"))
    End Sub

    <Fact>
    Public Sub BuildingFloorAndLocationFilterTheBoardAndItsCounts()
        ' Counts follow the filter: Cleaned is 1 on the whole board but 0 for B1/F1, so the
        ' cleaned location is off the ground floor.
        Dim html = Site.Page("ReqType=LocationStatus&BldCod=B1&FloorCod=F1&LocCod=0&EmStatus=0&ShowDate=")
        Assert.Contains("title='LOBBY'", html)
        Assert.Contains("title='PHARMACY'", html)
        Assert.DoesNotContain("title='LAB'", html)
        Assert.DoesNotContain("WEST", html)
        Assert.Equal(0, SiteFixture.Summary(html, "Cleaned"))
        ' With LocCod=L2 only PHARMACY remains, with Requested 0 and On Cleaning 1, so PHARMACY is
        ' the location being cleaned.
        html = Site.Page("ReqType=LocationStatus&BldCod=B1&FloorCod=0&LocCod=L2&EmStatus=0&ShowDate=")
        Assert.Contains("title='PHARMACY'", html)
        Assert.DoesNotContain("title='LOBBY'", html)
        Assert.Equal(0, SiteFixture.Summary(html, "Requested"))
        Assert.Equal(1, SiteFixture.Summary(html, "On Cleaning"))
    End Sub

    <Fact>
    Public Sub EmployeesAreShownOnlyForTheirDate()
        ' EmStatus=1 adds the employee label; on a date with no plan row for LOBBY the label is
        ' written empty.
        Dim html = Site.Page("ReqType=LocationStatus&BldCod=0&FloorCod=0&LocCod=L1&EmStatus=1&ShowDate=16/12/2026")
        Assert.Contains("LOBBY</label></br><label class='Employee EmployeeLOC' >ANNA SMITH<", html)
        html = Site.Page("ReqType=LocationStatus&BldCod=0&FloorCod=0&LocCod=L1&EmStatus=1&ShowDate=14/12/2026")
        Assert.Contains("LOBBY</label></br><label class='Employee EmployeeLOC' ><", html)
    End Sub
End Class

<Collection("Site")>
Public Class DutyPlanTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub NewPlanFormListsEmployeesShiftsBuildingsAndFirstBuildingsFloors()
        ' Employees and buildings come ordered by name and shifts by code; floors are only those
        ' of the first building, so WEST GROUND must be absent.
        Dim html = Site.Page("ReqType=HK-DutyPlan")
        Assert.Contains("<option value='E2'>ANDREW JONES</option><option value='E1'>ANNA SMITH</option><option value='E3'>BOB BROWN</option></select>", html)
        Assert.Contains("<option value='S1'>MORNING</option><option value='S2'>NIGHT</option></select>", html)
        Assert.Contains("<option value='B1'>MAIN BLOCK</option><option value='B2'>WEST WING</option>", html)
        Assert.Contains("<option value='F1'>GROUND FLOOR</option><option value='F2'>FIRST FLOOR</option>", html)
        Assert.DoesNotContain("WEST GROUND", html)
    End Sub

    <Fact>
    Public Sub FloorBlockHoldsThatFloorsActiveLocationsAndBeds()
        Dim html = Site.Page("ReqType=HK-DutyPlanEx&BldCod=B1&FloorCod=F1")
        Assert.Contains("MAIN BLOCK > GROUND FLOOR", html)
        Assert.Contains("<option value='L1'>LOBBY</option><option value='L2'>PHARMACY</option></select>", html)
        Assert.Contains("<option value='BD1'>A-01</option><option value='BD2'>A-02</option><option value='BD3'>A-03</option></select>", html)
    End Sub

    <Fact>
    Public Sub SavedPlanIsRetrievedWithItsEmployeesOnceAndItsPlaces()
        ' GetDutyPlan returns a detail row per planned day, so each employee must still be listed
        ' just once.
        Dim html = Site.Page("ReqType=Hk_DutyPlanRetrival&dpSlCode=P1&Mode=E")
        Assert.Equal(1, Regex.Matches(html, "class='lblEmpName'>ANNA SMITH<").Count)
        Assert.Equal(1, Regex.Matches(html, "class='lblEmpName'>BOB BROWN<").Count)
        ' The weekly off code is written out as the full day name.
        Assert.Contains("<label class='lblWofName'> SUNDAY </label>", html)
        Assert.Contains("value='01/12/2026' ></input>", html)
        Assert.Contains("value='31/12/2026' ></input>", html)
        Assert.Contains("value='DECEMBER PLAN'", html)
        ' Chosen places are shown as labels with hidden codes, and the rest stay in the combo:
        ' LOBBY and A-01 are chosen, while PHARMACY, A-02 and A-03 remain choices.
        Assert.Contains("<option value='L2'>PHARMACY</option></select>", html)
        Assert.Contains("title=' LOBBY'>LOBBY<", html)
        Assert.Contains("<option value='BD2'>A-02</option><option value='BD3'>A-03</option></select>", html)
        Assert.Contains(">A-01<input type='hidden'  value='BD1' class='hidRomCode'/>", html)
        ' P3 has no detail rows; the LEFT JOIN in GetDutyPlan still yields its header, so the
        ' remarks are written with an empty detail list.
        Assert.Contains("value='NO PLACES YET'", Site.Page("ReqType=Hk_DutyPlanRetrival&dpSlCode=P3&Mode=E"))
    End Sub

    <Fact>
    Public Sub FloorComboListsTheBuildingsFloors()
        ' The whole answer is compared, markup and trailing space included, so any change to the
        ' combo's attributes breaks this test.
        Assert.Equal("<select name='cmbFloorF' id='cmbFloorF' tabindex='12' runat='server' style='text-align:left; width:81%;' class='cmbFloorF StyleCombo'><option value='F1'>GROUND FLOOR</option><option value='F2'>FIRST FLOOR</option> </select>",
                     Site.Page("ReqType=HK_FloorComboFilling&BldCod=B1"))
    End Sub
End Class

<Collection("Site")>
Public Class LookupTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub EmployeesAreTheActiveHousekeepersWhoseNameStartsWithTheFilter()
        ' ANDREW JONES also starts with AN, yet only one item may appear; the typed text is echoed
        ' in red in its own case, followed by the rest of the name.
        Dim html = Site.Page("ReqType=GET-HK-Employees&Filter=an&Type=T")
        Assert.Contains("<li><a href=""javascript:InsertEmployees('E1','ANNA SMITH','T');""><span style='color:red'>an</span>NA SMITH</a></li>", html)
        Assert.Single(Regex.Matches(html, "<li>"))
        ' With no match the answer is only this message, compared exactly.
        Assert.Equal("<font color='red'>No employee exists in selected deparment</font>", Site.Page("ReqType=GET-HK-Employees&Filter=zz&Type=T"))
    End Sub

    <Fact>
    Public Sub NursingStationsInUseMatchTheFilter()
        ' Matching ignores case, and the highlight shows the station's own text (WARD); WARD
        ' CLOSED must not be offered.
        Dim html = Site.Page("ReqType=HK-GetDEPT_NSnames&Filter=ward&senderName=S")
        Assert.Contains("InsertDepartmentNursingStation('NS1','WARD A','S');""><span style='color:red'>WARD</span> A</a>", html)
        Assert.Contains("InsertDepartmentNursingStation('NS2','WARD B','S')", html)
        Assert.DoesNotContain("WARD CLOSED", html)
    End Sub
End Class
