' Builds an HTML dashboard fragment of patient feedback and writes it to the response: a table of
' pending feedback, a table of completed feedback, and a summary panel of counts. Every figure
' comes from PatientFeedBackBLL.GetFeedBackList as DataTables, which are filtered in memory with
' DataTable.Select or per-row checks before rendering. Hospital settings supply the base path for
' patient photos. The two tables are built before the summary, because the summary re-queries into
' the same variables. Count and NonDischargedCount are reused as scratch counters across all three
' parts.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Security
Imports System.Text
Imports System.Linq
Imports System.Web
Imports System.Data
Imports System.Web.HttpServerUtility
Imports System.Globalization.DateTimeFormatInfo
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports CAS = Cylaza.Mediware.CAS.Domain
Imports Casdto = Cylaza.Mediware.CAS.Core
Imports System.Web.Script.Serialization
Imports System.Web.Services.Protocols
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Printing

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page

#Region "       PATIENT FEED BACK "
    ''' <summary>
    ''' Renders the whole feedback page into one StringBuilder. FromDate and ToDate are day-first
    ''' strings, and blank or unparsable values fall back to today and the from date. Type "I"
    ''' selects the in-patient layout and "O" the out-patient one. Status is joined to "P" for the
    ''' pending query and passed as is for the completed query. chkPending and chkCompleted set to
    ''' "Y" add a second pass of non-discharged rows for in-patients.
    ''' </summary>
    Private Sub FB_GetFeedBacks(ByVal FromDate As String, Optional ByVal ToDate As String = "", _
                                    Optional ByVal Type As String = "I", Optional ByVal Status As String = "All", Optional ByVal chkPending As String = "", Optional ByVal chkCompleted As String = "")
        Try

            ' GenFunction supplies the date parsing used below and the log writer used in the
            ' Catch block.
            Dim genFun As New GenFunction
            Dim ps As New CAS.SettingsBLL
            Dim pfb As New CAS.PatientFeedBackBLL
            Dim hs As Casdto.HospitalSettingsDto
            ' dtn is the start of the date range. Count is the serial-number counter for each
            ' table and is later reused to hold each summary figure.
            Dim dtn As DateTime, Count As Int32 = 0
            Dim ReqDt As DateTime
            Dim sb As New StringBuilder
            ' DataAttributes collects the data-* attributes for a row's hidden link. It is rebuilt
            ' from empty for each row, so no row inherits another row's values.
            Dim DataAttributes As String = ""
            Dim Age As String
            ' Each table gets two sources: the normal list, and a list queried with the
            ' non-discharged condition that is rendered only when its checkbox flag is "Y".
            Dim dtPending As DataTable
            Dim dtPendingNotDischarged As DataTable
            Dim dtCompleted As DataTable
            Dim dtCompletedNotDischarged As DataTable
            ' A blank FromDate means today. A value that ConvertToDate cannot read as dd/MM/yyyy
            ' also means today, so dtn always holds a usable date.
            If FromDate = "" Then
                dtn = DateTime.Today
            Else
                If Not genFun.ConvertToDate(FromDate, dtn, "dd/MM/yyyy") Then
                    dtn = DateTime.Today
                End If
            End If
            ' A blank or unreadable ToDate collapses the range to the single day in dtn.
            If ToDate = "" Then
                ReqDt = dtn
            Else
                If Not genFun.ConvertToDate(ToDate, ReqDt, "dd/MM/yyyy") Then
                    ReqDt = dtn
                End If
            End If
            ' The status argument is "P" followed by Status, so the default Status "All" sends
            ' "PAll". The summary later uses that same value for its pending counts.
            dtPending = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, "P" & Status, "", "", "")
            ' The same query, with "NoFilter" and a condition text on A.DISC_DATE being null,
            ' feeds the optional second pass of the pending table.
            dtPendingNotDischarged = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, "P" & Status, "", "NoFilter", " A.DISC_DATE is null")
            ' hs.WebImagePath is the base for every patient photo URL in both tables.
            hs = ps.GetHospitalSettings

            ' DivDashBoardOP wraps both tables. It is closed only after the completed table, so
            ' the summary panel sits outside it.
            sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
            If Type = "O" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>Out Patient</span> Feedbacks ")
                sb.AppendLine("</h1>")
            ElseIf Type = "I" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>In Patient</span> Feedbacks ")
                ' The checkbox's checked state echoes the chkPending argument, so a redraw shows
                ' the option the caller sent. Only the in-patient heading offers it.
                sb.AppendLine("<span  style='background: #267397;float: right;margin-top: 5px;width: 180px;margin-right: 220px;text-transform: capitalize;' class='SubTitle'> <input type='checkbox' " & IIf(chkPending = "Y", "checked", "") & " id='chkDiscPending'  style='margin-bottom: 4px;margin-right: 2px;'><label id='spanchkDiscPending'> include Non-Discharged </label></span>")
                sb.AppendLine("</h1>")

            End If

            ' Each row must emit the same cells as this header for its Type. Adding or removing a
            ' column means changing the header, the pending rows and the completed rows together,
            ' or the columns shift.
            sb.AppendLine("   	<div id='DivOutPatListPending' style='Height:200px !important' >")
            sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")
            sb.AppendLine("        <th align='center'>Sl#</th>")
            sb.AppendLine("        <th>Patient ID</th>")
            sb.AppendLine("        <th>Patient Name</th>")
            sb.AppendLine("        <th>Age/Gender</th>")
            sb.AppendLine("        <th>Type </th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            ' The IP No column exists only for in-patients. The matching row cell is guarded by
            ' the same Type test.
            If Type = "I" Then
                sb.AppendLine("        <th>IP No</th>")

            End If

            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>Admitted Date</th>")

            ElseIf Type = "O" Then
                sb.AppendLine("        <th>Consult Date</th>")

            End If
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")

            ' In-patients show a discharge date in this position and out-patients a mobile number.
            If Type = "I" Then
                sb.AppendLine("        <th>Discharge Date</th>")
            Else
                sb.AppendLine("        <th>Mobile No</th>")

            End If
            sb.AppendLine("        <th>Form Name</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>Status</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("        <th>Attach</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")

            sb.AppendLine("     <tbody >")
            ' Count numbers the pending rows from 1.
            Count = 0
            Dim dtContainer As DataTable
            Dim Pass As Integer = 0
            dtContainer = dtPending
            ' Runs at most twice. The first pass renders dtPending. Only when chkPending is "Y" for
            ' in-patients does Pass switch the source to dtPendingNotDischarged for one more pass,
            ' and Pass = 1 is what ends the loop. Count is not reset between passes, so the second
            ' source continues the numbering, e.g. rows 1-5 then 6-8.
            While (1)

                ' Only rows whose rights column is the string 'true' are rendered here. Rows
                ' without rights do not appear in the pending table at all.
                For Each dr As DataRow In dtContainer.Select("[rights]='true'")
                    Count = Count + 1
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>" & Count & "</td>")
                    ' Database values go through EncodeField, so a DBNull becomes an empty cell
                    ' and markup characters in data are HTML-encoded.
                    sb.AppendLine("<td>" & EncodeField(dr("fb_PtNo")) & "</td>")
                    sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                    ' A missing photo shows a placeholder image. Otherwise the stored file name is
                    ' appended to hs.WebImagePath plus "/PatientPhoto/".
                    If IsDBNull(dr("PATIENTPHOTO")) Then
                        sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        sb.AppendLine("<img src='" + hs.WebImagePath + "/PatientPhoto/" & EncodeField(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the alias before one ". " is added, so "Mr." and "Mr"
                    ' both render as "Mr. " in front of the name.
                    sb.AppendLine(HttpUtility.HtmlEncode(dr("fb_AliasName").ToString.Replace(".", "")) + ". " & EncodeField(dr("fb_PtName")) & "")
                    ' In-patient rows that already have a discharge date get a small "D" badge
                    ' after the name.
                    If Type = "I" AndAlso Not IsDBNull(dr("fb_DiscDate")) Then sb.AppendLine("<span class='UserName span1' >D</span>")
                    sb.AppendLine("</td>")
                    ' Age is rebuilt per row from the year, month and day parts. A part that is
                    ' DBNull or not above zero is left out, so YearAge 34, MonthAge 2 and DayAge 0
                    ' give the spans for 34Y and 2M only.
                    Age = ""
                    If Not IsDBNull(dr("YearAge")) Then
                        If dr("YearAge") > 0 Then
                            Age = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                        End If
                    End If

                    If Not IsDBNull(dr("MonthAge")) Then
                        If dr("MonthAge") > 0 Then
                            Age = Age + "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                        End If
                    End If
                    If Not IsDBNull(dr("DayAge")) Then
                        If dr("DayAge") > 0 Then
                            Age = Age + "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                        End If
                    End If
                    ' GetGender turns the Sex value into the text shown after the slash.
                    sb.AppendLine("<td>" & Age & " / " & GetGender(dr("Sex")) & "</td>")
                    sb.AppendLine("<td>" & EncodeField(dr("fb_Type")) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Type = "I" Then
                        sb.AppendLine("<td>" & EncodeField(dr("fb_IpNo")) & "</td>")

                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' consultOrDischDate fills the Admitted Date or Consult Date column, depending
                    ' on the header chosen by Type.
                    sb.AppendLine("<td>" & EncodeField(dr("consultOrDischDate")) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    DataAttributes = ""
                    If Type = "I" Then
                        sb.AppendLine("<td>" & EncodeField(dr("fb_DiscDate")) & "</td>")
                    Else
                        sb.AppendLine("<td>" & EncodeField(dr("fb_PtMob")) & "</td>")
                    End If
                    ' The form name is converted to proper case and then HTML-encoded, so
                    ' "DISCHARGE FORM" shows as "Discharge Form".
                    sb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(dr("FBC_FORMNAME"), VbStrConv.ProperCase)) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    sb.AppendLine("<td style='width:5px'></td>")


                    ' Status is chosen in order: closed wins over cancelled, and anything neither
                    ' closed nor cancelled is shown as Pending.
                    If dr("fb_ClosedStatus") = "Y" Then
                        sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Closed</div></td>")
                    ElseIf dr("fb_CancStatus") = "Y" Then
                        sb.AppendLine("<td><div class='Consulted RowLegend'>Cancelled</div></td>")
                    Else
                        sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    End If
                    ' These data-* attributes ride on a hidden image so client script can read the
                    ' row's keys, including fb_editDate, which the completed table does not add.
                    DataAttributes = "data-ipno='" & EncodeField(dr("fb_IpNo")) & "' "
                    DataAttributes = DataAttributes & "data-ptno='" & EncodeField(dr("fb_PtNo")) & "' "
                    DataAttributes = DataAttributes & "data-formno='" & EncodeField(dr("fb_formSlNo")) & "' "
                    DataAttributes = DataAttributes & "data-fbslno='" & EncodeField(dr("fb_pfbSlNo")) & "' "
                    DataAttributes = DataAttributes & "data-fbDate='" & EncodeField(dr("consultOrDischDate")) & "' "
                    DataAttributes = DataAttributes & "data-editDate='" & EncodeField(dr("fb_editDate")) & "' "


                    sb.AppendLine("<td><img src='../Img/Clear.png' style='display:none' class='PLink' " & DataAttributes & " title='Cancel Patient Feedback'></td>")
                    ' The attach button is omitted for closed or cancelled feedback, or when
                    ' rights is 'false'.
                    If (dr("fb_ClosedStatus") = "Y" Or dr("fb_CancStatus") = "Y" Or dr("rights") = "false") Then
                        sb.AppendLine("<td></td>")
                    Else
                        sb.AppendLine("<td><img src='../Img/Clip.png' id='FBAttach' class='NewButton' title='Attach Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & EncodeField(dr("fb_pfbSlNo")) & "' /></td>")
                    End If

                    ' The last cell offers cancel (Clear.png) while fb_CancStatus is 'N' and
                    ' revert (Approved.png) otherwise. It stays empty for closed rows or rows
                    ' without rights.
                    If (dr("fb_ClosedStatus") = "Y" Or dr("rights") = "false") Then
                        sb.AppendLine("<td></td>")
                    ElseIf dr("fb_CancStatus") = "N" Then
                        sb.AppendLine("<td><img src='../Img/Clear.png' id='close'  class='NewButton'  title='Cancel Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & EncodeField(dr("fb_pfbSlNo")) & "' /></td>")
                    Else
                        sb.AppendLine("<td><img src='../Img/Approved.png' id='Revert'  class='NewButton'  title='Revert Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & EncodeField(dr("fb_pfbSlNo")) & "' /></td>")
                    End If
                    DataAttributes = ""

                    sb.AppendLine("</tr>")
                Next
                ' The second pass happens only for in-patients with chkPending "Y". Out-patient
                ' calls never read dtPendingNotDischarged for rendering.
                If Pass = 0 And chkPending = "Y" And Type = "I" Then

                    dtContainer = dtPendingNotDischarged
                    Pass = 1
                Else
                    Exit While
                End If

            End While
            ' Count holds the rendered rows of both passes, so zero means neither source
            ' produced a row. colspan 20 is wider than the widest header, which has 18 columns for
            ' in-patients.
            If Count = 0 Then
                sb.AppendLine("<tr>")
                sb.AppendLine("<td colspan='20' style='text-align:center'>No Feedbacks !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")

            ' The completed list passes Status without the "P" prefix. Its non-discharged twin
            ' below uses the same condition text as the pending one.
            dtCompleted = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, Status, "", "", "")
            dtCompletedNotDischarged = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, Status, "", "NoFilter", " A.DISC_DATE is null")
            If Type = "O" Then
                sb.AppendLine("   <h1>Pending  <span class='SelList'>Out Patient</span> Feedbacks ")
                sb.AppendLine("</h1>")
            ElseIf Type = "I" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>In Patient</span> Feedbacks ")
                ' The checkbox id chkDiscCmpltd is separate from the pending one, so each table's
                ' non-discharged option is toggled on its own. Its checked state echoes
                ' chkCompleted.
                sb.AppendLine("<span  style='background: #267397;float: right;margin-top: 5px;width: 180px;margin-right: 220px;text-transform: capitalize;' class='SubTitle'> <input type='checkbox' " & IIf(chkCompleted = "Y", "checked", "") & " id='chkDiscCmpltd'  style='margin-bottom: 4px;margin-right: 2px;'><label id='spanchkDiscCmpltd'> include Non-Discharged </label></span>")
                sb.AppendLine("</h1>")
            End If

            ' This header mirrors the pending table's header, so the two tables keep the same
            ' column layout.
            sb.AppendLine("   	<div id='DivOutPatListCompleted' style='Height:200px !important' >")
            sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")

            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")
            sb.AppendLine("        <th align='center'>Sl#</th>")
            sb.AppendLine("        <th>Patient ID</th>")
            sb.AppendLine("        <th>Patient Name</th>")
            sb.AppendLine("        <th>Age/Gender</th>")
            sb.AppendLine("        <th>Type</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>IP No</th>")
            End If
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            If Type = "I" Then
                sb.AppendLine("        <th>Admitted Date</th>")
            ElseIf Type = "O" Then
                sb.AppendLine("        <th>Consult Date</th>")
            End If
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")

            If Type = "I" Then
                sb.AppendLine("        <th>Discharge Date</th>")
            Else
                sb.AppendLine("        <th>Mobile No</th>")
            End If
            sb.AppendLine("        <th>Form Name</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
            sb.AppendLine("        <th>Status</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("        <th>Attach</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")

            sb.AppendLine("     <tbody >")

            ' Reset because Count still holds the first table's count.
            Count = 0
            dtContainer = dtCompleted
            Pass = 0
            While (1)
                ' Unlike the pending loop, every row is visited without a rights filter. Rows with
                ' rights 'false' are still listed here, but with empty action cells.
                For Each dr As DataRow In dtContainer.Rows
                    ' Rows from dtCompleted and dtCompletedNotDischarged are listed only when
                    ' fb_PendStatus is 'N'. Other rows are skipped without taking a serial number.
                    If dr("fb_PendStatus") = "N" Then
                        Count = Count + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td>" & Count & "</td>")
                        sb.AppendLine("<td>" & EncodeField(dr("fb_PtNo")) & "</td>")
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(dr("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            sb.AppendLine("<img src='" + hs.WebImagePath + "/PatientPhoto/" & EncodeField(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        sb.AppendLine(HttpUtility.HtmlEncode(dr("fb_AliasName").ToString.Replace(".", "")) + ". " & EncodeField(dr("fb_PtName")))
                        If Type = "I" AndAlso Not IsDBNull(dr("fb_DiscDate")) Then
                            sb.AppendLine("<span class='UserName span1' >D</span>")
                        End If
                        sb.AppendLine("</td>")
                        Age = ""
                        If Not IsDBNull(dr("YearAge")) Then
                            If dr("YearAge") > 0 Then
                                Age = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(dr("MonthAge")) Then
                            If dr("MonthAge") > 0 Then
                                Age = Age + "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(dr("DayAge")) Then
                            If dr("DayAge") > 0 Then
                                Age = Age + "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                            End If
                        End If
                        sb.AppendLine("<td>" & Age & " / " & GetGender(dr("Sex")) & "</td>")
                        sb.AppendLine("<td>" & EncodeField(dr("fb_Type")) & "</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        If Type = "I" Then
                            sb.AppendLine("<td>" & EncodeField(dr("fb_IpNo")) & "</td>")

                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        sb.AppendLine("<td>" & EncodeField(dr("consultOrDischDate")) & "</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        DataAttributes = ""
                        If Type = "I" Then
                            sb.AppendLine("<td>" & EncodeField(dr("fb_DiscDate")) & "</td>")
                        Else
                            sb.AppendLine("<td>" & EncodeField(dr("fb_PtMob")) & "</td>")
                        End If
                        sb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(dr("FBC_FORMNAME"), VbStrConv.ProperCase)) & "</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        sb.AppendLine("<td style='width:5px'></td>")

                        ' Closed and cancelled take precedence, as in the pending table. After
                        ' those, fb_ActionStatus 'N' shows Unverified and 'Y' shows Verified.
                        If dr("fb_ClosedStatus") = "Y" Then
                            sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Closed</div></td>")
                        ElseIf dr("fb_CancStatus") = "Y" Then
                            sb.AppendLine("<td><div class='Consulted RowLegend'>Cancelled</div></td>")
                        ElseIf dr("fb_ActionStatus") = "N" Then
                            sb.AppendLine("<td><div class='Reserved RowLegend'>Unverified</div></td>")
                        ElseIf dr("fb_ActionStatus") = "Y" Then
                            sb.AppendLine("<td><div class='Arrived RowLegend'>Verified</div></td>")
                        End If
                        ' The hidden link's attributes repeat the pending table's set, except for
                        ' data-editDate.
                        DataAttributes = "data-ipno='" & EncodeField(dr("fb_IpNo")) & "' "
                        DataAttributes = DataAttributes & "data-ptno='" & EncodeField(dr("fb_PtNo")) & "' "
                        DataAttributes = DataAttributes & "data-formno='" & EncodeField(dr("fb_formSlNo")) & "' "
                        DataAttributes = DataAttributes & "data-fbslno='" & EncodeField(dr("fb_pfbSlNo")) & "' "
                        DataAttributes = DataAttributes & "data-fbDate='" & EncodeField(dr("consultOrDischDate")) & "' "

                        sb.AppendLine("<td><img src='../Img/Clear.png' style='display:none' class='PLink' " & DataAttributes & " title='Cancel Patient Feedback'></td>")

                        ' Action cells follow the same rules as the pending table: attach only for
                        ' open rows with rights, and cancel or revert depending on fb_CancStatus.
                        If (dr("fb_ClosedStatus") = "Y" Or dr("fb_CancStatus") = "Y" Or dr("rights") = "false") Then
                            sb.AppendLine("<td></td>")
                        Else
                            sb.AppendLine("<td><img src='../Img/Clip.png' id='FBAttach'  class='NewButton'   title='Attach Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & EncodeField(dr("fb_pfbSlNo")) & "' /></td>")
                        End If

                        If (dr("fb_ClosedStatus") = "Y" Or dr("rights") = "false") Then
                            sb.AppendLine("<td></td>")
                        ElseIf dr("fb_CancStatus") = "N" Then
                            sb.AppendLine("<td><img src='../Img/Clear.png' id='close'   class='NewButton'  title='Cancel Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & EncodeField(dr("fb_pfbSlNo")) & "' /></td>")
                        Else
                            sb.AppendLine("<td><img src='../Img/Approved.png' id='Revert'  class='NewButton'  title='Revert Patient Feedback'><input type ='hidden' id='hdnPfbSlNo' value='" & EncodeField(dr("fb_pfbSlNo")) & "' /></td>")
                        End If
                        DataAttributes = ""

                        sb.AppendLine("</tr>")
                    End If
                Next
                ' As with the pending table, the non-discharged list is appended only for
                ' in-patients with chkCompleted "Y". Count keeps running across both passes.
                If Pass = 0 And chkCompleted = "Y" And Type = "I" Then

                    dtContainer = dtCompletedNotDischarged
                    Pass = 1
                Else
                    Exit While
                End If

            End While
            ' Count is zero only when neither pass had a row with fb_PendStatus 'N'.
            If Count = 0 Then
                sb.AppendLine("<tr>")
                sb.AppendLine("<td colspan='20' style='text-align:center'>No Feedbacks !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")
            ' This closes DivDashBoardOP, which was opened before the pending table.
            sb.AppendLine(" </div>")

            'Summary
            Dim toCnt As Integer = 0
            ' NonDischargedTotal adds up the non-discharged extras of every box, for the
            ' non-discharged box and the grand total.
            Dim NonDischargedTotal As Integer = 0
            Dim dtAll As DataTable
            Dim NonDischargedCount As Integer = 0
            ' The summary queries again instead of reusing the table data, and it overwrites
            ' dtPending, dtCompletedNotDischarged and dtPendingNotDischarged. Both tables are
            ' already in sb by this point, so these reassignments must stay after them.
            dtAll = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, "", "", "", "")
            ' The summary always queries pending with "PAll" and the full list with an empty
            ' status, so its figures do not depend on the Status argument.
            dtPending = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, "PAll", "", "", "")
            dtCompletedNotDischarged = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, "", "", "NoFilter", " A.DISC_DATE is null")
            dtPendingNotDischarged = pfb.GetFeedBackList(Session("UserCode"), dtn, ReqDt, Type, "PAll", "", "NoFilter", " A.DISC_DATE is null")

            sb.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sb.AppendLine("      <!-- Summary Values and Notes -->                               ")
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            ' Both branches compute the same Count, and only the in-patient checkbox case adds
            ' NonDischargedCount from dtPendingNotDischarged.
            If (chkPending = "Y" And Type = "I") Then
                ' A pending feedback counts when it is neither cancelled nor closed and rights is
                ' 'true', the same rights rule the pending table uses.
                NonDischargedCount = dtPendingNotDischarged.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
                Count = dtPending.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N' AND [rights]='true'").Count
            Else
                Count = dtPending.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
            End If
            toCnt = toCnt + Count
            ' Each box shows Count plus NonDischargedCount. NonDischargedCount is nonzero only when
            ' the matching checkbox is "Y", and it is reset to 0 after every box so one box's extra
            ' never carries into the next.
            sb.AppendLine("     	<div  class='SummaryCount'>" & Count + NonDischargedCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Pending Feedbacks</div>")
            sb.AppendLine("     </div>")
            ' NonDischargedTotal accumulates every NonDischargedCount for the non-discharged box and
            ' the total.
            NonDischargedTotal = NonDischargedTotal + NonDischargedCount
            NonDischargedCount = 0
            If (chkCompleted = "Y" And Type = "I") Then
                ' A verified feedback has fb_ActionStatus 'Y' and is neither cancelled nor closed.
                ' Rows come from dtAll, plus the non-discharged list when chkCompleted is "Y".
                NonDischargedCount = dtCompletedNotDischarged.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
                Count = dtAll.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            Else
                Count = dtAll.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            End If
            toCnt = toCnt + Count
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     	<div  class='SummaryCount'>" & Count + NonDischargedCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Verified Feedbacks</div> ")
            sb.AppendLine("     </div>")
            NonDischargedTotal = NonDischargedTotal + NonDischargedCount
            NonDischargedCount = 0
            If (chkCompleted = "Y" And Type = "I") Then
                ' An unverified feedback also needs fb_PendStatus 'N', which matches the rows the
                ' completed table lists.
                NonDischargedCount = dtCompletedNotDischarged.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
                Count = dtAll.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            Else
                Count = dtAll.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count

            End If
            toCnt = toCnt + Count
            sb.AppendLine("      <div class='SummaryMain'>                                       ")
            sb.AppendLine("     	<div   class='SummaryCount'>" & Count + NonDischargedCount & "</div> ")
            sb.AppendLine("         <div class='SummaryNote'>Unverified Feedbacks</div>")
            sb.AppendLine("     </div>  ")
            NonDischargedTotal = NonDischargedTotal + NonDischargedCount
            NonDischargedCount = 0

            ' The non-discharged extra for cancelled feedback takes from whichever non-discharged
            ' lists are switched on. With both flags "Y", the completed-side and pending-side
            ' counts are added together.
            If (chkCompleted = "Y" And chkPending = "Y" And Type = "I") Then
                NonDischargedCount = dtCompletedNotDischarged.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count + dtPendingNotDischarged.Select("[fb_CancStatus]='Y'  AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
            ElseIf (chkPending = "Y" And Type = "I") Then
                NonDischargedCount = dtPendingNotDischarged.Select("[fb_CancStatus]='Y'  AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
            ElseIf (chkCompleted = "Y" And Type = "I") Then
                NonDischargedCount = dtCompletedNotDischarged.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count
            End If
            ' Cancelled rows are counted from both lists: those in dtAll with fb_PendStatus 'N',
            ' plus those in dtPending where rights is 'true'. The closed count below follows the
            ' same pattern.
            Count = dtAll.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count + dtPending.Select("[fb_CancStatus]='Y' AND [fb_ClosedStatus]='N'  AND [rights]='true'").Count
            toCnt = toCnt + Count
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     	<div  class='SummaryCount'>" & Count + NonDischargedCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Cancelled Feedbacks </div> ")
            sb.AppendLine("     </div> ")
            NonDischargedTotal = NonDischargedTotal + NonDischargedCount
            NonDischargedCount = 0
            ' Closed feedback uses the same checkbox combinations as the cancelled box, without
            ' the fb_CancStatus condition.
            If (chkCompleted = "Y" And chkPending = "Y" And Type = "I") Then
                NonDischargedCount = dtCompletedNotDischarged.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count + dtPendingNotDischarged.Select("[fb_ClosedStatus]='Y'  AND [rights]='true'").Count
            ElseIf (chkPending = "Y" And Type = "I") Then
                NonDischargedCount = dtPendingNotDischarged.Select("[fb_ClosedStatus]='Y'  AND [rights]='true'").Count
            ElseIf (chkCompleted = "Y" And Type = "I") Then
                NonDischargedCount = dtCompletedNotDischarged.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count
            End If

            ' Closed rows are counted from dtAll when fb_PendStatus is 'N', plus closed rows in
            ' dtPending with rights 'true'.
            Count = dtAll.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count + dtPending.Select("[fb_ClosedStatus]='Y'  AND [rights]='true'").Count
            toCnt = toCnt + Count
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     	<div  class='SummaryCount'>" & Count + NonDischargedCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Closed Feedbacks</div>  ")
            sb.AppendLine("     </div> ")
            NonDischargedTotal = NonDischargedTotal + NonDischargedCount
            ' Only in-patients get the non-discharged box. For out-patients every branch that sets
            ' NonDischargedCount requires Type "I", so NonDischargedTotal stays 0 and the total
            ' equals toCnt.
            If Type = "I" Then
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div  class='SummaryCount' style='background-color:#267397'>" & NonDischargedTotal & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Non-discharged Feedbacks</div>  ")
                sb.AppendLine("     </div> ")
            End If
            ' Count is overwritten with toCnt, the sum of the five main figures, before the total
            ' box is written.
            Count = toCnt
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            ' The total is the sum of every box above it. toCnt holds the main counts and
            ' NonDischargedTotal the non-discharged extras. For example, pending 4+1, verified 3+0,
            ' unverified 2+2, cancelled 1+0 and closed 0+1 give toCnt 10, NonDischargedTotal 4
            ' and a total of 14.
            sb.AppendLine("     	<div class='SummaryCount'>" & Count + NonDischargedTotal & "</div>")
            sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Feedbacks</b></div> ")
            sb.AppendLine("     </div>")
            sb.AppendLine(" </div> ")

            ' The response is written once, after all three parts are built. An exception anywhere
            ' above sends nothing to the response.
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' Failures are logged with the method name, message and request URL, and are not
            ' rethrown, so the caller receives an empty response body.
            Dim objCls As New GenFunction
            objCls.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Turns any cell value into HTML-encoded text for cells and attribute values. For example
    ''' "A&amp;B" becomes "A&amp;amp;B".
    ''' </summary>
    Private Function EncodeField(ByVal value As Object) As String
        ' Nothing and DBNull both become an empty string, so missing columns such as fb_IpNo for
        ' out-patients render as blank cells.
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        ' CStr converts numbers and dates to text before encoding, so non-string columns can pass
        ' through the same path.
        Return HttpUtility.HtmlEncode(CStr(value))
    End Function
#End Region


End Class
