' Builds an HTML fragment with a patient list for feedback entry and a feedback summary, and
' writes it straight to the response for an AJAX request. FB_GetPatientsList parses the requested
' date and loads hospital settings. It then picks a list by Type: in-patients staying on that
' date, out-patients visiting that day, or in-patients whose discharge was requested that day.
' Each list comes from PatientFeedBackBLL with an SQL condition fragment that limits rows to rooms
' or OPD types that the session user's linked employees hold rights to. Two GetFeedBackList calls
' then feed the summary counts. All markup goes out in one Response.Write, so a failure before
' that point writes nothing and is only logged.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page

#Region "Patient Feed back"

    ''' <summary>
    ''' Takes FromDate as a dd/MM/yyyy string, Type as "I", "O" or "D", and OPD and Dept as codes or
    ''' the "..Select.." placeholder meaning no filter. OPD and Dept are read only when Type is "O".
    ''' Any other Type matches no case, so no list is built, but the summary is still emitted.
    ''' </summary>
    Private Sub FB_GetPatientsList(ByVal FromDate As String, ByVal Type As String, ByVal OPD As String, ByVal Dept As String)
        Dim objFeed As New PatientFeedBackBLL
        ' Dt receives the out-patient visits, and Dt2 receives the in-patient rows for both the
        ' "I" and "D" cases.
        Dim Dt As New DataTable
        Dim Dt2 As New DataTable
        Dim htmlstr As New Text.StringBuilder
        Dim GenFun As New GenFunction
        Dim HospSet As HospitalSettingsDto
        Dim SetBLL As SettingsBLL
        Dim AdmitDate, consultedDate As Date
        Dim Custpath As String = ""
        Dim SlNo As Integer = 0
        SetBLL = New SettingsBLL
        HospSet = New HospitalSettingsDto

        Try
            ' An empty FromDate falls back to today, so the lists and the summary always run
            ' against a concrete day.
            If FromDate = "" Then
                AdmitDate = Date.Today
            Else
                ' ConvertToDate is given the dd/MM/yyyy pattern. When it returns False the day
                ' falls back to today, so a malformed date does not abort the request.
                If GenFun.ConvertToDate(FromDate, AdmitDate, "dd/MM/yyyy") = False Then
                    AdmitDate = Date.Today
                End If
            End If

            ' consultedDate is parsed from the same FromDate with the same pattern and the same
            ' fallback, so it always ends up equal to AdmitDate. Both are still passed separately
            ' to GetFeedBackList.
            If FromDate = "" Then
                consultedDate = Date.Today
            Else
                If GenFun.ConvertToDate(FromDate, consultedDate, "dd/MM/yyyy") = False Then
                    consultedDate = Date.Today
                End If
            End If
            ' The default HospitalSettingsDto is replaced here. Its AppointmentMode decides
            ' whether the Token column appears, and its WebImagePath is the base of every patient
            ' photo URL.
            HospSet = SetBLL.GetHospitalSettings
            Select Case Type
                Case "I"

                    ' The condition keeps in-patients whose stay covers the chosen day: from the
                    ' admission date truncated to the day, up to discharge. NVL substitutes
                    ' SYSDATE, so patients not yet discharged still match. Rows are also limited
                    ' to beds listed in PFROOMRIGHTS for employees linked to the session user. The
                    ' date is formatted with InvariantCulture to match the TO_DATE mask, and each
                    ' single quote in the user code is doubled, so AB'C becomes AB''C inside the
                    ' literal.
                    Dt2 = objFeed.GetInPatientListFrontDesk(AdmitDate, "AND TO_DATE ('" & AdmitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy') BETWEEN TRUNC(IPADMISS.IPD_DATE)   AND   NVL(IPADMISS.IPD_DISC,SYSDATE)   AND  BED.BD_CODE in(SELECT BD_CODE FROM PFROOMRIGHTS WHERE EM_CODE in (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "' ) )")
                    htmlstr.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
                    ' Inside Case "I" only the In Patient heading can be produced. The out-patient
                    ' case repeats the same test and can only produce the Out Patient heading.
                    If Type = "O" Then
                        htmlstr.AppendLine("   <h1> <span class='SelList'>Out Patient</span>  </h1>")
                    ElseIf Type = "I" Then
                        htmlstr.AppendLine("   <h1> <span class='SelList'>In Patient</span>  </h1>")
                    End If

                    htmlstr.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
                    ' The in-patient and out-patient tables share the ids DivDashBoardIP,
                    ' DivInPatListPending and tblIpList. Only one of them is produced per call
                    ' because Select Case runs one branch.
                    htmlstr.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
                    htmlstr.AppendLine("    <thead>")
                    htmlstr.AppendLine("      <tr>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th align='center'>Sl#</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>Patient ID</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>Patient Name</th>")
                    htmlstr.AppendLine("        <th>Age/Gender</th>")
                    htmlstr.AppendLine("        <th>Doctor</th>")
                    htmlstr.AppendLine("        <th>IP No</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>BedNo</th>")
                    htmlstr.AppendLine("        <th>Room Type</th>")
                    htmlstr.AppendLine("        <th>Admitted Date</th>")
                    htmlstr.AppendLine("        <th>Discharge Date</th>")
                    htmlstr.AppendLine("        <th>Enter Feedback</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("      </tr>")
                    htmlstr.AppendLine("     </thead>")
                    htmlstr.AppendLine("     <tbody >")
                    SlNo = 0
                    ' Select() with no filter returns every row. SlNo numbers the rows from 1 and
                    ' doubles as the empty-list test after the loop.
                    For Each Roww As DataRow In Dt2.Select()
                        SlNo = SlNo + 1
                        htmlstr.AppendLine("<tr>")

                        htmlstr.AppendLine("<td>  <input id='chkTick' class='chk chkList'  !important;' type='checkbox' /></td>")
                        htmlstr.AppendLine("<td>" & SlNo & "</td>")
                        htmlstr.AppendLine("<td></td>")
                        ' The cells with ids pt_No, ip_No and admit_Date hold the row's keys as
                        ' text, and these ids repeat on every row.
                        htmlstr.AppendLine("<td id='pt_No'>" & HtmlText(Roww("pt_no")) & "</td>")
                        htmlstr.AppendLine("<td></td>")
                        htmlstr.AppendLine("<td></td>")
                        ' A null photo shows the placeholder image. Otherwise the URL is
                        ' WebImagePath, then /PatientPhoto/, then the stored file name, passed to
                        ' HtmlText as one string. The photo cell is left open so the name follows
                        ' in the same cell.
                        If IsDBNull(Roww("PatientPhoto")) Then
                            htmlstr.AppendLine("<td><img src='../img/nophoto.png' class='PInfoTd' style='width:20px;' id='imgPatient'/>")
                        Else
                            htmlstr.AppendLine("<td><img src='" & HtmlText(HospSet.WebImagePath & "/PatientPhoto/" & Roww("PatientPhoto")) & "' class='PInfoTd' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        ' The count column is compared as the text "0". Any other value appears as
                        ' a badge span after the name, so a count of 2 adds a span showing 2.
                        If Roww("count") = "0" Then
                            htmlstr.AppendLine(HtmlText(Roww("PatientName")) & "</td>")
                        Else
                            htmlstr.AppendLine(HtmlText(Roww("PatientName")) & "&nbsp;<span class='UserName' style='border-radius:10px 10px 10px 10px;vertical-align: super;padding-right: 10px;margin-left:10px'>" & HtmlText(Roww("count")) & "</span></td>")

                        End If
                        ' Age is built from year, month and day parts. Each part is added only
                        ' when it is non-null and above zero, so 3 years, 0 months and 12 days
                        ' gives 3Y 12D, with the numbers in orange spans. When all parts are zero
                        ' or null, the cell shows only the slash and the gender.
                        Dim Age As String = ""
                        If Not IsDBNull(Roww("PTN_YEARAGE")) Then
                            If Roww("PTN_YEARAGE") > 0 Then
                                Age = "<span style='color:orangered;'>" & Roww("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If Not IsDBNull(Roww("PTN_MONTHAGE")) Then
                            If Roww("PTN_MONTHAGE") > 0 Then
                                Age = Age & "<span style='color:orangered;'>" & Roww("PTN_MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                        If Not IsDBNull(Roww("PTN_DAYAGE")) Then
                            If Roww("PTN_DAYAGE") > 0 Then
                                Age = Age & "<span style='color:orangered;'>" & Roww("PTN_DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        ' GetGender receives the raw PTC_SEX value, and the age spans are inserted
                        ' as markup without going through HtmlText.
                        htmlstr.AppendLine("<td>" & Age & " / " & GetGender(Roww("PTC_SEX")) & "</td>")
                        ' A null DoctorName gives an empty cell instead of a bare "Dr." prefix.
                        If Not IsDBNull(Roww("DoctorName")) Then
                            htmlstr.AppendLine("<td >Dr. " & HtmlText(Roww("DoctorName")) & "</td>")
                        Else
                            htmlstr.AppendLine("<td ></td>")
                        End If
                        htmlstr.AppendLine("<td id='ip_No'>" & HtmlText(Roww("IP_NO")) & "</td>")
                        htmlstr.AppendLine("<td></td>")
                        htmlstr.AppendLine("<td>" & HtmlText(Roww("BedNo")) & "</td>")
                        htmlstr.AppendLine("<td>" & HtmlText(Roww("RoomType")) & "</td>")
                        htmlstr.AppendLine("<td id='admit_Date'>" & HtmlText(Roww("AdmitDate")) & "</td>")
                        htmlstr.AppendLine("<td title='Discharged Date'>" & HtmlText(Roww("DiscDate")) & "</td>")
                        ' Custpath collects data- attributes for the hidden cancel image at the
                        ' end of the row: patient number, IP number and admission date. The visit
                        ' serial and doctor code are left empty for in-patient rows, while
                        ' out-patient rows fill those two and leave data-ipno empty.
                        Custpath = ""

                        Custpath = Custpath & "data-ptno='" & HtmlText(Roww("pt_no")) & "' "
                        Custpath = Custpath & "data-ipno='" & HtmlText(Roww("IP_NO")) & "' "
                        Custpath = Custpath & "data-adDate='" & HtmlText(Roww("AdmitDate")) & "' "
                        Custpath = Custpath & "data-vscSlNo='" & "" & "' "
                        Custpath = Custpath & "data-doCode='" & "" & "' "

                        ' The Feedback Entry button carries no row data itself. The row's keys sit
                        ' in the id'd cells and on the image's data- attributes in the next cell.
                        htmlstr.AppendLine("<td ><input type='button' style='font-weight: normal;left: 0px; '  class='Attach NewButton'   id='Attach' value='Feedback Entry' /></td>")
                        htmlstr.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & Custpath & " title='Cancel Patient Feedback'></td>")
                        Custpath = ""
                        htmlstr.AppendLine("</tr>")

                    Next
                    ' If SlNo is still zero, the loop saw no rows, so a single centred message row
                    ' replaces the data rows.
                    If SlNo = 0 Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td colspan='19' style='text-align:center'>No In Patients !</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    htmlstr.AppendLine("        </tbody></table>")
                    htmlstr.AppendLine("    </div>")
                    htmlstr.AppendLine(" </div>")
                Case "O"
                    ' Four query variants cover the OPD and Dept choices. With both chosen, the
                    ' OPD code and department filters are both added; with only one chosen, only
                    ' that filter is added; with neither chosen, only the date and rights
                    ' conditions remain. For example, an OPD code with Dept left as "..Select.."
                    ' takes the second branch. Every variant keeps visits on the chosen day whose
                    ' OPD type appears in PFOPDTYPERIGHTS for the user's linked employees.
                    ' Department is matched through the doctor's SP_CODE against
                    ' SPECIALITY.DP_CODE.
                    If OPD <> "..Select.." And Dept <> "..Select.." Then
                        Dt = objFeed.GetOutPatientList(AdmitDate, " AND TRUNC(visitdetl.vsd_date) = to_date('" & AdmitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE OPDC_CODE='" & Replace(OPD, "'", "''") & "' AND OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'    )))   AND DOCTOR.SP_CODE in (SELECT SP_CODE from speciality where SPECIALITY.DP_CODE ='" & Replace(Dept, "'", "''") & "')")
                    ElseIf OPD <> "..Select.." Then
                        Dt = objFeed.GetOutPatientList(AdmitDate, " AND TRUNC(visitdetl.vsd_date) = to_date('" & AdmitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE OPDC_CODE='" & Replace(OPD, "'", "''") & "' AND OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'    )))   ")
                    ElseIf Dept <> "..Select.." Then
                        Dt = objFeed.GetOutPatientList(AdmitDate, " AND TRUNC(visitdetl.vsd_date) = to_date('" & AdmitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE  OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'    )))   AND DOCTOR.SP_CODE in (SELECT SP_CODE from speciality where SPECIALITY.DP_CODE ='" & Replace(Dept, "'", "''") & "')")
                    Else
                        Dt = objFeed.GetOutPatientList(AdmitDate, " AND TRUNC(visitdetl.vsd_date) = to_date('" & AdmitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "','dd/mm/yyyy') AND PATIENT.PT_CODE in (SELECT PTC_CODE FROM OPDMASTER WHERE OPDC_CODE IN (SELECT OPDC_CODE FROM PFOPDTYPERIGHTS WHERE EM_CODE IN (SELECT EM_CODE FROM USEREMPLINK WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'    )))")
                    End If
                    htmlstr.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
                    If Type = "O" Then
                        htmlstr.AppendLine("   <h1> <span class='SelList'>Out Patient</span>  </h1>")
                    ElseIf Type = "I" Then
                        htmlstr.AppendLine("   <h1> <span class='SelList'>In Patient</span>  </h1>")
                    End If

                    htmlstr.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
                    htmlstr.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
                    htmlstr.AppendLine("    <thead>")
                    htmlstr.AppendLine("      <tr>")
                    htmlstr.AppendLine("        <th align='center'></th>  ")
                    htmlstr.AppendLine("        <th align='center'>Sl#</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>    ")
                    htmlstr.AppendLine("        <th>Patient ID</th>")
                    htmlstr.AppendLine("        <th>Patient Name</th>")
                    htmlstr.AppendLine("        <th>Age/Gender</th>")
                    htmlstr.AppendLine("        <th>Doctor</th>")
                    htmlstr.AppendLine("        <th>Department</th>")
                    htmlstr.AppendLine("        <th>Type</th>")
                    ' The Token header is added only in token appointment mode. Each row adds its
                    ' token cell under the same test, which keeps header and cells aligned.
                    If HospSet.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        htmlstr.AppendLine("        <th>Token</th>")
                    End If
                    htmlstr.AppendLine("        <th>Consulting date</th>")
                    htmlstr.AppendLine("        <th>Status</th>")
                    htmlstr.AppendLine("        <th>Enter Feedback</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("      </tr>")
                    htmlstr.AppendLine("     </thead>")
                    htmlstr.AppendLine("     <tbody>")
                    SlNo = 0
                    ' Only visits with status V, A, P or C are listed. Other statuses are dropped
                    ' before numbering, so SlNo counts only the rows shown.
                    For Each Row As DataRow In Dt.Select("VSC_STATUS in ('V','A','P','C')")
                        SlNo = SlNo + 1
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td>  <input id='chkTick' class='chk chkList'  type='checkbox' /></td>")
                        htmlstr.AppendLine("<td>" & SlNo & "</td>")
                        htmlstr.AppendLine("<td>&nbsp;</td>")

                        htmlstr.AppendLine("<td>" & HtmlText(Row("PT_NO")) & "</td>")
                        htmlstr.AppendLine("<td style='font-weight:bold;vertical-align:middle;'  valign='middle'>")
                        ' The photo and the name share one bold cell opened just above, and the
                        ' cell is closed after the name or count badge.
                        If IsDBNull(Row("PATIENTPHOTO")) Then
                            htmlstr.AppendLine("<img src='../img/nophoto.png' style='width:20px;' class='PInfoTd' id='imgPatient'/>")
                        Else
                            htmlstr.AppendLine("<img class='PInfoTd' src='" & HtmlText(HospSet.WebImagePath & "/PatientPhoto/" & Row("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")

                        End If

                        ' The sac_alias value has every dot removed and then ". " appended, so
                        ' both AB. and AB print as AB. before the name.
                        htmlstr.AppendLine(HtmlText(Row("sac_alias").ToString().Replace(".", "")) & ". ")
                        If Row("count") = "0" Then
                            htmlstr.AppendLine(HtmlText(Row("PatientName")) & "</td>")
                        Else
                            htmlstr.AppendLine(HtmlText(Row("PatientName")) & "&nbsp;<span class='UserName' style='border-radius:10px 10px 10px 10px;vertical-align: super;padding-right: 10px;margin-left:10px'>" & HtmlText(Row("count")) & "</span></td>")

                        End If

                        ' Out-patient rows read month and day age from MONTHAGE and DAYAGE, not
                        ' the PTN_ prefixed names used for in-patients, while the year still comes
                        ' from PTN_YEARAGE. The composition rule is the same as above.
                        Dim Age As String = ""
                        If Not IsDBNull(Row("PTN_YEARAGE")) Then
                            If Row("PTN_YEARAGE") > 0 Then
                                Age = "<span style='color:orangered;'>" & Row("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(Row("MONTHAGE")) Then
                            If Row("MONTHAGE") > 0 Then
                                Age = Age & "<span style='color:orangered;'>" & Row("MONTHAGE") & "</span>" & "M "
                            End If
                        End If

                        If Not IsDBNull(Row("DAYAGE")) Then
                            If Row("DAYAGE") > 0 Then
                                Age = Age & "<span style='color:orangered;'>" & Row("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        htmlstr.AppendLine("<td>" & Age & " / " & GetGender(Row("PTC_SEX")) & "</td>")

                        If Not IsDBNull(Row("DoctorName")) Then
                            htmlstr.AppendLine("<td >Dr. " & HtmlText(Row("DoctorName")) & "</td>")
                        Else
                            htmlstr.AppendLine("<td ></td>")
                        End If
                        ' A null Department gives an empty cell, keeping the column count steady.
                        If Not IsDBNull(Row("Department")) Then
                            htmlstr.AppendLine("<td>" & HtmlText(Row("Department")) & "</td>")
                        Else
                            htmlstr.AppendLine("<td></td>")
                        End If
                        ' A VSC_FIRST of R shows Old, and any other non-null value shows New. IIf
                        ' evaluates both arms, which costs nothing here because both are
                        ' constants.
                        If Not IsDBNull(Row("VSC_FIRST")) Then
                            htmlstr.AppendLine("<td>" & IIf(Row("VSC_FIRST") = "R", "Old", "New") & "</td>")
                        Else
                            htmlstr.AppendLine("<td></td>")
                        End If
                        If HospSet.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            htmlstr.AppendLine("<td>" & HtmlText(Row("vsn_token")) & "</td>")
                        End If
                        ' A null visit date leaves the cell empty. Otherwise the date text is
                        ' shown in the cell with id Cons.
                        If Not IsDBNull(Row("VSD_DATE")) Then
                            htmlstr.AppendLine("<td id='Cons'>" & HtmlText(Row("VSD_DATE")) & "</td>")
                        Else
                            htmlstr.AppendLine("<td></td>")
                        End If
                        ' Statuses V and P both show as Arrived, A as Pre-Consult and C as
                        ' Consulted. Each uses RowLegend plus a state class for its legend.
                        Select Case Row("VSC_STATUS")
                            Case "V", "P"
                                htmlstr.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                            Case "A"
                                htmlstr.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consult</div></td>")
                            Case "C"
                                htmlstr.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div></td>")
                            Case Else
                                htmlstr.AppendLine("<td></td>")
                        End Select
                        Dim ResDate As String = ""
                        Dim FindDate As String() = Row("VSD_DATE").Split("-")
                        If FindDate.Length > 0 Then
                            For i = 0 To FindDate.Length - 1
                                If ResDate = "" Then
                                    ResDate = FindDate(i)
                                Else
                                    ResDate = ResDate & "," & FindDate(i).Trim
                                End If

                            Next
                        End If
                        Custpath = Row("PT_NO") & ",00," & ResDate
                        htmlstr.AppendLine("<td style='text-align:left'><input type='button' style='font-weight: normal;left: 0px; '  class='Attach NewButton'   id='Attach' value='Feedback Entry' /></td>")
                        Custpath = ""
                        ' Out-patient rows leave data-ipno empty and fill data-vscSlNo and
                        ' data-doCode from the visit, the reverse of the in-patient rows.
                        Custpath = Custpath & "data-ipno='' "
                        Custpath = Custpath & "data-ptno='" & HtmlText(Row("PT_NO")) & "' "
                        Custpath = Custpath & "data-adDate='" & HtmlText(Row("VSD_DATE")) & "' "
                        Custpath = Custpath & "data-vscSlNo='" & HtmlText(Row("vsc_slno")) & "' "
                        Custpath = Custpath & "data-doCode='" & HtmlText(Row("do_Code")) & "' "
                        htmlstr.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & Custpath & " title='Cancel Patient Feedback'></td>")
                        htmlstr.AppendLine("</tr>")


                    Next
                    If SlNo = 0 Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td colspan='14' style='text-align:center'>There is no patient waiting for the consultation !</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    htmlstr.AppendLine("        </tbody></table>")
                    htmlstr.AppendLine("    </div>")
                    htmlstr.AppendLine(" </div>")
                Case "D"
                    ' The discharge-request list keeps admissions flagged IPC_DICREQSTATUS = 'Y'
                    ' that have a DISREQUESTDETL entry whose request date, truncated to the day,
                    ' equals the chosen day. The condition passed here holds no room-rights test,
                    ' unlike the "I" case.
                    Dt2 = objFeed.GetInPatientListFrontDesk(AdmitDate, "AND  IPADMISS.IPC_DICREQSTATUS ='Y' AND IPADMISS.IP_NO in (SELECT IP_NO FROM DISREQUESTDETL WHERE TRUNC(DISREQUESTDETL.REQ_DATE) =TO_DATE ('" & AdmitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy')) ")
                    ' This list uses its own ids, DivDashBoardOP and tblPatientList, a fixed
                    ' height and a leading $ header column. Its checkbox lacks the chkList class,
                    ' and it has no feedback button.
                    htmlstr.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    htmlstr.AppendLine("   <h1>Discharge Requested In Patients List</h1>")
                    htmlstr.AppendLine("   	<div id='DivOutPatListPending' style='height:362px'>")
                    htmlstr.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblPatientList' >")
                    htmlstr.AppendLine("    <thead>")
                    htmlstr.AppendLine("      <tr>")
                    htmlstr.AppendLine("        <th>$</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th align='center'>Sl#</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>Patient ID</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>Patient Name</th>")
                    htmlstr.AppendLine("        <th>Age/Gender</th>")
                    htmlstr.AppendLine("        <th>IP No</th>")
                    htmlstr.AppendLine("        <th>&nbsp;</th>")
                    htmlstr.AppendLine("        <th>BedNo</th>")
                    htmlstr.AppendLine("        <th>Room Type</th>")
                    htmlstr.AppendLine("        <th>Admitted Date</th>")
                    htmlstr.AppendLine("        <th width='5%'>&nbsp;</th>")
                    htmlstr.AppendLine("      </tr>")
                    htmlstr.AppendLine("     </thead>")
                    htmlstr.AppendLine("     <tbody >")
                    SlNo = 0
                    For Each Roww As DataRow In Dt2.Select()
                        SlNo = SlNo + 1
                        htmlstr.AppendLine("<tr>")

                        htmlstr.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        htmlstr.AppendLine("<td></td>")
                        htmlstr.AppendLine("<td>" & SlNo & "</td>")
                        htmlstr.AppendLine("<td></td>")
                        htmlstr.AppendLine("<td>" & HtmlText(Roww("pt_no")) & "</td>")
                        htmlstr.AppendLine("<td></td>")
                        htmlstr.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")
                        If IsDBNull(Roww("PatientPhoto")) Then
                            htmlstr.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            htmlstr.AppendLine("<td><img src='" & HtmlText(HospSet.WebImagePath & "/PatientPhoto/" & Roww("PatientPhoto")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")

                        End If
                        ' Discharge-request rows show the name without the count badge used in the
                        ' other two lists.
                        htmlstr.AppendLine(HtmlText(Roww("PatientName")) & "</td>")

                        Dim Age As String = ""
                        If Not IsDBNull(Roww("PTN_YEARAGE")) Then
                            If Roww("PTN_YEARAGE") > 0 Then
                                Age = "<span style='color:orangered;'>" & Roww("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If

                        If Not IsDBNull(Roww("PTN_MONTHAGE")) Then
                            If Roww("PTN_MONTHAGE") > 0 Then
                                Age = Age & "<span style='color:orangered;'>" & Roww("PTN_MONTHAGE") & "</span>" & "M "
                            End If
                        End If

                        If Not IsDBNull(Roww("PTN_DAYAGE")) Then
                            If Roww("PTN_DAYAGE") > 0 Then
                                Age = Age & "<span style='color:orangered;'>" & Roww("PTN_DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        htmlstr.AppendLine("<td>" & Age & " / " & GetGender(Roww("PTC_SEX")) & "</td>")
                        htmlstr.AppendLine("<td>" & HtmlText(Roww("IP_NO")) & "</td>")
                        htmlstr.AppendLine("<td></td>")
                        htmlstr.AppendLine("<td>" & HtmlText(Roww("BedNo")) & "</td>")
                        htmlstr.AppendLine("<td>" & HtmlText(Roww("RoomType")) & "</td>")
                        htmlstr.AppendLine("<td>" & HtmlText(Roww("AdmitDate")) & "</td>")
                        Custpath = ""

                        htmlstr.AppendLine("<td></td>")
                        Custpath = Custpath & "data-ptno='" & Roww("PT_NO") & "' "

                        Custpath = ""

                        htmlstr.AppendLine("</tr>")

                    Next
                    If SlNo = 0 Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td colspan='16' style='text-align:center'>No In Patients !</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    htmlstr.AppendLine("        </tbody></table>")
                    htmlstr.AppendLine("    </div>")
                    htmlstr.AppendLine(" </div>")
            End Select


            ' The summary is produced for every Type, after whichever list was built. DtAll is
            ' fetched with an empty filter argument and DtPending with "PAll". Each count below is
            ' a row count from DataTable.Select over their fb_ flag columns.
            Dim count As Integer = 0
            Dim DtAll As New DataTable
            Dim DtPending As New DataTable
            DtAll = objFeed.GetFeedBackList(Session("UserCode"), AdmitDate, consultedDate, Type, "", "", "", "")
            DtPending = objFeed.GetFeedBackList(Session("UserCode"), AdmitDate, consultedDate, Type, "PAll", "", "", "")

            htmlstr.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            htmlstr.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            htmlstr.AppendLine("      <!-- Summary Values and Notes -->                               ")
            htmlstr.AppendLine("     <div class='SummaryMain'>                                        ")
            ' Pending counts DtPending rows that are neither cancelled nor closed.
            Dim TotCount As Integer = DtPending.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count()
            count = count + TotCount
            htmlstr.AppendLine("     	<div class='SummaryCount'>" & TotCount & "</div>")
            htmlstr.AppendLine("         <div class='SummaryNote'>Pending Feedbacks</div>          ")
            htmlstr.AppendLine("     </div>")
            ' Verified counts DtAll rows with fb_ActionStatus Y that are neither cancelled nor
            ' closed. Unverified below requires action N and pend N, with the same two exclusions.
            TotCount = DtAll.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count()
            count = count + TotCount
            htmlstr.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlstr.AppendLine("     	<div class='SummaryCount'>" & TotCount & "</div>")
            htmlstr.AppendLine("         <div class='SummaryNote'>Verified Feedbacks</div>        ")
            htmlstr.AppendLine("     </div>")

            TotCount = DtAll.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count()
            count = count + TotCount
            htmlstr.AppendLine("      <div class='SummaryMain'>                                       ")
            htmlstr.AppendLine("     	<div class='SummaryCount'>" & TotCount & "</div> ")
            htmlstr.AppendLine("         <div class='SummaryNote'>Unverified Feedbacks</div>        ")
            htmlstr.AppendLine("     </div>  ")
            ' Cancelled adds one count from each table. DtAll's share is limited to rows with
            ' fb_PendStatus N, so DtAll rows marked pending never add to it. DtPending's share
            ' takes its cancelled rows regardless of that column.
            TotCount = DtAll.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count() + DtPending.Select("[fb_CancStatus]='Y' AND [fb_ClosedStatus]='N'").Count()
            count = count + TotCount
            htmlstr.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlstr.AppendLine("     	<div class='SummaryCount'>" & TotCount & "</div>")
            htmlstr.AppendLine("         <div class='SummaryNote'>Cancelled Feedbacks</div>           ")
            htmlstr.AppendLine("     </div> ")
            ' Closed ignores the cancelled flag. Because the cancelled count excludes closed rows,
            ' a row that is both cancelled and closed counts once, as closed.
            TotCount = DtAll.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count() + DtPending.Select("[fb_ClosedStatus]='Y'").Count()
            count = count + TotCount
            htmlstr.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlstr.AppendLine("     	<div class='SummaryCount'>" & TotCount & "</div>")
            htmlstr.AppendLine("         <div class='SummaryNote'>Closed Feedbacks</div>           ")
            htmlstr.AppendLine("     </div> ")
            ' Total is the running sum of the five counts, not a separate query. For example, 2
            ' pending, 3 verified, 1 unverified, 0 cancelled and 4 closed give 10.
            TotCount = count
            htmlstr.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlstr.AppendLine("     	<div class='SummaryCount'>" & TotCount & "</div>")
            htmlstr.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Feedbacks</b></div>  ")
            htmlstr.AppendLine("     </div>")
            htmlstr.AppendLine(" </div> ")
            ' Writing once at the end sends the list and summary together. An exception anywhere
            ' earlier skips this call, so the method writes nothing.
            Response.Write(htmlstr.ToString())
        Catch ex As Exception
            ' The log entry records the method name from reflection, the exception message and the
            ' raw request URL, and passes the exception itself. The exception is not rethrown, so
            ' the request ends without an error from this method.
            Dim GenFn As New GenFunction
            GenFn.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


#End Region



End Class
