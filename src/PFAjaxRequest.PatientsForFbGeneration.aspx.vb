' Builds one of three patient lists as an HTML table and writes it straight to the HTTP response:
' current inpatients, inpatients with a discharge request, or the day's outpatients. Type picks
' the list and FromDate the day, though the outpatient list ignores the date. Hospital settings
' are read once and supply the photo folder and the appointment mode, which decides whether a
' token column appears. Every text cell from the database passes through HtmlCellText before it
' goes into the markup. Any exception is logged and nothing is written.
Imports System.IO
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web.UI

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page
#Region "--Patients for Feedback Generation--"

    ''' <summary>
    ''' Type is matched against "I", "D" and "O", case-sensitively. Any other value, including an
    ''' empty string, produces no output and no error. FromDate is expected as dd/MM/yyyy.
    ''' </summary>
    Private Sub FB_GetPatientsForFbGeneration(ByVal FromDate As String, ByVal Type As String)

        Dim Gen As New GenFunction
        Dim objHospitalSetDto As HospitalSettingsDto

        Dim objPatientFeedBack As New PatientFeedBackBLL

        Dim dtOutpatientListWaiting As New DataTable
        Dim dtInpatientList As New DataTable
        Dim strHTML As New System.Text.StringBuilder
        Dim objSettingsBLL As SettingsBLL
        Dim ListDate As DateTime
        Dim Count As Integer
        Dim Age As String
        ' ValidNo is assembled into data-attribute text inside the loops and then reset to empty
        ' each time, so it never reaches the HTML.
        Dim ValidNo As String = ""

        Count = 0
        objSettingsBLL = New SettingsBLL
        objHospitalSetDto = New HospitalSettingsDto
        Try

            ' An empty FromDate, or one that does not parse as dd/MM/yyyy, falls back to today, so
            ' ListDate always holds a date before it is used in the filters. FromDate itself is
            ' still passed unchanged to the inpatient queries.
            If FromDate = "" Then
                ListDate = DateTime.Today
            Else
                If Gen.ConvertToDate(FromDate, ListDate, "dd/MM/yyyy") = False Then
                    ListDate = DateTime.Today
                End If
            End If

            ' Settings are loaded before the Select so that all three branches share them:
            ' WebImagePath builds photo URLs and AppointmentMode controls the token column in the
            ' outpatient branch.
            objHospitalSetDto = objSettingsBLL.GetHospitalSettings

            Select Case Type


                Case "I"
                    ' ListDate is formatted with InvariantCulture so the text always matches the
                    ' 'dd/MM/yyyy' mask of TO_DATE, whatever the server culture. The filter keeps
                    ' admissions on or before that day that have no discharge date and no status,
                    ' which means patients still admitted.
                    dtInpatientList = objPatientFeedBack.GetInPatientListFrontDesk(FromDate, _
                                                "AND TRUNC(IPADMISS.IPD_DATE) <= TO_DATE ('" & ListDate.ToString("dd/MM/yyyy", _
                                                 System.Globalization.CultureInfo.InvariantCulture) _
                                                & "',  'dd/MM/yyyy') AND IPADMISS.IPD_DISC is null AND IPADMISS.IPC_STATUS is null")
                    ' The header has 16 cells. The empty-result row below uses colspan 16 to
                    ' match, so adding or removing a header cell means changing that colspan too.
                    strHTML.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    strHTML.AppendLine("   <h1>In Patients List</h1>")
                    strHTML.AppendLine("   	<div id='DivOutPatListPending' style='height:362px'>")
                    strHTML.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                    strHTML.AppendLine("    <thead>")
                    strHTML.AppendLine("      <tr>")
                    strHTML.AppendLine("        <th></th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th align='center'>Sl#</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient ID</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient Name</th>")
                    strHTML.AppendLine("        <th>Age/Gender</th>")
                    strHTML.AppendLine("        <th>IP No</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>BedNo</th>")
                    strHTML.AppendLine("        <th>Room Type</th>")
                    strHTML.AppendLine("        <th>Admitted Date</th>")
                    strHTML.AppendLine("        <th width='5%'>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Feedback count</th>")
                    strHTML.AppendLine("      </tr>")
                    strHTML.AppendLine("     </thead>")
                    strHTML.AppendLine("     <tbody >")

                    Count = 0
                    ' Select() with no filter returns every row the query gave back, in table
                    ' order. Count numbers them 1, 2, 3 for the Sl# column and also tells whether
                    ' the list was empty.
                    For Each irwPaitent As DataRow In dtInpatientList.Select()
                        Count = Count + 1
                        strHTML.AppendLine("<tr>")
                        ' The same id values (chkTick here, pt_No, ip_No and admit_Date below) are
                        ' repeated on every row. Client code that reads them has to work per row
                        ' rather than with a single id lookup.
                        strHTML.AppendLine("<td>  <input id='chkTick' class='chk' style='border-left: 3px solid #F00; !important' type='checkbox' /></td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & Count & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td id='pt_No'>" & HtmlCellText(irwPaitent.Item("pt_no")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")
                        ' A null photo shows the placeholder image. Otherwise the URL is
                        ' WebImagePath + "/PatientPhoto/" + the stored file name, and the whole
                        ' URL is HTML-encoded so it cannot break out of the quoted src attribute.
                        If IsDBNull(irwPaitent.Item("PatientPhoto")) Then
                            strHTML.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strHTML.AppendLine("<td><img src='" + HtmlCellText(objHospitalSetDto.WebImagePath + "/PatientPhoto/" & irwPaitent.Item("PatientPhoto")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        strHTML.AppendLine(HtmlCellText(irwPaitent.Item("PatientName")) & "</td>")
                        ' Age is rebuilt for each row from the year, month and day columns. Each
                        ' part is added only when it is non-null and above zero. For example, year
                        ' 0, month 5, day 12 gives "5M 12D", each number in an orange span. If
                        ' every part is null or zero, the cell shows only " / " and the gender.
                        Age = ""
                        If Not IsDBNull(irwPaitent.Item("PTN_YEARAGE")) AndAlso irwPaitent.Item("PTN_YEARAGE") > 0 Then
                            Age = "<span style='color:orangered;'>" & irwPaitent.Item("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(irwPaitent.Item("PTN_MONTHAGE")) AndAlso irwPaitent.Item("PTN_MONTHAGE") > 0 Then
                            Age = Age & "<span style='color:orangered;'>" & irwPaitent.Item("PTN_MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(irwPaitent.Item("PTN_DAYAGE")) AndAlso irwPaitent.Item("PTN_DAYAGE") > 0 Then
                            Age = Age & "<span style='color:orangered;'>" & irwPaitent.Item("PTN_DAYAGE") & "</span>" & "D"
                        End If
                        ' The age spans are built here from numeric columns, and the gender text
                        ' comes from GetGender. Neither goes through HtmlCellText.
                        strHTML.AppendLine("<td>" + Age + " / " + GetGender(irwPaitent.Item("PTC_SEX")) + "</td>")
                        strHTML.AppendLine("<td id='ip_No'>" & HtmlCellText(irwPaitent.Item("IP_NO")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("BedNo")) & "</td>")
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("RoomType")) & "</td>")
                        strHTML.AppendLine("<td id='admit_Date'>" & HtmlCellText(irwPaitent.Item("AdmitDate")) & "</td>")
                        ValidNo = ""
                        strHTML.AppendLine("<td></td>")
                        ' The feedback count is written as it comes from the query, without
                        ' encoding.
                        strHTML.AppendLine("<td style='text-align: center;'>" & irwPaitent.Item("count") & "</td>")
                        ValidNo = ValidNo & "data-ptno='" & irwPaitent.Item("PTC_MOBILE") & "' "
                        ValidNo = ""
                        strHTML.AppendLine("</tr>")

                    Next
                    ' Count still at zero after the loop means the query returned no rows. A
                    ' single message row then keeps the table body from being empty.
                    If Count = 0 Then
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td colspan='16' style='text-align:center'>No In Patients !</td>")
                        strHTML.AppendLine("</tr>")
                    End If
                    strHTML.AppendLine("        </tbody></table>")
                    strHTML.AppendLine("    </div>")
                    strHTML.AppendLine(" </div>")
                    ' The HTML is written in one call only after the whole table is built. An
                    ' exception anywhere earlier in the branch therefore sends nothing partial to
                    ' the client.
                    Response.Write(strHTML.ToString())




                Case "D"
                    ' The discharge filter needs a request status of 'Y' and a DISREQUESTDETL row
                    ' whose request day, taken by TRUNC, equals ListDate exactly. Unlike "I", it
                    ' does not test the discharge date or the admission date.
                    dtInpatientList = objPatientFeedBack.GetInPatientListFrontDesk(FromDate, _
                                                "AND  IPADMISS.IPC_DICREQSTATUS ='Y' AND IPADMISS.IP_NO in (SELECT IP_NO FROM DISREQUESTDETL WHERE TRUNC(DISREQUESTDETL.REQ_DATE) =TO_DATE ('" & ListDate.ToString("dd/MM/yyyy", _
                                                 System.Globalization.CultureInfo.InvariantCulture) _
                                                & "',  'dd/MM/yyyy')) ")
                    ' The markup matches the inpatient branch except for the heading, the "$" in
                    ' the first header cell, a checkbox without the red border, and cells with no
                    ' id attributes for the patient ID, IP number and admission date.
                    strHTML.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    strHTML.AppendLine("   <h1>Discharge Requested In Patients List</h1>")
                    strHTML.AppendLine("   	<div id='DivOutPatListPending' style='height:362px'>")
                    strHTML.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                    strHTML.AppendLine("    <thead>")
                    strHTML.AppendLine("      <tr>")
                    strHTML.AppendLine("        <th>$</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th align='center'>Sl#</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient ID</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Patient Name</th>")
                    strHTML.AppendLine("        <th>Age/Gender</th>")
                    strHTML.AppendLine("        <th>IP No</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>")
                    strHTML.AppendLine("        <th>BedNo</th>")
                    strHTML.AppendLine("        <th>Room Type</th>")
                    strHTML.AppendLine("        <th>Admitted Date</th>")
                    strHTML.AppendLine("        <th width='5%'>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Feedback Count</th>")
                    strHTML.AppendLine("      </tr>")
                    strHTML.AppendLine("     </thead>")
                    strHTML.AppendLine("     <tbody >")
                    Count = 0
                    ' This loop has the same structure as the one in the inpatient branch, and
                    ' both read the same column names from GetInPatientListFrontDesk. A column
                    ' rename there has to be made in both loops.
                    For Each irwPaitent As DataRow In dtInpatientList.Select()
                        Count = Count + 1
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & Count & "</td>")

                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("pt_no")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")
                        If IsDBNull(irwPaitent.Item("PatientPhoto")) Then
                            strHTML.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strHTML.AppendLine("<td><img src='" + HtmlCellText(objHospitalSetDto.WebImagePath + "/PatientPhoto/" & irwPaitent.Item("PatientPhoto")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        strHTML.AppendLine(HtmlCellText(irwPaitent.Item("PatientName")) & "</td>")
                        Age = ""
                        If Not IsDBNull(irwPaitent.Item("PTN_YEARAGE")) AndAlso irwPaitent.Item("PTN_YEARAGE") > 0 Then
                            Age = "<span style='color:orangered;'>" & irwPaitent.Item("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(irwPaitent.Item("PTN_MONTHAGE")) AndAlso irwPaitent.Item("PTN_MONTHAGE") > 0 Then
                            Age = Age & "<span style='color:orangered;'>" & irwPaitent.Item("PTN_MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(irwPaitent.Item("PTN_DAYAGE")) AndAlso irwPaitent.Item("PTN_DAYAGE") > 0 Then
                            Age = Age & "<span style='color:orangered;'>" & irwPaitent.Item("PTN_DAYAGE") & "</span>" & "D"
                        End If
                        strHTML.AppendLine("<td>" + Age + " / " + GetGender(irwPaitent.Item("PTC_SEX")) + "</td>")

                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("IP_NO")) & "</td>")
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("BedNo")) & "</td>")
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("RoomType")) & "</td>")
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("AdmitDate")) & "</td>")
                        ValidNo = ""
                        strHTML.AppendLine("<td></td>")
                        strHTML.AppendLine("<td style='text-align: center;'>" & irwPaitent.Item("count") & "</td>")
                        ValidNo = ValidNo & "data-ptno='" & irwPaitent.Item("PTC_MOBILE") & "' "
                        ValidNo = ""
                        strHTML.AppendLine("</tr>")

                    Next
                    ' colspan 16 matches the 16 header cells of this table.
                    If Count = 0 Then
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td colspan='16' style='text-align:center'>No In Patients !</td>")
                        strHTML.AppendLine("</tr>")
                    End If
                    strHTML.AppendLine("        </tbody></table>")
                    strHTML.AppendLine("    </div>")
                    strHTML.AppendLine(" </div>")
                    Response.Write(strHTML.ToString())


                Case "O"
                    ' The outpatient list is always for the database's current day (sysdate).
                    ' FromDate and ListDate do not affect it.
                    dtOutpatientListWaiting = objPatientFeedBack.GetOutPatientList(" AND TRUNC(visitdetl.vsd_date) = trunc(sysdate)", "")
                    ' The header has 13 cells, or 14 when AppointmentMode is Duration. The token
                    ' header here and the token cell in each row are guarded by the same test, so
                    ' they must be changed together or the columns will shift.
                    strHTML.AppendLine(" <div id='DivDashBoardApp' class='LGShadow' style='height: 408px;width:100%;'>")
                    strHTML.AppendLine("    <h1>Outpatients List</h1>")
                    strHTML.AppendLine("        <div id='DivAppList' style='height:362px'>")
                    strHTML.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>  ")
                    strHTML.AppendLine("    <thead>")
                    strHTML.AppendLine("      <tr>")
                    strHTML.AppendLine("        <th align='center'>$</th>  ")
                    strHTML.AppendLine("        <th align='center'>Sl#</th>")
                    strHTML.AppendLine("        <th>&nbsp;</th>    ")
                    strHTML.AppendLine("        <th>&nbsp;</th>    ")
                    strHTML.AppendLine("        <th>Patient ID</th>")
                    strHTML.AppendLine("        <th>Patient Name</th>")
                    strHTML.AppendLine("        <th>Age/Gender</th>")
                    strHTML.AppendLine("        <th>Type</th>")
                    strHTML.AppendLine("        <th>Nationality</th>")
                    If objHospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Duration Then
                        strHTML.AppendLine("        <th>Token</th>")
                    End If
                    strHTML.AppendLine("        <th>Arrived Time</th>")
                    strHTML.AppendLine("        <th>Status</th>")
                    strHTML.AppendLine("        <th width='5%'>&nbsp;</th>")
                    strHTML.AppendLine("        <th>Feedback Count</th>")
                    strHTML.AppendLine("      </tr>")
                    strHTML.AppendLine("     </thead>")
                    strHTML.AppendLine("     <tbody>")


                    Count = 0
                    ' Only visits whose VSC_STATUS is V, A, P or C are listed, numbered and
                    ' counted. Rows with any other status are left out entirely, so a list made
                    ' only of such rows shows the empty-list message.
                    For Each irwPaitent As DataRow In dtOutpatientListWaiting.Select("VSC_STATUS in ('V','A','P','C')")
                        Count = Count + 1


                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        strHTML.AppendLine("<td>" & Count & "</td>")
                        strHTML.AppendLine("<td>&nbsp;</td>")
                        strHTML.AppendLine("<td>&nbsp;</td>")
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("PT_NO")) & "</td>")

                        ' In this branch the photo and the name sit in the same cell, which is
                        ' closed after the name.
                        strHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(irwPaitent.Item("PATIENTPHOTO")) Then
                            strHTML.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else

                            strHTML.AppendLine("<img src='" + HtmlCellText(objHospitalSetDto.WebImagePath + "/PatientPhoto/" & irwPaitent.Item("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        ' Dots are stripped from the title and ". " is added back, so both "Mr."
                        ' and "Mr" come out as "Mr. " before the name. A null title becomes an
                        ' empty string through DBNull.ToString, which leaves ". " before the name.
                        ' Title and name are encoded together.
                        strHTML.AppendLine(HtmlCellText(irwPaitent.Item("sac_alias").ToString.Replace(".", "") + ". " & irwPaitent.Item("PATIENTNAME")) & "</td>")
                        Age = ""
                        If Not IsDBNull(irwPaitent.Item("PTN_YEARAGE")) AndAlso irwPaitent.Item("PTN_YEARAGE") > 0 Then
                            Age = "<span style='color:orangered;'>" & irwPaitent.Item("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        ' The outpatient query returns the month and day ages as MONTHAGE and
                        ' DAYAGE, not the PTN_ names used for inpatients. The year column keeps
                        ' the PTN_YEARAGE name.
                        If Not IsDBNull(irwPaitent.Item("MONTHAGE")) AndAlso irwPaitent.Item("MONTHAGE") > 0 Then
                            Age = Age & "<span style='color:orangered;'>" & irwPaitent.Item("MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(irwPaitent.Item("DAYAGE")) AndAlso irwPaitent.Item("DAYAGE") > 0 Then
                            Age = Age & "<span style='color:orangered;'>" & irwPaitent.Item("DAYAGE") & "</span>" & "D"
                        End If
                        strHTML.AppendLine("<td>" + Age + " / " + GetGender(irwPaitent.Item("PTC_SEX")) + "</td>")
                        ' A first-visit flag of "R" shows "Old" and any other non-null value shows
                        ' "New". A null flag leaves the Type cell empty.
                        If Not IsDBNull(irwPaitent.Item("VSC_FIRST")) Then
                            strHTML.AppendLine("<td>" & IIf(irwPaitent.Item("VSC_FIRST") = "R", "Old", "New") & "</td>")
                        Else
                            strHTML.AppendLine("<td></td>")
                        End If

                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("Nationality")) & "</td>")
                        If objHospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Duration Then
                            strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("vsn_token")) & "</td>")
                        End If
                        ' The VISIT column fills the Arrived Time header.
                        strHTML.AppendLine("<td>" & HtmlCellText(irwPaitent.Item("VISIT")) & "</td>")
                        ValidNo = ""
                        Dim VisitStatus As Object
                        VisitStatus = irwPaitent.Item("VSC_STATUS")
                        ' VisitStatus is an Object, so these comparisons use late-bound string
                        ' comparison. V and P both display as Arrived, A as Pre-Consult and C as
                        ' Consulted, each with a CSS class for the row legend.
                        If VisitStatus = "V" OrElse VisitStatus = "P" Then
                            strHTML.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                        ElseIf VisitStatus = "A" Then
                            strHTML.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consult</div></td>")
                        ElseIf VisitStatus = "C" Then
                            strHTML.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div></td>")
                        Else
                            strHTML.AppendLine("<td></td>")
                        End If
                        strHTML.AppendLine("<td></td>")

                        ' As in the inpatient lists, the feedback count goes into the cell without
                        ' encoding.
                        strHTML.AppendLine("<td style='text-align: center;'>" & irwPaitent.Item("count") & "</td>")
                        ValidNo = "data-visitno='" & irwPaitent.Item("vsc_slno") & "' "
                        ValidNo = ValidNo & "data-ptno='" & irwPaitent.Item("PT_NO") & "' "
                        If Not IsDBNull(irwPaitent.Item("VSD_DATE")) Then
                            ValidNo = ValidNo & "data-visitdate='" & irwPaitent.Item("VSD_DATE") & "' "
                        End If
                        If Not IsDBNull(irwPaitent.Item("VSC_STATUS")) Then
                            ValidNo = ValidNo & "data-visitstatus='" & irwPaitent.Item("VSC_STATUS") & "'"
                        End If
                        ValidNo = ""

                        strHTML.AppendLine("</tr>")
                    Next

                    ' colspan 14 covers the header when the token column is shown. Without it the
                    ' header has 13 cells.
                    If Count = 0 Then
                        strHTML.AppendLine("<tr>")
                        strHTML.AppendLine("<td colspan='14' style='text-align:center'>There is no patient waiting for the consultation !</td>")
                        strHTML.AppendLine("</tr>")

                    End If
                    strHTML.AppendLine("        </tbody></table>")
                    strHTML.AppendLine("    </div>")
                    strHTML.AppendLine(" </div>")
                    ' As in the other branches, the response is written only once the whole table
                    ' exists.
                    Response.Write(strHTML.ToString())





            End Select


        Catch ex As Exception
            ' The handler writes the method name, the exception message and the raw request URL to
            ' the log file. It does not rethrow, so the caller receives an empty response instead
            ' of an error page.
            Dim objGenFunction As New GenFunction
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into an empty string, so null database values
    ''' render as empty cells instead of throwing. HtmlEncode then escapes markup characters such as
    ''' &lt; and &amp; so stored text cannot change the page structure.
    ''' </summary>
    Private Shared Function HtmlCellText(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function


#End Region

End Class
