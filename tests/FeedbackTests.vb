Imports System.Text.RegularExpressions

''' <summary>
''' The patient-feedback handlers through PatientFeedBackBLL.GetFeedBackList, GetInPatientListFrontDesk
''' and GetOutPatientList, signed in as FU1 (or FU2), on the data of tests/data/feedback.sql.
''' </summary>
Public Class FeedbackTests
    ''' <summary>Any text up to the end of the table row.</summary>
    Private Const InRow As String = "((?!</tr>)[\s\S])*"

    ''' <summary>Signs in as the user, then GETs the page.</summary>
    Private Shared Function Fb(query As String, Optional user As String = "FU1") As String
        ' The session user is FU1 unless another is given, and sign-in happens again on every
        ' call.
        SignIn(user)
        Return Page(query, False)
    End Function

    ''' <summary>The values of the quoted attribute or of the captured pattern, in page order, comma-separated.</summary>
    Private Shared Function Keys(html As String, pattern As String) As String
        ' Group 1 of every match is joined with commas, in page order. If nothing matches, the
        ' result is "". A pattern with no group would give empty entries.
        Return String.Join(",", Regex.Matches(html, pattern).Select(Function(m) m.Groups(1).Value))
    End Function

    Private Shared Function Summary(html As String) As String
        ' Extra attributes are allowed before ">", so every SummaryCount figure in the page is
        ' read, as in "1,1,1,1,1,0,5".
        Return Keys(html, "class='SummaryCount'[^>]*>(\d+)<")
    End Function

    <Fact>
    Public Sub FB_GetFeedBacks_lists_pending_then_other_discharged_feedbacks_with_the_summary()
        ' With only FromDate the range is that one day. Pending F001 comes first, then the other
        ' discharged feedbacks, whose legends follow in the same order. The last summary figure,
        ' 5, matches the five rows.
        Dim html = Fb("Action=FB_GetFeedBacks&FromDate=05/03/2024&Type=I")
        Assert.Equal("F001,F002,F003,F004,F005", Keys(html, "data-fbslno='(\w+)'"))
        Assert.Equal("Pending,Verified,Unverified,Cancelled,Closed", Keys(html, "RowLegend'>(\w+)<"))
        Assert.Equal("1,1,1,1,1,0,5", Summary(html))
        Assert.Contains("<img src='/Photos//PatientPhoto/f1.jpg'", html)
        Assert.Matches("Mrs. Fanu\s*<span class='UserName span1' >D</span>", html)
        Assert.Contains("<td>Discharge Form</td>", html)
        ' The attributes are matched as one run, so their order is part of what is tested.
        Assert.Contains("data-ipno='FIP1' data-ptno='F0001' data-formno='FF1' data-fbslno='F001' data-fbDate='04/03/2024' data-editDate='05/03/2024'", html)
    End Sub

    <Fact>
    Public Sub FB_GetFeedBacks_include_non_discharged_boxes_add_those_feedbacks_and_counts()
        ' The two boxes add the non-discharged F006 and F007. F006 is placed right after F001, the
        ' first and last figures rise to 2 and 7, and the boxes come back ticked.
        Dim html = Fb("Action=FB_GetFeedBacks&FromDate=05/03/2024&Type=I&chkPending=Y&chkCompleted=Y")
        Assert.Equal("F001,F006,F002,F003,F004,F005,F007", Keys(html, "data-fbslno='(\w+)'"))
        Assert.Equal("2,2,1,1,1,2,7", Summary(html))
        Assert.Contains("checked id='chkDiscPending'", html)
        Assert.Contains("checked id='chkDiscCmpltd'", html)
    End Sub

    <Fact>
    Public Sub FB_GetFeedBacks_takes_type_O_and_the_date_range()
        ' Type O lists F012 before F011, and the out-patient panel has one figure fewer.
        Dim html = Fb("Action=FB_GetFeedBacks&FromDate=05/03/2024&Type=O")
        Assert.Equal("F012,F011", Keys(html, "data-fbslno='(\w+)'"))
        Assert.Equal("1,1,0,0,0,2", Summary(html))
        Assert.Contains("<td>9400000011</td>", html)
        ' A ToDate widens the range to 10/03/2024, adding F008 after F001, which makes the first
        ' figure 2 and the total 6.
        html = Fb("Action=FB_GetFeedBacks&FromDate=05/03/2024&ToDate=10/03/2024&Type=I")
        Assert.Equal("F001,F008,F002,F003,F004,F005", Keys(html, "data-fbslno='(\w+)'"))
        Assert.Equal("2,1,1,1,1,0,6", Summary(html))
    End Sub

    <Fact>
    Public Sub FB_GetFeedBacks_offers_actions_on_the_feedbacks_of_the_users_groups_only()
        Dim html = Fb("Action=FB_GetFeedBacks&FromDate=05/03/2024&Type=I")
        ' For FU1, F003's element is followed by two empty cells, so no actions are offered on it.
        Assert.Matches("data-fbslno='F003'[^>]*></td>\s*<td></td>\s*<td></td>", html)
        ' FU2 has no pending feedbacks, so "No Feedbacks !" shows for that empty part while F002
        ' to F005 are still listed below. Only F003 gets the hidden key, which appears twice.
        html = Fb("Action=FB_GetFeedBacks&FromDate=05/03/2024&Type=I", "FU2")
        Assert.Contains("No Feedbacks !", html)
        Assert.Equal("F002,F003,F004,F005", Keys(html, "data-fbslno='(\w+)'"))
        Assert.Equal("F003,F003", Keys(html, "id='hdnPfbSlNo' value='(\w+)'"))
        Assert.Equal("0,1,1,1,1,0,4", Summary(html))
    End Sub

    <Fact>
    Public Sub FB_GetPendingFeedBacksForCancel_lists_the_open_feedbacks_with_their_status()
        Dim html = Fb("Action=FB_GetPendingFeedBacksForCancel&FromDate=05/03/2024&Type=I")
        Assert.Equal("F001,F002,F003", Keys(html, "id='hdnPfbSlNo' value='(\w+)'"))
        Assert.Equal("Pending,Verified,Unverified", Keys(html, "RowLegend'>(\w+)<"))
        Assert.Matches("<td>05/03/2024</td>\s*<td>01/03/2024</td>\s*<td>04/03/2024</td>", html)
    End Sub

    <Fact>
    Public Sub FB_GetPendingFeedBacksForCancel_narrows_to_the_patient_and_takes_Flag_and_type_O()
        ' A leading space and lower case (" f0002") still find F002 once the id goes through the
        ' patient number conversion. In this grid only the hidden key has a value attribute, so
        ' "value='...'" picks out exactly the keys.
        Assert.Equal("F002", Keys(Fb("Action=FB_GetPendingFeedBacksForCancel&FromDate=05/03/2024&Type=I&PatientId=%20f0002"), "value='(\w+)'"))
        ' Flag=NoFilter adds F006 and F007 to the three pending feedbacks of the day.
        Assert.Equal("F001,F002,F003,F006,F007", Keys(Fb("Action=FB_GetPendingFeedBacksForCancel&FromDate=05/03/2024&Type=I&Flag=NoFilter"), "value='(\w+)'"))
        Dim html = Fb("Action=FB_GetPendingFeedBacksForCancel&FromDate=05/03/2024&Type=O")
        Assert.Equal("F011,F012", Keys(html, "value='(\w+)'"))
        ' For type O the two date cells are the edit date and then the consulting date.
        Assert.Matches("<td>05/03/2024</td>\s*<td>04/03/2024</td>", html)
    End Sub

    <Fact>
    Public Sub FB_GetActionPendingList_lists_verified_feedbacks_awaiting_the_users_groups()
        ' "..Select.." means any group. The action-pending box adds the non-discharged F007 and
        ' comes back ticked.
        Dim html = Fb("Action=FB_GetActionPendingList&FromDate=05/03/2024&Type=I&Group=..Select..&chkActionPending=Y")
        Assert.Equal("F002,F007", Keys(html, "data-fbslno='(\w+)'"))
        Assert.Equal("1,1,1,1,1,5", Summary(html))
        Assert.Contains("checked id='chkDiscActionPending'", html)
        ' The apostrophe in the photo file name and in the patient's name is HTML-encoded as
        ' &#39;.
        Assert.Contains("<img src='/Photos//PatientPhoto/d&#39;cruz.jpg'", html)
        Assert.Contains("Master. Fgeorge D&#39;Cruz</td>", html)
    End Sub

    <Fact>
    Public Sub FB_GetActionPendingList_filters_on_the_group_the_non_discharged_box_and_type_O()
        Dim q = "Action=FB_GetActionPendingList&FromDate=05/03/2024&Type=I&Group="
        Assert.Equal("F002", Keys(Fb(q & "..Select.."), "data-fbslno='(\w+)'"))
        Assert.Equal("F002", Keys(Fb(q & "FG1&chkActionPending=Y"), "data-fbslno='(\w+)'"))
        ' Without the box, group FG2 has no discharged feedback, so the empty text is shown; with
        ' the box it gives F007.
        Assert.Contains("No Feedbacks !", Fb(q & "FG2"))
        Assert.Equal("F007", Keys(Fb(q & "FG2&chkActionPending=Y"), "data-fbslno='(\w+)'"))
        Assert.Equal("F011", Keys(Fb("Action=FB_GetActionPendingList&FromDate=05/03/2024&Type=O&Group=..Select.."), "data-fbslno='(\w+)'"))
    End Sub

    <Fact>
    Public Sub FB_GetPatientsList_lists_the_in_patients_of_the_day_in_the_users_rooms()
        ' Only FIP6 and FIP10 are in FU1's rooms for the day. FU2 gets "No In Patients !".
        Dim html = Fb("Action=FB_GetPatientsList&FromDate=05/03/2024&Type=I&OPD=..Select..&Dept=..Select..")
        Assert.Equal("FIP6,FIP10", Keys(html, "data-ipno='(\w+)'"))
        Assert.Matches("Ffathima&nbsp;<span class='UserName'[^>]*>1</span>", html)
        Assert.Contains("Fibin</td>", html)
        ' The cells must follow in this order: doctor, IP number, an empty cell, room, room type
        ' and then admitted date.
        Assert.Matches("<td >Dr. Faisal</td>\s*<td id='ip_No'>FIP6</td>\s*<td></td>\s*<td>F-101</td>\s*<td>Fdeluxe</td>\s*<td id='admit_Date'>03/03/2024</td>", html)
        Assert.Contains("<td title='Discharged Date'>06/03/2024</td>", html)
        Assert.Equal("1,1,1,1,1,5", Summary(html))
        Assert.Contains("No In Patients !", Fb("Action=FB_GetPatientsList&FromDate=05/03/2024&Type=I&OPD=..Select..&Dept=..Select..", "FU2"))
    End Sub

    <Fact>
    Public Sub FB_GetPatientsList_lists_the_OP_visits_by_the_OPD_and_department_pickers()
        Dim q = "Action=FB_GetPatientsList&FromDate=05/03/2024&Type=O&OPD="
        Dim html = Fb(q & "..Select..&Dept=..Select..")
        ' The keys are sorted before comparing, so the page order of the two visits is not tested
        ' here.
        Assert.Equal("F0011,F0012", String.Join(",", Keys(html, "data-ptno='(\w+)'").Split(","c).OrderBy(Function(k) k)))
        ' The admission date in data-adDate uses dashes, 05-03-2024, unlike the slashes in the
        ' query.
        Assert.Contains("data-ptno='F0011' data-adDate='05-03-2024' data-vscSlNo='FV1' data-doCode='F01'", html)
        Assert.Matches("<td >Dr. Faisal</td>\s*<td>Fcardiology</td>\s*<td>Old</td>\s*<td>7</td>", html)
        Assert.Matches("Fjaya&nbsp;<span class='UserName'[^>]*>1</span>", html)
        ' The OPD and department pickers each narrow to one visit; FO1 with FD2 leaves none and
        ' shows the no-waiting text.
        Assert.Equal("F0011", Keys(Fb(q & "FO1&Dept=..Select.."), "data-ptno='(\w+)'"))
        Assert.Equal("F0012", Keys(Fb(q & "..Select..&Dept=FD2"), "data-ptno='(\w+)'"))
        Assert.Contains("There is no patient waiting", Fb(q & "FO1&Dept=FD2"))
    End Sub

    <Fact>
    Public Sub FB_GetPatientsList_type_D_lists_the_discharges_requested_on_the_day()
        ' Type D lists FIP9, whose discharge was requested that day, and leaves out FIP6.
        Dim html = Fb("Action=FB_GetPatientsList&FromDate=05/03/2024&Type=D&OPD=..Select..&Dept=..Select..")
        Assert.Contains("<td>FIP9</td>", html)
        Assert.DoesNotContain("FIP6", html)
    End Sub

    <Fact>
    Public Sub FB_GetPatientsForFbGeneration_lists_current_in_patients_with_their_feedback_count()
        ' The same rows are expected both with a date and with an empty FromDate.
        For Each fromDate In {"05/03/2024", ""}
            Dim html = Fb("Action=FB_GetPatientsForFbGeneration&Type=I&FromDate=" & fromDate)
            ' InRow lets the match run across cells but not past "</tr>", so each count belongs to
            ' its own row: FIP6 has 1 feedback and FIP9 has 0.
            Assert.Matches("FIP6</td>" & InRow & "center;'>1</td>", html)
            Assert.Matches("FIP9</td>" & InRow & "center;'>0</td>", html)
            Assert.DoesNotContain("FIP10", html)
        Next
        ' Type D keeps only FIP9, the discharge-requested patient.
        Dim d = Fb("Action=FB_GetPatientsForFbGeneration&Type=D&FromDate=05/03/2024")
        Assert.Contains("FIP9", d)
        Assert.DoesNotContain("FIP6", d)
    End Sub

    <Fact>
    Public Sub FB_GetPatientsForFbGeneration_type_O_lists_todays_visits()
        Dim html = Fb("Action=FB_GetPatientsForFbGeneration&Type=O&FromDate=05/03/2024")
        ' The whole chain must sit in F0002's row: the name, then the nationality, then the
        ' Arrived status, then a count of 0. F0011 is expected to be absent.
        Assert.Matches("<td>F0002</td>" & InRow & "Mr\. Fbinu</td>" & InRow & "<td>Findian</td>" & InRow & "Arrived" & InRow & "center;'>0</td>", html)
        Assert.DoesNotContain("F0011", html)
    End Sub
End Class
