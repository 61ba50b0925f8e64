' Builds an HTML table of pending patient feedbacks for a date range, for either outpatients or
' inpatients, and writes it straight into the response for a client-side request. Dates are parsed
' first, then the patient number is converted, then the feedback list and hospital settings are
' fetched, and finally the markup is built row by row. The column set depends on Type, so the
' header, each row and the empty-table colspan must change together. A second helper registers
' client script blocks under unique keys.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Web.UI

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page
#Region "Patient FeedBack Grids"

    ''' <summary>
    ''' Type "O" selects outpatient columns and "I" selects inpatient columns; the other parameters
    ''' are passed through to the feedback query. If an exception occurs, it is logged and nothing
    ''' is written, because the single Response.Write call comes last.
    ''' </summary>
    Private Sub FB_GetPendingFeedBacksForCancel(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Type As String = "I", Optional ByVal PatientId As String = "", Optional ByVal Flag As String = "", Optional ByVal Mode As String = "")
        Dim objGenFunction As New GenFunction
        Dim objFB As New PatientFeedBackBLL
        Dim dtFeedBack As New DataTable
        Dim sb As New StringBuilder
        Dim frDate As Date
        Dim tDate As Date
        Dim slNoFB As Integer = 0
        Dim age As String
        Dim objPatient As New PatientBLL
        Dim objsetting As New SettingsBLL
        Dim HospSettings As New HospitalSettingsDto
        Dim ObjBook As DataRow


        Try
            ' With no FromDate the list starts today; with no ToDate it ends on the same day as
            ' frDate, so the default range is a single day.
            If FromDate = "" Then
                frDate = DateTime.Today
            Else
                ' A date that fails to parse as dd/MM/yyyy falls back silently instead of raising
                ' an error, so a malformed date shows today's list.
                If objGenFunction.ConvertToDate(FromDate, frDate, "dd/MM/yyyy") = False Then
                    frDate = DateTime.Today
                End If
            End If
            If ToDate = "" Then
                tDate = frDate
            Else
                If objGenFunction.ConvertToDate(ToDate, tDate, "dd/MM/yyyy") = False Then
                    tDate = frDate
                End If
            End If
            If PatientId <> "" Then
                PatientId = objPatient.PatientNumberConvert(PatientId)
            End If
            ' The query is scoped to the session's user and the fixed "PendingAll" filter, with
            ' frDate and tDate as the range bounds.
            dtFeedBack = objFB.GetFeedBackList(Session("UserCode"), frDate, tDate, Type, "PendingAll", PatientId, Flag, "")
            HospSettings = objsetting.GetHospitalSettings

            sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='width:100%;'>")
            ' A Type other than "O" or "I" gets no heading and none of the type-specific columns.
            If Type = "O" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>Out Patient</span> Feedbacks </h1>")
            ElseIf Type = "I" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>In Patient</span> Feedbacks </h1>")
            End If

            sb.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='height:390px'>")

            sb.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")


            sb.AppendLine("        <th align='center'>Sl#</th>")
            sb.AppendLine("        <th>Patient ID</th>")
            sb.AppendLine("        <th>Patient Name</th>")
            sb.AppendLine("        <th>Age/Gender</th>")
            sb.AppendLine("        <th>Type</th>")
            ' The IP No header appears only for inpatients, and the matching cell is emitted under
            ' the same condition further down.
            If Type = "I" Then
                sb.AppendLine("        <th>IP No</th>")
            End If
            sb.AppendLine("        <th></th>")
            sb.AppendLine("        <th>Feedback Date</th>")
            ' The outpatient table has 12 columns and the inpatient table has 14: two date columns
            ' replace one, and IP No adds one. These counts must match the colspans in the
            ' empty-table row.
            If Type = "O" Then
                sb.AppendLine("        <th>Consulting Date</th>")
            ElseIf Type = "I" Then
                sb.AppendLine("        <th>Admitted Date</th>")
                sb.AppendLine("        <th>Discharge Date</th>")
            End If
            sb.AppendLine("        <th>Status</th>")
            sb.AppendLine("        <th width='5%'>&nbsp;</th>")
            sb.AppendLine("        <th>Close</th>")
            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")
            sb.AppendLine("     <tbody >")
            slNoFB = 0
            For Each ObjBook In dtFeedBack.Rows
                slNoFB = slNoFB + 1
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>" & slNoFB & "</td>")
                sb.AppendLine("<td>" & Server.HtmlEncode(ObjBook.Item("fb_PtNo").ToString()) & "</td>")

                sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                ' A missing photo shows a placeholder image; otherwise the URL is the configured
                ' WebImagePath plus "/PatientPhoto/" plus the stored file name.
                If IsDBNull(ObjBook.Item("PATIENTPHOTO")) Then
                    sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    sb.AppendLine("<img src='" & HospSettings.WebImagePath & "/PatientPhoto/" & Server.HtmlEncode(ObjBook.Item("PATIENTPHOTO").ToString()) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                ' Periods are removed from the alias and ". " is appended, so "Mr." and "Mr" both
                ' render as "Mr. " before the name.
                sb.AppendLine(Server.HtmlEncode(ObjBook.Item("fb_AliasName").ToString.Replace(".", "")) & ". " & Server.HtmlEncode(ObjBook.Item("fb_PtName").ToString()) & "</td>")
                ' Reset for each row because the age string is built up over the year, month and
                ' day parts below.
                age = ""
                ' Parts that are null or zero are skipped. For example, 0 years, 3 months and 12
                ' days renders as "3M 12D"; if every part is zero the cell starts with " / ".
                If Not IsDBNull(ObjBook.Item("YearAge")) Then
                    If ObjBook.Item("YearAge") > 0 Then
                        age = "<span style='color:orangered;'>" & ObjBook.Item("YearAge") & "</span>" & "Y "
                    End If
                End If
                If Not IsDBNull(ObjBook.Item("MonthAge")) Then
                    If ObjBook.Item("MonthAge") > 0 Then
                        age = age & "<span style='color:orangered;'>" & ObjBook.Item("MonthAge") & "</span>" & "M "
                    End If
                End If
                If Not IsDBNull(ObjBook.Item("DayAge")) Then
                    If ObjBook.Item("DayAge") > 0 Then
                        age = age & "<span style='color:orangered;'>" & ObjBook.Item("DayAge") & "</span>" & "D"
                    End If
                End If
                sb.AppendLine("<td>" & age & " / " & GetGender(ObjBook.Item("Sex")) & "</td>")
                sb.AppendLine("<td>" & Server.HtmlEncode(ObjBook.Item("fb_Type").ToString()) & "</td>")
                If Type = "I" Then
                    sb.AppendLine("<td>" & Server.HtmlEncode(ObjBook.Item("fb_IpNo").ToString()) & "</td>")
                End If
                sb.AppendLine("<td></td>")
                sb.AppendLine("<td>" & ObjBook.Item("fb_editDate") & "</td>")
                If Type = "O" Then
                    sb.AppendLine("<td>" & ObjBook.Item("consultOrDischDate") & "</td>")
                ElseIf Type = "I" Then
                    sb.AppendLine("<td>" & ObjBook.Item("fb_AdmnDate") & "</td>")
                    sb.AppendLine("<td>" & ObjBook.Item("fb_DiscDate") & "</td>")
                End If
                ' The checks run in order: a pending flag wins first, then the action status N or
                ' Y, and the cancel flag shows only when the action status is neither.
                If ObjBook.Item("fb_PendStatus") = "Y" Then
                    sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                ElseIf ObjBook.Item("fb_ActionStatus") = "N" Then
                    sb.AppendLine("<td><div class='Reserved RowLegend'>Unverified</div></td>")
                ElseIf ObjBook.Item("fb_ActionStatus") = "Y" Then
                    sb.AppendLine("<td><div class='Arrived RowLegend'>Verified</div></td>")
                ElseIf ObjBook.Item("fb_CancStatus") = "Y" Then
                    sb.AppendLine("<td><div class='Consulted RowLegend'>Cancelled</div></td>")
                End If
                sb.AppendLine("<td></td>")
                sb.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' style='border-left: 3px solid #F00; !important' /></td>")
                ' The feedback's fb_pfbSlNo travels in a hidden input in the same row as its Close
                ' checkbox, so client code can map a ticked row back to its record.
                sb.AppendLine("<td>   <input type ='hidden' id='hdnPfbSlNo' value='" & Server.HtmlEncode(ObjBook.Item("fb_pfbSlNo").ToString()) & "' /></td>")
                sb.AppendLine("</tr>")
            Next

            ' The serial counter doubles as the row count, so zero means the query returned no
            ' rows.
            If slNoFB = 0 Then
                sb.AppendLine("<tr>")
                If Type = "O" Then
                    sb.AppendLine("<td colspan='12' style='text-align:center'>No Feedbacks !</td>")
                ElseIf Type = "I" Then
                    sb.AppendLine("<td colspan='14' style='text-align:center'>No Feedbacks !</td>")
                End If

                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")
            sb.AppendLine(" </div>")

            ' Output is written in one piece only after the whole table has been built.
            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim objGen As New GenFunction
            ' The log entry records the method name, the exception message and the raw request
            ' URL.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Registers a script that runs on the client after the postback.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional addScriptTag As Boolean = False)
        ' When addScriptTag is set, the script is wrapped in a jQuery document-ready handler so it
        ' runs after the page has loaded.
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' The key combines the current time to the second with a Rnd value, so several
        ' registrations within the same second still get distinct keys and none replaces another.
        ' The final True makes ASP.NET add the script tags itself.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

#End Region

End Class
