Imports System.Text.RegularExpressions

''' <summary>OP_GetOp_App_List (PFAjaxRequest.aspx.vb): the OP dashboard's lists, rooms and summaries.</summary>
Public Class DashboardTests
    ''' <summary>
    ''' List ends with "Screen=", so each test appends the screen name (Op, App, CR or any other).
    ''' The doctor is always A01.
    ''' </summary>
    Private Const List As String = "Action=OP_GetOp_App_List&DoCode=A01&Screen="

    ''' <summary>Signs in as userCode at hospital HA, OPD OA1, and GETs the page.</summary>
    Private Shared Function AsUser(userCode As String, query As String) As String
        ' Each call signs in again before the GET, so the session user, hospital HA and OPD OA1
        ' are set afresh for every request.
        SignIn(userCode:=userCode, hoCode:="HA", opdCode:="OA1")
        Return Page(query, False)
    End Function

    ''' <summary>The figure the summary panel shows above the note.</summary>
    Private Shared Function Summary(html As String, note As String) As Integer
        ' The figure must sit in a SummaryCount div directly followed by a SummaryNote div that
        ' starts with note, optionally after a DocName bold tag. note is used as a regular
        ' expression, so special characters in it would act as pattern syntax. When nothing
        ' matches, CInt gets an empty string and throws.
        Return CInt(Regex.Match(html, "SummaryCount'>(\d+)</div>\s*<div class='SummaryNote'>(<b class='DocName'>)?" & note).Groups(1).Value)
    End Function

    ''' <summary>The one table row (from its "&lt;tr") that holds key.</summary>
    Private Shared Function RowOf(html As String, key As String) As String
        ' Splitting on "<tr" gives one piece per row, from its opening to the next row; the first
        ' piece is the markup before any row. Single throws when key is in no piece or in more
        ' than one, so a key must be unique within the html passed in.
        Return html.Split({"<tr"}, StringSplitOptions.None).Single(Function(r) r.Contains(key))
    End Function

    ''' <summary>True when a comes before b in html, both present.</summary>
    Private Shared Function Before(html As String, a As String, b As String) As Boolean
        ' Only a's presence is checked. An absent b gives -1, so the result is False in that case
        ' too.
        Return html.IndexOf(a) >= 0 AndAlso html.IndexOf(a) < html.IndexOf(b)
    End Function

    <Fact>
    Public Sub Op_lists_waiting_and_consulted_visits_by_token_with_statuses_icons_and_summary()
        ' The Op page is cut at the completed table's id. parts(0) is the waiting list, and
        ' parts(1) is the consulted table onward, including the summary panel.
        Dim parts = Page(List & "Op").Split({"id='tblOpCompleted'"}, StringSplitOptions.None)
        Dim waiting = parts(0), consulted = parts(1)
        Assert.Contains("<th style='text-align:center;'>Token</th>", waiting)
        Assert.DoesNotContain("Appointment Time", waiting)
        ' The reopened completed visit (token 1) waits before the arrived one (token 2).
        Assert.True(Before(waiting, "data-visitno='AV2'", "data-visitno='AV1'"))
        ' A reopened completed visit carries the "(R)" marker and is also expected to count as an
        ' old patient.
        Assert.Contains("Completed</div><div style='width: 86px;' class='VisitReopen'>(R)</div>", RowOf(waiting, "'AV2'"))
        Assert.Contains(">Old</td>", RowOf(waiting, "'AV2'"))
        Dim av1 = RowOf(waiting, "'AV1'")
        ' Each piece must be inside AV1's row. The visit date is today in dd/MM/yyyy with the
        ' invariant culture, the same form the page writes.
        For Each part In {"Mr. John Smith", "30</span>Y ", " / M</td>", ">New</td>", "Indian", "Anand", "<td style='text-align:center;'>2</td>", "09:00:00 AM",
                          "umbrella.png", "Emergency.png", "Appointment.png", "Phone.png", "vip.png", "followup.png",
                          "class='Vulnerable Contagious InfectionFlag' data-infdisptno='A0001'", "Arrived</div>", "9000000001",
                          "data-visitdate='" & Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "'"}
            Assert.Contains(part, av1)
        Next
        ' A consulted visit with no reopen status is listed, with no marker.
        Dim av3 = RowOf(consulted, "'AV3'")
        Assert.Contains("Consulted</div></td>", av3)
        Assert.Contains("11:00:00 AM", av3)
        Assert.Contains("scheme.png", av3)
        Assert.Contains("/Photos//PatientPhoto/a3.jpg", av3)
        ' AV4's "(C)" marker puts the class before the style, unlike the "(R)" markup, so the two
        ' strings are not interchangeable.
        Assert.Contains("Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div>", RowOf(consulted, "'AV4'"))
        ' A reopened visit appears only in the waiting list, not in the consulted table.
        Assert.DoesNotContain("'AV2'", consulted)
        ' Yesterday's visit and another doctor's are left out.
        Assert.DoesNotContain("AV5", parts(0) & consulted)
        Assert.DoesNotContain("AV6", parts(0) & consulted)
        ' Total Outpatients is 4, matching the four listed visits AV1 to AV4. AV5 and AV6 are left
        ' out of the total as well as the lists.
        Assert.Equal(1, Summary(consulted, "Pending Outpatients"))
        Assert.Equal(3, Summary(consulted, "Consulted Outpatients"))
        Assert.Equal(0, Summary(consulted, "Being Seen"))
        Assert.Equal(2, Summary(consulted, "Completed Outpatients"))
        Assert.Equal(1, Summary(consulted, "New Patients"))
        Assert.Equal(4, Summary(consulted, "Total Outpatients"))
    End Sub

    <Fact>
    Public Sub Slot_mode_shows_appointment_and_slot_times_and_sorts_by_serial_and_slot()
        ' The appointment mode is changed for the whole settings table. The Finally puts 'Token'
        ' back even if an assertion fails, since other tests expect token mode.
        Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 'Slot'")
        Try
            ' Hospital HA reads the Type clinic-wise, from VSC_FIRST.
            Dim op = AsUser("UA1", List & "Op")
            Assert.Contains("<th>Appointment Time</th>", op)
            Assert.DoesNotContain(">Token</th>", op)
            ' In slot mode AV1 comes before AV2, the reverse of the token order in the Op test,
            ' and the old/new labels are read clinic-wise.
            Assert.True(Before(op, "data-visitno='AV1'", "data-visitno='AV2'"))
            Assert.Contains("02:00:00 PM", RowOf(op, "'AV1'"))
            Assert.Contains(">Old</td>", RowOf(op, "'AV1'"))
            Assert.Contains(">New</td>", RowOf(op, "'AV2'"))
            Dim app = AsUser("UA1", List & "App")
            Assert.Contains("<th>Slot Time</th>", app)
            ' Slot mode orders the bookings PAUL, NEW PERSON, JOHN SMITH, against the token order
            ' NEW PERSON, JOHN SMITH, PAUL tested below.
            Assert.True(Before(app, ">PAUL<", ">NEW PERSON<"))
            Assert.True(Before(app, ">NEW PERSON<", ">JOHN SMITH<"))
            Assert.Contains("<td>11:00 AM</td>", RowOf(app, ">JOHN SMITH<"))
            Assert.Matches("data-apptime='[^']+'", RowOf(app, ">JOHN SMITH<"))
        Finally
            Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 'Token'")
        End Try
    End Sub

    <Fact>
    Public Sub App_lists_the_days_bookings_by_token_without_the_cancelled_one_and_counts_them()
        ' In token mode the cancelled booking is left out of the rows but still counted under
        ' Cancelled Appointments, which is 1.
        Dim html = AsUser("UA1", List & "App")
        Assert.Contains("<th style='text-align:center;'>Token No</th>", html)
        Assert.True(Before(html, ">NEW PERSON<", ">JOHN SMITH<"))
        Assert.True(Before(html, ">JOHN SMITH<", ">PAUL<"))
        Assert.DoesNotContain("CANCELLED ONE", html)
        Dim newOne = RowOf(html, ">NEW PERSON<")
        Assert.Contains("<td>New</td>", newOne)
        Assert.Contains("Reserved</div>", newOne)
        ' A booking for a new person has an empty data-ptno and type R; JOHN SMITH, a known
        ' patient, has his number and type V.
        Assert.Contains("id='btnArrived'  value='Save Visit' data-apbkslno='AB2' data-ptno='' data-type='R' data-docode='A01'", newOne)
        Dim john = RowOf(html, ">JOHN SMITH<")
        Assert.Contains("ConfirmGreen.png", john)
        Assert.Contains("data-infdisslno='AB1'", john)
        Assert.Contains("data-ptno='A0001' data-type='V'", john)
        Assert.Contains("<td>Revisit</td>", john)
        Assert.Contains("0484111", john)
        Dim paul = RowOf(html, ">PAUL<")
        Assert.Contains("Arrived</div>", paul)
        Assert.Contains("id='btnCancel'  value='Cancel Visit' data-apbkslno='AB4'", paul)
        Assert.Contains("id='btnNewApp'", html)
        ' Three bookings are shown, and Total Appointments is 4: the three plus the cancelled one.
        Assert.Equal(3, Summary(html, "Appointments for the day"))
        Assert.Equal(2, Summary(html, "Confirmed Appointments"))
        Assert.Equal(1, Summary(html, "Cancelled Appointments"))
        Assert.Equal(3, Summary(html, "Visited Patients"))
        Assert.Equal(1, Summary(html, "Stand By Appointments"))
        Assert.Equal(1, Summary(html, "New Patients"))
        Assert.Equal(4, Summary(html, "Total Appointments"))
    End Sub

    <Fact>
    Public Sub A_user_without_the_rights_gets_no_arrival_cancel_or_manage_button()
        ' UA2 sees the same rows as UA1 but none of the three action buttons, so the buttons
        ' depend on the user's rights, not on the data.
        Dim html = AsUser("UA2", List & "App")
        Assert.Contains(">NEW PERSON<", html)
        Assert.Contains(">PAUL<", html)
        Assert.DoesNotContain("btnArrived", html)
        Assert.DoesNotContain("btnCancel", html)
        Assert.DoesNotContain("btnNewApp", html)
    End Sub

    <Fact>
    Public Sub Cancel_is_offered_for_a_booking_dated_up_to_today_by_date_not_by_text()
        ' The wide range brings in both a past and a future booking. Comparing dd/MM/yyyy text
        ' would misorder them, because "31/12/2000" sorts after "01/01/2100" as text; cancel must
        ' follow the real dates.
        Dim html = AsUser("UA1", List & "App&FromDate=31/12/2000&ToDate=01/01/2100")
        Assert.Contains("id='btnCancel'  value='Cancel Visit' data-apbkslno='AB5'", RowOf(html, ">PAST BOOKING<"))
        Assert.DoesNotContain("btnCancel", RowOf(html, ">FUTURE BOOKING<"))
    End Sub

    <Fact>
    Public Sub CR_shows_free_and_engaged_rooms_with_the_visit_patient_and_doctor()
        Dim html = AsUser("UA1", List & "CR")
        ' Each room div is matched together with the vbLf before its name div, so a change in line
        ' endings breaks these checks. R3 must not appear, and Total 3 is Engaged 1 plus Free 2.
        Assert.Contains("<div id='DivRooms' class='Free'>" & vbLf & "<div class='RNCSS'>R1</div>", html)
        Assert.Contains("<div id='DivRooms' class='Free'>" & vbLf & "<div class='RNCSS'>R4</div>", html)
        Assert.Contains("<div id='DivRooms' class='Engaged'>" & vbLf & "<div class='RNCSS'>R2</div>", html)
        Assert.Contains("<span class='SpDr'>Dr. Anand</span>", html)
        Assert.Contains(">Mr.JOHN SMITH</span>", html)
        ' The engaged room carries its visit number, AV1, in a hidden input.
        Assert.Contains("id='vschidden' type='hidden' runat='server' value='AV1'", html)
        Assert.DoesNotContain(">R3<", html)
        Assert.Equal(1, Summary(html, "Engaged Rooms"))
        Assert.Equal(2, Summary(html, "Free Rooms"))
        Assert.Equal(3, Summary(html, "Total "))
    End Sub

    <Fact>
    Public Sub Dashboard_and_an_unknown_screen_write_nothing()
        ' Both the Dashboard screen and an unknown screen must write exactly nothing, not even an
        ' empty wrapper.
        Assert.Equal("", Page(List & "Dashboard"))
        Assert.Equal("", Page(List & "Other"))
    End Sub
End Class
