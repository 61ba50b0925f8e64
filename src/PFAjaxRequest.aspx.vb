' Builds HTML fragments for an outpatient dashboard and writes them straight to the response. The
' fragments are drawn from session values, a doctor code, a screen name and a date range. One
' routine loads appointment bookings, visit rows, hospital settings and the user's menu rights
' first. It then branches on the screen name: "Op" renders tables of waiting and consulted visits,
' "App" renders the booking table with arrival and cancel buttons, and "CR" renders tiles for
' consulting rooms. A summary panel of counts for the same screen follows the branch, and all
' markup collects in one StringBuilder that is written only at the end, so any exception leaves
' the response without any of it and is logged instead.
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Web
Imports Cylaza.Mediware.CAS.Core


Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region " Op Dashboard"
    ''' <summary>
    ''' FromDate and ToDate are dd/MM/yyyy strings. An empty or unparsable FromDate becomes today,
    ''' and an empty or unparsable ToDate becomes the start date, so calling with only FromDate
    ''' covers a single day. Ptno and Ptname only narrow the booking query; the visit query does not
    ''' receive them.
    ''' </summary>
    Private Sub OP_GetOp_App_List(ByVal DoCode As String, ByVal Screen As String, ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Ptno As String = "", Optional ByVal Ptname As String = "")
        ' GenFun serves three purposes here: it parses the incoming dates, it formats times and
        ' dates into the markup, and it writes the log entry in the Catch block.
        Dim GenFun As New GenFunction
        Dim sb As New StringBuilder

        Dim BillBll As New OPBillBLL
        Dim dt As New DataTable
        Dim AppTable As New DataTable
        ' DrArray is reused for each filtered and sorted row set in turn: waiting visits,
        ' consulted visits, and uncancelled bookings.
        Dim DrArray() As DataRow
        Dim ar_date As DateTime

        Dim DtVisit As DateTime
        Dim VisitSortOrder As String
        Dim BookingSortOrder As String
        ' i is used only to walk the consulting-room rows on the "CR" screen.
        Dim i As Integer
        Dim Dr As DataRow
        Dim DRVis As DataRow
        Dim DRApp As DataRow
        Dim PtnAge As String
        Dim VisitStat As String
        Dim ConsultTime As DateTime
        Dim Status As String = ""
        ' intcounter has three jobs. It numbers the rows of the current table, it decides whether
        ' the "no rows" message is needed, and after the Select Case it holds each summary count
        ' before that count is written.
        Dim intcounter As Integer = 0
        Dim HosSettBLL As New SettingsBLL
        Dim HosSettings As HospitalSettingsDto
        Dim OPConsultBll As New OpConsultBLL
        Dim CRTable As New DataTable
        Dim PatDocTable As New DataTable
        Try
            Dim objMenuBll As New MenuBLL
            ' The menu rights for the current user, module "OP", are looked up once. Later the
            ' code tests them by CMENU_UNIQUEID to decide whether to render the arrival, cancel
            ' and manage-appointments controls.
            Dim userrights As DataTable = objMenuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "OP", "S", "")
            ' Example: FromDate "" or "abc" gives today. A well-formed dd/MM/yyyy string is kept
            ' whenever ConvertToDate returns True.
            If FromDate = "" Then
                ar_date = DateTime.Today

            Else
                If GenFun.ConvertToDate(FromDate, ar_date, "dd/MM/yyyy") = False Then
                    ar_date = DateTime.Today
                End If
            End If
            ' When ToDate is missing or fails to parse, the end date is copied from the already
            ' resolved start date. Because of this order, ar_date must be settled before this
            ' block runs.
            If ToDate = "" Then
                DtVisit = ar_date
            Else
                If GenFun.ConvertToDate(ToDate, DtVisit, "dd/MM/yyyy") = False Then
                    DtVisit = ar_date
                End If
            End If


            ' The booking rows are filtered by the session hospital code, the doctor, the resolved
            ' date range, and the optional patient number and name. These rows feed only the "App"
            ' table and the "App" summary.
            dt = BillBll.GetAppointmentDetails(Session("HoCode"), DoCode, ar_date, DtVisit, Ptno, Ptname)

            ' The visit rows for the doctor and date range feed the "Op" tables, the "Op" summary,
            ' and the "Visited Patients" count on the "App" summary.
            AppTable = BillBll.GetOutPatientList(DoCode, ar_date, DtVisit, "")

            ' AppointmentMode decides whether the tables show a Token column or an
            ' Appointment/Slot Time column. It also decides which field the rows are sorted by.
            HosSettings = HosSettBLL.GetHospitalSettings()


            ' Screen values other than "Op", "App" and "CR", including "Dashboard", add nothing in
            ' this Select. No summary branch below matches them either, so the response for them
            ' is empty.
            Select Case Screen
                Case "Dashboard"
                Case "Op"

                    Dim ClinicWiseNewOld As String
                    ' This per-hospital flag picks which visit column drives the Type cell:
                    ' VSC_FIRST when it is "N", and VSC_ENT otherwise.
                    ClinicWiseNewOld = BillBll.GetClinicWiseNewOld(Session("HoCode"))

                    sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")


                    sb.AppendLine("   <h1>Waiting Outpatients <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 4px;margin-right: 3px;' title='Maximize'> </h1>")
                    sb.AppendLine("   	<div id='DivOutPatListPending'>")
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tblOpWaiting'>")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")

                    sb.AppendLine("        <th align='center'>Sl#</th>")
                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")
                    sb.AppendLine("        <th>Age/Gender</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>Nationality</th>")
                    sb.AppendLine("    <th>Doctor</th>")
                    ' The Token and Slot header cells must follow the same conditions as the body
                    ' cells written later for each row. If one side changes without the other, the
                    ' columns fall out of line.
                    If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        sb.AppendLine("        <th style='text-align:center;'>Token</th>")
                    End If
                    If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                        sb.AppendLine("        <th>Appointment Time</th>")
                    End If
                    sb.AppendLine("        <th>Arrival Time</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>Status</th>")
                    sb.AppendLine("        <th width='5%'>&nbsp;</th>")
                    sb.AppendLine("        <th>Contacts</th>")
                    sb.AppendLine("        <th>&nbsp;</th>")
                    sb.AppendLine("        <th>&nbsp;</th>")
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")
                    sb.AppendLine("     <tbody>")
                    ' The counter is reset so that numbering for the waiting table starts at 1.
                    intcounter = 0

                    ' Token mode orders the rows by token number, otherwise by visit serial
                    ' number. VisitSortOrder also sorts the consulted list, so it must stay set
                    ' until then.
                    If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        VisitSortOrder = "vsn_token ASC"
                    Else
                        VisitSortOrder = "VSN_SERIALNO ASC"
                    End If

                    ' The waiting list takes statuses A, P, B, S, Q and R, plus completed visits
                    ' ("O") whose reopen status is "R". Because the consulted filter below
                    ' excludes reopen status "R", a reopened completed visit shows here and not
                    ' there.
                    DrArray = AppTable.Select("VSC_STATUS in ('A','P','B','S','Q','R') or (VSC_STATUS='O' and vsc_reopenstatus='R')", VisitSortOrder)
                    For Each Dr In DrArray
                        intcounter += 1
                        ' The visit status is echoed onto the row as data-VsStatus, so the row can
                        ' be told apart by status in the rendered page.
                        sb.AppendLine("<tr style='cursor:default' data-VsStatus='" & HtmlText(Dr("VSC_STATUS")) & "'>")
                        sb.AppendLine("<td>" & intcounter & "</td>")
                        ' Two hidden inputs inside the Patient ID cell carry the row's unique
                        ' visit serial and doctor code.
                        sb.AppendLine("<td style='white-space: nowrap;'>" & HtmlText(Dr("PT_NO")) & "<input type='hidden' runat-'server' id='hidwvscslno' value='" & HtmlText(Dr("VSC_SLNOUNIQ")) & "' /><input type='hidden' runat-'server' id='hidwdocode' value='" & HtmlText(Dr("do_code")) & "' /></td>")
                        sb.AppendLine("<td style='white-space: nowrap;width:20%;' class='PInfoTd' valign='middle'>")
                        ' Rows without a photo file name get the placeholder image. Rows with one
                        ' get a URL built as WebImagePath + "/PatientPhoto/" + the file name.
                        If IsDBNull(Dr("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' data-ptno='" & HtmlText(Dr("PT_NO")) & "' id='imgPatient'/>")
                        Else
                            sb.AppendLine("<img src='" & HosSettings.WebImagePath & "/PatientPhoto/" & HtmlText(Dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' data-ptno='" & HtmlText(Dr("PT_NO")) & "' id='imgPatient'/>")

                        End If

                        ' Dots are stripped from the salutation alias, and ". " is then appended
                        ' before the name. For example, alias "Mr." and name "JOHN SMITH" give
                        ' "Mr. John Smith", because StrConv ProperCase capitalises each word.
                        sb.AppendLine("<span style='font-weight:bold;' class='spnPatientName'>" & HtmlText(Dr("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(StrConv(Dr("PATIENTNAME"), VbStrConv.ProperCase)) & "</span></td>")
                        ' The age text is assembled from year, month and day parts, and each part
                        ' appears only when it is present. For example, year 3, month 0 and day 12
                        ' produce "3Y 12D". This list accepts a year value of 0 (>= 0), so an
                        ' infant shows "0Y"; the consulted list requires > 0.
                        PtnAge = ""
                        If Not IsDBNull(Dr("PTN_YEARAGE")) Then
                            If Dr("PTN_YEARAGE") >= 0 Then
                                PtnAge = "<span style='color:orangered;'>" & Dr("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If Not IsDBNull(Dr("MONTHAGE")) Then
                            If Dr("MONTHAGE") > 0 Then
                                PtnAge = PtnAge & "<span style='color:orangered;'>" & Dr("MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(Dr("DAYAGE")) Then
                            If Dr("DAYAGE") > 0 Then
                                PtnAge = PtnAge & "<span style='color:orangered;'>" & Dr("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        ' A null sex value becomes an empty string, so the cell still shows the "
                        ' / " separator after the age.
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 80px;white-space:  nowrap;'>" & PtnAge & " / " & HtmlText(IIf(IsDBNull(Dr("PTC_SEX")), "", Dr("PTC_SEX"))) & "</td>")

                        ' With the clinic-wise flag "N", VSC_FIRST values "N" and "F" both display
                        ' "New", and any other non-null value displays "Old". Otherwise VSC_ENT
                        ' "N" displays "New" and anything else "Old". A null value in either
                        ' column leaves the cell empty.
                        If ClinicWiseNewOld = "N" Then
                            If Not IsDBNull(Dr("VSC_FIRST")) Then
                                sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 20px;white-space:  nowrap;'>" & IIf(Dr("VSC_FIRST") = "N", "New", IIf(Dr("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        Else
                            If Not IsDBNull(Dr("VSC_ENT")) Then
                                sb.AppendLine("<td style='overflow:  hidden;font-weight:bold;text-overflow: ellipsis;max-width: 20px;white-space:  nowrap;'>" & IIf(Dr("VSC_ENT") = "N", "New", "Old") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        End If
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & HtmlText(Dr("Nationality")) & "</td>")
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'> " & HtmlText(Dr("DOC_NAME")) & "</td>")
                        ' Only one of the Token and Slot cells is written, depending on
                        ' AppointmentMode. This matches the header built earlier. In slot mode a
                        ' missing appointment time still writes an empty cell, which keeps the
                        ' columns aligned.
                        If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            sb.AppendLine("<td style='text-align:center;'>" & HtmlText(Dr("vsn_token")) & "</td>")
                        End If
                        If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                            If Not IsDBNull(Dr("VSD_APPDATETIME")) Then
                                sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'>" & GenFun.GetLocalTime(Dr("VSD_APPDATETIME"), "hh:mm:ss tt") & "</td>")
                            Else
                                sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'></td>")
                            End If
                        End If
                        ' The visit date-time VSD_DATE is shown as the arrival time, converted
                        ' through GetLocalTime into a 12-hour clock with seconds.
                        If Not IsDBNull(Dr("VSD_DATE")) Then
                            sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'>" & GenFun.GetLocalTime(Dr("VSD_DATE"), "hh:mm:ss tt") & "</td>")
                        Else
                            sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 60px;white-space:  nowrap;'></td>")
                        End If
                        ' Status holds the icon badges for the Info cell and is cleared at the
                        ' start of every row.
                        Status = ""
                        ' Insurance takes precedence over a scheme: when INS_SLNO is present, the
                        ' scheme badge is never added. The badges after this one are appended, so
                        ' one row can carry several.
                        If Not IsDBNull(Dr("INS_SLNO")) Then
                            Status = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(Dr("SchemeCode")) Then
                            Status = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                        ' ToString on a DBNull value yields an empty string. A null emergency flag
                        ' therefore counts as "not an emergency" rather than raising an error. A
                        ' "Y" in either column adds the badge.
                        If Dr("EMERGENCY").ToString() = "Y" Or Dr("EMERGENCY_VISIT").ToString() = "Y" Then
                            Status &= "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        ' A booking serial of 0 is treated the same as no booking, so only a
                        ' non-zero Bk_Slno adds the appointment badge.
                        If Not IsDBNull(Dr("Bk_Slno")) Then
                            If Dr("Bk_Slno") <> 0 Then
                                Status = Status & "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;margin-left:1px' />"
                            End If
                        End If
                        ' ADC_APPTYPE "P" marks a phone booking. The ToString call again turns a
                        ' null value into "" so the comparison is safe to make.
                        If Dr("ADC_APPTYPE").ToString() = "P" Then
                            Status &= "<img src='../img/Phone.png' style='width:18px;' title='Phone Booking'/>"
                        End If
                        ' Patient type "VI" and "VV" each map to their own badge. Any other type
                        ' adds nothing.
                        If Not IsDBNull(Dr("pttype")) Then
                            If Dr("pttype") = "VI" Then
                                Status &= "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf Dr("pttype") = "VV" Then
                                Status &= "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If
                        If Not IsDBNull(Dr("Vsc_Followup")) Then
                            If Dr("Vsc_Followup") = "Y" Then
                                Status &= "<img src='../img/followup.png' title='Followup'/>"
                            End If
                        End If
                        '--------- INFECTION ---START
                        If Not IsDBNull(Dr("InfectStatus")) Then
                            ' The patient number is passed through HtmlText once and reused in the
                            ' data-infdisptno attribute of whichever infection badge is written.
                            Dim EncodedPtNo As String = ""
                            If Not IsDBNull(Dr("pt_no")) Then
                                EncodedPtNo = HtmlText(Dr("pt_no"))
                            End If
                            ' "VL" and "CN" render the same image and differ only in the CSS
                            ' classes: "CN" adds Contagious. Any other InfectStatus value adds no
                            ' badge.
                            If Dr("InfectStatus") = "VL" Then
                                Status = Status & "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" & EncodedPtNo & "' src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If Dr("InfectStatus") = "CN" Then
                                Status = Status & "<img id='imgalert ' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" & EncodedPtNo & "' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        '--------- INFECTION ---END
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & Status & "</td>")
                        ' Each status code maps to a legend label. "Q" and "O" both show
                        ' Completed, with a (C) or (R) suffix. An unmapped code leaves the cell
                        ' empty.
                        Select Case Dr("VSC_STATUS")
                            Case "P"
                                sb.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                            Case "R"
                                sb.AppendLine("<td><div class='Reopen RowLegend'>Reopened</div></td>")
                            Case "Q"
                                sb.AppendLine("<td style='width:85px;'><div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div></td>")
                            Case "A"
                                sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consulted</div></td>")
                            Case "B"
                                sb.AppendLine("<td><div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div></td>")
                            Case "O"
                                sb.AppendLine("<td><div class='Completed RowLegend'>Completed</div><div style='width: 86px;' class='VisitReopen'>(R)</div></td>")
                            Case "S"
                                sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;white-space:  nowrap;'><div class='BeingSeen RowLegend'>BeingSeen</div> </td>")
                            Case Else
                                sb.AppendLine("<td></td>")
                        End Select
                        sb.AppendLine("<td style='width:1%;'></td>")
                        ' The mobile number appears both as the cell text and as its title. The
                        ' title lets the full number be read when the ellipsis style truncates the
                        ' text.
                        sb.AppendLine("<td  title='" & HtmlText(Dr("PTC_MOBILE")) & "'  style='overflow:  hidden; text-overflow: ellipsis;cursor:pointer;max-width: 30px;white-space:  nowrap;'>" & HtmlText(Dr("PTC_MOBILE")) & "</td>")
                        ' VisitStat collects the visit number, patient number, doctor code, visit
                        ' date and status as data- attributes for the hidden PLink image. In this
                        ' list, a null visit date or status simply omits that attribute.
                        VisitStat = ""
                        VisitStat = VisitStat & "data-visitno='" & HtmlText(Dr("vsc_slno")) & "' "
                        VisitStat = VisitStat & "data-ptno='" & HtmlText(Dr("PT_NO")) & "' "
                        VisitStat = VisitStat & "data-docode='" & HtmlText(Dr("do_Code")) & "' "
                        If Not IsDBNull(Dr("VSD_DATE")) Then
                            VisitStat = VisitStat & "data-visitdate='" & GenFun.GetDateString(Dr("VSD_DATE"), "dd/MM/yyyy") & "' "
                        End If
                        If Not IsDBNull(Dr("VSC_STATUS")) Then
                            VisitStat = VisitStat & "data-visitstatus='" & HtmlText(Dr("VSC_STATUS")) & "'"
                        End If

                        ' The image is written with display:none, so it is present in the markup
                        ' without being visible when the table first renders.
                        sb.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & VisitStat & " title='View Patient Record' style='display:none'></td>")
                        VisitStat = ""
                        sb.AppendLine("<td></td>")
                        sb.AppendLine("</tr>")
                    Next
                    ' A counter still at 0 after the loop means no waiting rows matched, and a
                    ' single spanning message row replaces the body.
                    If intcounter = 0 Then
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td colspan='15' style='text-align:center'>There is no patient waiting for the consultation !</td>")
                        sb.AppendLine("</tr>")
                    End If
                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")

                    sb.AppendLine("   <h1>Consulted Outpatients<img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 4px;margin-right: 3px;' title='Maximize'></h1>")
                    sb.AppendLine("   	<div id='DivOutPatListCompleted'>")
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpCompleted'>")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")

                    sb.AppendLine("        <th align='center'>Sl#</th>")
                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")
                    sb.AppendLine("        <th>Age/Gender</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>Nationality</th>")
                    sb.AppendLine("    <th>Doctor</th>")
                    If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        sb.AppendLine("        <th style='text-align:center;'>Token</th>")
                    End If
                    If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                        sb.AppendLine("        <th>Appointment Time</th>")
                    End If
                    sb.AppendLine("        <th>Arrival Time</th>")
                    sb.AppendLine("        <th>Consultation Time</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>Status</th>")
                    sb.AppendLine("        <th width='5%'>&nbsp;</th>")
                    sb.AppendLine("        <th>Contacts</th>")
                    sb.AppendLine("        <th>&nbsp;</th>")
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")
                    sb.AppendLine("     <tbody>")
                    intcounter = 0

                    ' Consulted rows are visits in status V, C or O whose reopen status is not
                    ' "R". They use the same VisitSortOrder that was chosen for the waiting list.
                    DrArray = AppTable.Select("VSC_STATUS in ('V','C','O') and vsc_reopenstatus<>'R'", VisitSortOrder)
                    For Each DRVis In DrArray
                        intcounter += 1
                        sb.AppendLine("<tr data-VsStatus='" & HtmlText(DRVis("VSC_STATUS")) & "'>")
                        sb.AppendLine("<td>" & intcounter & "</td>")
                        ' This list carries both VSC_SLNO and VSC_SLNOUNIQ in hidden inputs, plus
                        ' the doctor code. The waiting list carries only the unique serial and the
                        ' doctor code.
                        sb.AppendLine("<td>" & HtmlText(DRVis("PT_NO")) & "  <input type='hidden' runat-'server' id='hidvscslno' value='" & HtmlText(DRVis("VSC_SLNO")) & "' /><input type='hidden' runat-'server' id='hidovscslno' value='" & HtmlText(DRVis("VSC_SLNOUNIQ")) & "' /><input type='hidden' runat-'server' id='hidodocode' value='" & HtmlText(DRVis("do_code")) & "' /> </td>")

                        sb.AppendLine("<td style='font-weight:bold;;width:20%;' class='PInfoTd' valign='middle'>")
                        ' Unlike the waiting list, the photo images here carry no data-ptno
                        ' attribute.
                        If IsDBNull(DRVis("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            sb.AppendLine("<img src='" & HosSettings.WebImagePath & "/PatientPhoto/" & HtmlText(DRVis("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")

                        End If
                        sb.AppendLine("<span style='font-weight:bold;' class='spnPatientName'>" & HtmlText(DRVis("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(StrConv(DRVis("PATIENTNAME"), VbStrConv.ProperCase)) & "</span></td>")
                        PtnAge = ""
                        If Not IsDBNull(DRVis("PTN_YEARAGE")) Then
                            ' Here a year value of 0 is skipped, so an infant shows only months
                            ' and days. For example, 0 years, 5 months and 3 days gives "5M 3D".
                            If DRVis("PTN_YEARAGE") > 0 Then
                                PtnAge = "<span style='color:orangered;'>" & DRVis("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If Not IsDBNull(DRVis("MONTHAGE")) Then
                            If DRVis("MONTHAGE") > 0 Then
                                PtnAge = PtnAge & "<span style='color:orangered;'>" & DRVis("MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(DRVis("DAYAGE")) Then
                            If DRVis("DAYAGE") > 0 Then
                                PtnAge = PtnAge & "<span style='color:orangered;'>" & DRVis("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 80px;white-space:  nowrap;'>" & PtnAge & " / " & HtmlText(IIf(IsDBNull(DRVis("PTC_SEX")), "", DRVis("PTC_SEX"))) & "</td>")

                        If ClinicWiseNewOld = "N" Then
                            If Not IsDBNull(DRVis("VSC_FIRST")) Then
                                sb.AppendLine("<td>" & IIf(DRVis("VSC_FIRST") = "N", "New", IIf(DRVis("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        Else
                            If Not IsDBNull(DRVis("VSC_ENT")) Then
                                sb.AppendLine("<td>" & IIf(DRVis("VSC_ENT") = "N", "New", "Old") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        End If
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & HtmlText(DRVis("Nationality")) & "</td>")
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;max-width: 75px;white-space:  nowrap;'>" & HtmlText(DRVis("DOC_NAME")) & "</td>")
                        If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            sb.AppendLine("<td style='text-align:center;'>" & HtmlText(DRVis("vsn_token")) & "</td>")
                        End If
                        If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                            If Not IsDBNull(DRVis("VSD_APPDATETIME")) Then
                                sb.AppendLine("<td>" & GenFun.GetLocalTime(DRVis("VSD_APPDATETIME"), "hh:mm:ss tt") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        End If
                        If Not IsDBNull(DRVis("VSD_DATE")) Then
                            sb.AppendLine("<td>" & GenFun.GetLocalTime(DRVis("VSD_DATE"), "hh:mm:ss tt") & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        ' The consultation start time is copied into a DateTime before formatting.
                        ' A missing start time leaves a non-breaking space in the cell.
                        If Not IsDBNull(DRVis("ConsultStartTime")) Then
                            ConsultTime = DRVis("ConsultStartTime")
                            sb.AppendLine("<td>" & GenFun.GetLocalTime(ConsultTime, "hh:mm:ss tt") & "</td>")
                        Else
                            sb.AppendLine("<td>&nbsp;</td>")
                        End If
                        Status = ""
                        If Not IsDBNull(DRVis("INS_SLNO")) Then
                            Status = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(DRVis("SchemeCode")) Then
                            Status = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                        If DRVis("EMERGENCY").ToString() = "Y" Or DRVis("EMERGENCY_VISIT").ToString() = "Y" Then
                            Status &= "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        If Not IsDBNull(DRVis("pttype")) Then
                            If DRVis("pttype") = "VI" Then
                                Status &= "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf DRVis("pttype") = "VV" Then
                                Status &= "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If
                        If Not IsDBNull(DRVis("Bk_Slno")) Then
                            If DRVis("Bk_Slno") <> 0 Then
                                Status = Status & "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;;margin-left:1px' />"
                            End If
                        End If
                        If DRVis("ADC_APPTYPE").ToString() = "P" Then
                            Status &= "<img src='../img/Phone.png' style='width:18px;' title='Phone Booking'/>"
                        End If
                        If Not IsDBNull(DRVis("Vsc_Followup")) Then
                            If DRVis("Vsc_Followup") = "Y" Then
                                Status &= "<img src='../img/followup.png' title='Followup'/>"
                            End If
                        End If
                        '--------- INFECTION ---START
                        If Not IsDBNull(DRVis("InfectStatus")) Then
                            Dim EncodedPtNo As String = ""
                            If Not IsDBNull(DRVis("pt_no")) Then
                                EncodedPtNo = HtmlText(DRVis("pt_no"))
                            End If
                            If DRVis("InfectStatus") = "VL" Then
                                Status = Status & "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" & EncodedPtNo & "' src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If DRVis("InfectStatus") = "CN" Then
                                Status = Status & "<img id='imgalert ' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" & EncodedPtNo & "' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        '--------- INFECTION ---END
                        sb.AppendLine("<td>" & Status & "</td>")

                        ' A reopen status of "C" adds a (C) marker under the Consulted or
                        ' Completed legend. Other reopen values add nothing.
                        Dim ReopenStatus As String = ""
                        If DRVis("vsc_reopenstatus") = "C" Then
                            ReopenStatus = "<div class='VisitReopen' style='width: 86px;'>(C)</div>"
                        End If

                        ' "C" and "V" both display Consulted, and "O" displays Completed. The
                        ' filter above admits only these codes, so the Case Else branch is not
                        ' expected to be reached.
                        Select Case DRVis("VSC_STATUS")

                            Case "C", "V"
                                sb.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div>" & ReopenStatus & "</td>")
                            Case "O"
                                sb.AppendLine("<td><div class='Completed RowLegend'>Completed</div>" & ReopenStatus & "</td>")
                            Case Else
                                sb.AppendLine("<td></td>")
                        End Select
                        sb.AppendLine("<td style='width:1%;'></td>")
                        sb.AppendLine("<td style='overflow:  hidden; text-overflow: ellipsis;cursor:pointer;max-width: 30px;white-space:  nowrap;'>" & HtmlText(DRVis("PTC_MOBILE")) & "</td>")
                        VisitStat = ""
                        VisitStat = VisitStat & "data-visitno='" & HtmlText(DRVis("vsc_slno")) & "' "
                        VisitStat = VisitStat & "data-ptno='" & HtmlText(DRVis("PT_NO")) & "' "
                        VisitStat = VisitStat & "data-docode='" & HtmlText(DRVis("do_Code")) & "' "
                        ' Here a missing visit date writes an empty data-visitdate attribute
                        ' rather than omitting it. Page code reading this list therefore always
                        ' finds the attribute.
                        If Not IsDBNull(DRVis("VSD_DATE")) Then
                            VisitStat = VisitStat & "data-visitdate='" & GenFun.GetDateString(DRVis("VSD_DATE"), "dd/MM/yyyy") & "' "
                        Else
                            VisitStat = VisitStat & "data-visitdate='' "
                        End If

                        If Not IsDBNull(DRVis("VSC_STATUS")) Then
                            VisitStat = VisitStat & "data-visitstatus='" & HtmlText(DRVis("VSC_STATUS")) & "'"
                        End If

                        sb.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & VisitStat & " title='View Patient Record' style='display:none'></td>")
                        VisitStat = ""
                        sb.AppendLine("</tr>")
                    Next

                    ' The colspan of 15 spans the widest form of the header, so the message row
                    ' covers the whole table.
                    If intcounter = 0 Then
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td colspan='15' style='text-align:center'>There is no patient consulted yet for the day !</td>")
                        sb.AppendLine("</tr>")
                    End If

                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")
                    sb.AppendLine(" </div>")

                Case "App"


                    sb.AppendLine(" <div id='DivDashBoardApp' class='LGShadow'  >")

                    sb.AppendLine("    <h1>Appointment List</h1>")
                    sb.AppendLine("        <div id='DivAppList'>")
                    ' In Slot mode the second column shows the slot start time. Otherwise it shows
                    ' the token number, and the rows are sorted by the same field.
                    sb.AppendLine("<table id='tblAppnt' width='100%' border='0' cellspacing='0' cellpadding='0' style='line-height:16px !Important' class='CommonTable' id='tblAppointment'>  ")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr> ")
                    sb.AppendLine("        <th align='left'>Sl#</th>  ")
                    If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                        sb.AppendLine("        <th>Slot Time</th> ")
                    Else
                        sb.AppendLine("        <th style='text-align:center;'>Token No</th> ")
                    End If
                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th style='max-width:230px;'>Patient Name</th>  ")
                    sb.AppendLine("        <th>Age/Gender</th>     ")
                    sb.AppendLine("        <th>Type</th>        ")
                    sb.AppendLine("        <th>Nationality</th> ")
                    sb.AppendLine("    <th>Doctor</th>")
                    sb.AppendLine("        <th>Info</th>        ")
                    sb.AppendLine("        <th>Status</th>      ")
                    sb.AppendLine("        <th>Mobile</th>  ")
                    sb.AppendLine("        <th>Resi-Phone</th>  ")
                    sb.AppendLine("        <th>&nbsp;</th>    ")
                    sb.AppendLine("      </tr>                ")
                    sb.AppendLine("     </thead>              ")
                    sb.AppendLine("     <tbody>")
                    ' CellHtml is scratch text reused for three things in each row: the Info
                    ' icons, the status legend, and the data- attributes of the action button.
                    Dim CellHtml As String = ""
                    Dim NotesSlNo As String = ""
                    ' Slot mode sorts bookings by their start time ApBk_AppFrom. Token mode sorts
                    ' them by ApBk_AppToken.
                    BookingSortOrder = ""
                    If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                        BookingSortOrder = "ApBk_AppFrom"
                    Else
                        BookingSortOrder = "ApBk_AppToken"
                    End If
                    ' Cancelled bookings never appear in the table, but the summary below still
                    ' counts them.
                    DrArray = dt.Select("ApBk_AppCancel='N'", BookingSortOrder)
                    For Each DRApp In DrArray

                        ' The counter is not reset here. It is still 0 from its declaration
                        ' because only one Case branch runs per call.
                        intcounter += 1
                        sb.AppendLine("<tr style='cursor:default'>")
                        sb.AppendLine("<td>" & intcounter & "</td>")

                        If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                            If Not IsDBNull(DRApp("ApBk_AppFrom")) Then
                                sb.AppendLine("<td>" & GenFun.GetLocalTime(DRApp("ApBk_AppFrom"), "hh:mm tt") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        Else
                            sb.AppendLine("<td style='text-align:center;'>" & HtmlText(DRApp("ApBk_AppToken")) & "</td>")
                        End If

                        ' A booking without a patient number belongs to someone not yet
                        ' registered, so the ID cell reads "New".
                        If IsDBNull(DRApp("ApBk_PtNo")) Then
                            sb.AppendLine("<td>New</td>")
                        Else
                            sb.AppendLine("<td>" & HtmlText(DRApp("ApBk_PtNo")) & "</td>")
                        End If
                        sb.AppendLine("<td style='font-weight:bold; max-width: 230px;'  class='PInfoTd'>")
                        If IsDBNull(DRApp("PATIENTPHOTO")) Then
                            ' In this table the photo itself carries the PLink class and the
                            ' data-ptno attribute, whereas the visit tables put them on a hidden
                            ' image.
                            sb.AppendLine("<img src='../img/nophoto.png' class='PLink' data-ptno='" & HtmlText(DRApp("ApBk_PtNo")) & "' style='width:20px;height:auto;' id='imgPatient'/>")
                        Else
                            sb.AppendLine("<img src='" & HosSettings.WebImagePath & "/PatientPhoto/" & HtmlText(DRApp("PATIENTPHOTO")) & "' class='PLink' data-ptno='" & HtmlText(DRApp("ApBk_PtNo")) & "' style='width:20px;height:auto;vertical-align: bottom;' id='imgPatient'/>")

                        End If
                        sb.AppendLine("<span class='spnPatientName'>" & HtmlText(DRApp("ApBk_PtName")) & "</span></td>")

                        CellHtml = ""
                        NotesSlNo = ""
                        PtnAge = ""

                        If Not IsDBNull(DRApp("YEARAGE")) Then
                            If DRApp("YEARAGE") > 0 Then
                                PtnAge = "<span style='color:orangered;'>" & DRApp("YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If Not IsDBNull(DRApp("MONTHAGE")) Then
                            If DRApp("MONTHAGE") > 0 Then
                                PtnAge = PtnAge & "<span style='color:orangered;'>" & DRApp("MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(DRApp("DAYAGE")) Then
                            If DRApp("DAYAGE") > 0 Then
                                PtnAge = PtnAge & "<span style='color:orangered;'>" & DRApp("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        ' The slash is added only when there is some age text and a sex value. For
                        ' example, "34Y " with sex "M" becomes "34Y /M", and an empty age gives
                        ' just "M".
                        If PtnAge <> "" And Not IsDBNull(DRApp("sex")) Then
                            PtnAge = PtnAge & "/"
                        End If
                        sb.AppendLine("<td>" & PtnAge & HtmlText(DRApp("sex")) & "</td>")
                        ' The inner IIf turns a null patient number into "". An empty number then
                        ' shows "New", and any other value shows "Revisit".
                        sb.AppendLine("<td>" & IIf(IIf(IsDBNull(DRApp("ApBK_PtNo")), "", DRApp("ApBK_PtNo")) <> "", "Revisit", "New") & "</td>")
                        sb.AppendLine("<td>" & HtmlText(DRApp("Nationality")) & "</td>")
                        sb.AppendLine("<td style='text-overflow: ellipsis;max-width: 150px;'  title='" & HtmlText(DRApp("DOC_NAME")) & "'>" & HtmlText(DRApp("DOC_NAME")) & "</td>")
                        ' A confirmed booking starts the Info cell with the green confirmation
                        ' icon. Because CellHtml is reassigned here, the previous row's icons
                        ' cannot carry over.
                        If DRApp("APBK_APPCONFIRM") = "Y" Then
                            CellHtml = "<img src='../Img/ConfirmGreen.png' title='Confirmed'>"
                        End If
                        NotesSlNo = ""
                        ' The notes icon appears only when remarks exist. The booking serial is
                        ' then placed in data-infdisslno; otherwise that attribute is left empty.
                        If Not IsDBNull(DRApp("ApBk_AppRemarks")) Then
                            NotesSlNo = HtmlText(DRApp("APBK_SLNO"))
                            CellHtml = CellHtml & "<img id='imgNotes' src='../img/view.png' width='14px'>"
                        End If
                        sb.AppendLine("<td><div class='AppointNotes' data-infdisslno='" & NotesSlNo & "'>" & CellHtml & "</div></td>")
                        ' CellHtml is reused. Its Info-cell content was already written above, so
                        ' overwriting it here does not change that cell.
                        If DRApp("APBK_APPARRIVALMARK") = "Y" Then
                            CellHtml = "<div style='min-width: 54px!important' class='Arrived RowLegend'>Arrived</div>"
                        Else
                            CellHtml = "<div class='Reserved RowLegend'>Reserved</div>"
                        End If
                        sb.AppendLine("<td>" & CellHtml & "</td>")
                        sb.AppendLine("<td>" & HtmlText(DRApp("ApBk_PtMobile")) & "</td>")
                        If Not IsDBNull(DRApp("ptc_lophone")) Then
                            sb.AppendLine("<td>" & HtmlText(DRApp("ptc_lophone")) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        ' The last cell holds at most one action button. A booking dated today
                        ' that has not been marked as arrived can get Mark Arrival. Any other
                        ' booking that has a patient number can get Cancel Visit. All other
                        ' bookings get a blank cell.
                        If Not IsDBNull(DRApp("APBK_APPDATE")) Then
                            ' Both dates are rendered as dd/MM/yyyy strings and compared as text,
                            ' so the time of day in APBK_APPDATE does not affect whether the
                            ' booking counts as today.
                            If DRApp("APBK_APPARRIVALMARK") <> "Y" And GenFun.GetDateString(DRApp("APBK_APPDATE"), "dd/MM/yyyy") = GenFun.GetDateString(Date.Today, "dd/MM/yyyy") Then
                                CellHtml = "data-apbkslno='" & HtmlText(DRApp("APBK_SLNO")) & "' "
                                ' data-type "R" marks a booking with a null or blank patient
                                ' number, and "V" marks one with a number. For "R", data-ptno is
                                ' written empty.
                                If IsDBNull(DRApp("ApBk_PtNo")) Or DRApp("ApBk_PtNo").ToString.Trim = "" Then
                                    CellHtml = CellHtml & "data-ptno='' "
                                    CellHtml = CellHtml & "data-type='R' "
                                Else
                                    CellHtml = CellHtml & "data-ptno='" & HtmlText(DRApp("ApBk_PtNo")) & "' "
                                    CellHtml = CellHtml & "data-type='V' "
                                End If
                                CellHtml = CellHtml & "data-docode='" & HtmlText(DRApp("APBK_DOCTORCODE")) & "' "

                                CellHtml = CellHtml & "data-appdate='" & GenFun.GetDateString(DRApp("APBK_APPDATE"), "dd/MM/yyyy") & "' "
                                CellHtml = CellHtml & "data-apptoken='" & HtmlText(DRApp("APBK_APPTOKEN")) & "' "
                                ' data-apptime carries the raw APBK_APPFROM value only in Slot
                                ' mode. In Token mode it is written empty.
                                If HosSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                                    CellHtml = CellHtml & "data-apptime='" & HtmlText(DRApp("APBK_APPFROM")) & "' "
                                Else
                                    CellHtml = CellHtml & "data-apptime='' "
                                End If

                                CellHtml = CellHtml & "data-mhcode='" & HtmlText(DRApp("APBK_APPHOSPITALCODE")) & "' "

                                ' The arrival button is rendered only when the user's rights
                                ' include ALLOW_MARK_ARRIVAL. Without that right, the cell is
                                ' filled with spaces.
                                If userrights.Select("CMENU_UNIQUEID='ALLOW_MARK_ARRIVAL'").Count > 0 Then
                                    sb.AppendLine("<td><img src='../img/Arrived.png' id='btnArrived'  value='Save Visit' " & CellHtml & " class='NewButton' style='display:inline;margin-top: 1px; padding: 2px;' title='Mark Arrival' /></td>")
                                Else
                                    sb.AppendLine("<td>&nbsp;&nbsp;</td>")
                                End If

                            Else
                                If IsDBNull(DRApp("ApBk_PtNo")) Or DRApp("ApBk_PtNo").ToString.Trim = "" Then
                                    sb.AppendLine("<td></td>")
                                Else
                                    CellHtml = "data-apbkslno='" & HtmlText(DRApp("APBK_SLNO")) & "' "
                                    ' Cancel Visit needs the ALLOW_CANCEL_VISIT right and an
                                    ' appointment date no later than today. "And" evaluates both
                                    ' sides, so CDate still runs on the date even when the right
                                    ' is missing.
                                    If userrights.Select("CMENU_UNIQUEID='ALLOW_CANCEL_VISIT'").Count > 0 And CDate(DRApp("APBK_APPDATE")).Date <= Date.Today Then
                                        sb.AppendLine("<td><img src='../img/visitcancel.png'  alt='' id='btnCancel'  value='Cancel Visit' " & CellHtml & " class='NewButton' style='display:inline;margin-top: 1px;' title='Visit Cancel' /></td>")
                                    Else
                                        sb.AppendLine("<td>&nbsp;&nbsp;</td>")
                                    End If
                                End If
                            End If
                        Else
                            sb.AppendLine("<td>&nbsp;</td>")
                        End If

                        sb.AppendLine("</tr>")
                    Next

                    If intcounter = 0 Then
                        sb.AppendLine("<tr style='cursor:default'>")
                        sb.AppendLine("<td colspan='13' style='text-align:center'>No Appointment for the day !</td>")
                        sb.AppendLine("</tr>")
                    End If

                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")
                    ' The Manage Appointments button appears only for users whose rights include
                    ' ALLOW_MANAGE_APPOINTMENT.
                    If userrights.Select("CMENU_UNIQUEID='ALLOW_MANAGE_APPOINTMENT'").Count > 0 Then
                        sb.AppendLine("    <input type='button' id='btnNewApp' value='Manage Appointments' class='NewButton' style='margin-right:15%'/>")
                    End If

                    sb.AppendLine(" </div>")

                Case "CR"
                    ' The room list is read for the session hospital and the session OPD code. It
                    ' drives both the tiles and the "CR" summary counts.
                    CRTable = OPConsultBll.OProoms(Session("HoCode"), Session("OPDcode"))
                    sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
                    sb.AppendLine("   <h1>Consulting Rooms </h1>")
                    sb.AppendLine("   	<div id='DivOutPatListPending'  >")
                    For i = 0 To CRTable.Rows.Count - 1
                        ' Only CRC_ENGAGED "N" renders a Free tile. Any other value renders an
                        ' Engaged tile, which triggers the extra patient and doctor lookups below.
                        If CRTable.Rows(i)("CRC_ENGAGED") = "N" Then
                            sb.AppendLine("<div id='DivRooms' class='Free'>")
                            sb.AppendLine("<div class='RNCSS'>" + HtmlText(CRTable.Rows(i)("CRC_ALIAS")) + "</div>")
                            sb.AppendLine("<input id='roomcodehidden' type='hidden' runat='server' value='" + HtmlText(CRTable.Rows(i)("CRC_CODE")) + "'/>")
                            sb.AppendLine("<input id='roomdeschidden' type='hidden' runat='server' value='" + HtmlText(CRTable.Rows(i)("CRC_DESC")) + "'/>")
                            sb.AppendLine("Free</div>")

                        Else
                            sb.AppendLine("<div id='DivRooms' class='Engaged'>")
                            sb.AppendLine("<div class='RNCSS'>" + HtmlText(CRTable.Rows(i)("CRC_ALIAS")) + "</div>")
                            ' Each engaged room is resolved in three steps: room to patient and
                            ' doctor codes, then patient number to a name, then doctor code to a
                            ' name, taking the first row each time. If any of these tables is
                            ' empty, an exception is raised, and the Catch discards the whole
                            ' fragment.
                            PatDocTable = OPConsultBll.GetPatDocDetails(CRTable.Rows(i)("CRC_CODE"))
                            Dim PatTable As DataTable = OPConsultBll.Pat_details(PatDocTable.Rows(0)("PT_NO").ToString)
                            Dim DrTable As DataTable = OPConsultBll.doc_details(PatDocTable.Rows(0)("DO_CODE").ToString)
                            sb.AppendLine("<span class='SpDr'>Dr. " + HtmlText(DrTable.Rows(0)("DOC_NAME").ToString) + "</span><br/>")
                            sb.AppendLine("<span class='SpPatient' title='" + HtmlText(PatTable.Rows(0)("SAC_DESC").ToString()) + "." + HtmlText(PatTable.Rows(0)("PTC_PTNAME").ToString()) + "'>" + HtmlText(PatTable.Rows(0)("SAC_DESC").ToString()) + "." + HtmlText(PatTable.Rows(0)("PTC_PTNAME").ToString()) + "</span>")
                            sb.AppendLine("<input id='roomcodehidden' type='hidden' runat='server' value='" + HtmlText(CRTable.Rows(i)("CRC_CODE")) + "'/>")
                            sb.AppendLine("<input id='vschidden' type='hidden' runat='server' value='" + HtmlText(PatDocTable.Rows(0)("VSC_SLNO")) + "'/>")
                            sb.AppendLine("<input id='roomdeschidden' type='hidden' runat='server' value='" + HtmlText(CRTable.Rows(i)("CRC_DESC")) + "'/><br/>")
                            sb.AppendLine("<img id='releasebtn' title='Release Room' type='button' runat='server' src='../img/Refresh.png' />")
                            sb.AppendLine("</div>")
                        End If
                    Next

                    sb.AppendLine("    </div>")
                    sb.AppendLine(" </div>")
            End Select


            ' The counter is cleared before the summary panels reuse it for their counts.
            intcounter = 0

            ' The summary panel matches the screen rendered above. Screens without a branch here
            ' get no summary.
            If Screen = "CR" Then
                sb.AppendLine("         <div id='DivRightSummary' style='top:103px;' class='LGShadow'>                  ")
                sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                sb.AppendLine("      <!-- Summary Values and Notes -->                               ")
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                ' Engaged counts rows whose flag is exactly "Y", and Free counts rows whose flag
                ' is exactly "N". A room with any other flag is included only in Total, even
                ' though it was drawn as an Engaged tile.
                intcounter = CRTable.Select("[CRC_ENGAGED]='Y'").Count
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Engaged Rooms</div>          ")
                sb.AppendLine("     </div>")
                intcounter = CRTable.Select("[CRC_ENGAGED]='N'").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Free Rooms</div>        ")
                sb.AppendLine("     </div>")
                intcounter = CRTable.Rows.Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total </b></div>  ")
                sb.AppendLine("     </div>")

                sb.AppendLine(" </div> ")
            ElseIf Screen = "App" Then
                sb.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
                sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                sb.AppendLine("      <!-- Summary Values and Notes -->                               ")
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                ' The day's count includes only uncancelled bookings. Confirmed bookings must be
                ' both confirmed and uncancelled, while Cancelled bookings are counted separately.
                intcounter = dt.Select("[ApBk_AppCancel]='N'").Count
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Appointments for the day</div>          ")
                sb.AppendLine("     </div>")
                intcounter = dt.Select("[ApBk_AppConfirm]='Y' and [ApBk_AppCancel]='N'").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Confirmed Appointments</div>        ")
                sb.AppendLine("     </div>")
                intcounter = dt.Select("[ApBk_AppCancel]='Y'").Count
                sb.AppendLine("      <div class='SummaryMain'>                                       ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div> ")
                sb.AppendLine("         <div class='SummaryNote'>Cancelled Appointments</div>        ")
                sb.AppendLine("     </div>  ")
                ' Visited Patients comes from the visit rows rather than the bookings, counting
                ' statuses S, C and O.
                intcounter = AppTable.Select("VSC_STATUS in ('S','C','O')").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Visited Patients</div>              ")
                sb.AppendLine("     </div>")
                intcounter = dt.Select("[ApBk_AppStandBy]='Y'").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Stand By Appointments</div>           ")
                sb.AppendLine("     </div> ")
                ' New Patients counts bookings without a patient number, whether or not they were
                ' cancelled.
                intcounter = dt.Select("APBK_PTNO is null").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div> ")
                sb.AppendLine("         <div class='SummaryNote'>New Patients</div>                  ")
                sb.AppendLine("     </div>")
                ' Select() with no filter returns every booking row, so Total Appointments
                ' includes cancelled ones. For example, 10 bookings with 2 cancelled show 8 for
                ' the day and 10 in total.
                intcounter = dt.Select().Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Appointments</b></div>  ")
                sb.AppendLine("     </div>")
                sb.AppendLine(" </div> ")
            ElseIf Screen = "Op" Then
                sb.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
                sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                sb.AppendLine("      <!-- Summary Values and Notes -->                               ")
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                ' These counts use their own status filters, not the table filters above. Pending
                ' counts V, A and P, and Consulted counts C and O, so the figures need not match
                ' the number of rows listed in each table.
                intcounter = AppTable.Select("VSC_STATUS in ('V','A','P')").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Pending Outpatients</div>           ")
                sb.AppendLine("     </div> ")
                intcounter = AppTable.Select("VSC_STATUS in ('C','O')").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Consulted Outpatients</div>           ")
                sb.AppendLine("     </div> ")
                intcounter = AppTable.Select("[VSC_STATUS]='S'").Count
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Being Seen</div>          ")
                sb.AppendLine("     </div>")
                intcounter = AppTable.Select("[VSC_STATUS]='O'").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'>Completed Outpatients</div>        ")
                sb.AppendLine("     </div>")
                ' New Patients counts visit rows whose VSC_FIRST is anything other than "R".
                intcounter = AppTable.Select("VSC_FIRST not in ('R')").Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div> ")
                sb.AppendLine("         <div class='SummaryNote'>New Patients</div>                  ")
                sb.AppendLine("     </div>")
                ' Total Outpatients counts every visit row returned for the range, whatever its
                ' status.
                intcounter = AppTable.Select().Count
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount'>" & intcounter & "</div>")
                sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Outpatients</b></div>  ")
                sb.AppendLine("     </div>")
                sb.AppendLine(" </div> ")
            End If


            ' The fragment is written in a single call only after every branch has succeeded, so a
            ' partial table is never sent.
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' Failures are logged with the method name, the exception message and the raw request
            ' URL, and no error text is written to the response.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region
End Class
