' Builds HTML fragments for AJAX requests and writes them straight into the response. There are
' two bill tables, for outpatient bills and for refunds over a date range, and clickable
' suggestion lists of TPA names and taluks that match a typed word. Each method creates its own
' business-layer object and fetches a DataTable. It then appends markup row by row into a
' StringBuilder and writes the whole string once at the end. Element text goes through HtmlText,
' onclick arguments go through JsArg, and the visible suggestion text goes through HighlightWord.
' Any exception inside the Try is logged with the method name and raw URL, and the partly built
' markup is dropped.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Public Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Number of decimal places shown in the Amount column of both bill tables; CType converts it
    ''' to Integer before FormatNumber uses it, so a fractional value is rounded to a whole digit
    ''' count.
    ''' </summary>
    Dim decimalCount As Decimal

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into an empty string, so null columns render as
    ''' empty cells instead of throwing.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' The value is escaped as a JavaScript string literal first and then HTML-attribute encoded,
    ''' matching the order in which the browser reads it: it decodes the double-quoted onclick
    ''' attribute and then runs the script, so a quote in a name such as O'Brien stays inside the
    ''' single-quoted JS argument.
    ''' </summary>
    Private Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

    Private Function HighlightWord(ByVal text As String, ByVal sWord As String) As String
        Dim encodedWord As String = HttpUtility.HtmlEncode(sWord)
        ' Both the text and the search word are HTML-encoded before matching, so the match runs on
        ' the same encoded form that is sent to the browser. Regex.Escape makes characters such as
        ' "." or "(" in the typed word match literally. The match ignores case, and the span keeps
        ' the matched text ($0), so typing "mys" still displays the stored "Mys".
        Return System.Text.RegularExpressions.Regex.Replace(HttpUtility.HtmlEncode(text), System.Text.RegularExpressions.Regex.Escape(encodedWord), "<span style='color:red'>$0</span>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Writes the outpatient bill table for the given code and the dd/MM/yyyy date range, one row
    ''' per record returned by Get_BillList, with serial, bill number, date, payment type, patient,
    ''' amount, user and status columns.
    ''' </summary>
    Private Sub OP_BillingList(ByVal mhcode As String, ByVal Fdate As String, ByVal Tdate As String)
        Dim dtBillList As New Data.DataTable
        Dim objGenFunc As New GenFunction
        Dim object_OPBill As New OPBillBLL
        Dim sb As New StringBuilder

        Dim mhcomm_fromdate As Date
        Dim mhcomm_todate As Date
        Dim i As Integer = 0

        ' Hospital settings are read before the Try, so an exception here reaches the caller
        ' instead of being logged by this method.
        Dim objHosSets As HospitalSettingsDto = (New SettingsBLL).GetHospitalSettings()
        Try
            sb.AppendLine("<div id='DivDashBoardIP' class='LGShadow' style='width:99%;'>")
            ' The Date variables are handed to ConvertToDate with the dd/MM/yyyy pattern, and
            ' Get_BillList receives them after both calls.
            objGenFunc.ConvertToDate(Fdate, mhcomm_fromdate, "dd/MM/yyyy")
            objGenFunc.ConvertToDate(Tdate, mhcomm_todate, "dd/MM/yyyy")
            dtBillList = object_OPBill.Get_BillList(mhcode, mhcomm_fromdate, mhcomm_todate)
            sb.AppendLine("   	<div id='DivInPatListPending' style='width: 99.5%;'>")
            sb.AppendLine("    <table id='tblIpList' width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable'>")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")
            sb.AppendLine("        <th>Sl#</th>")
            sb.AppendLine("        <th>Bill#</th>")
            sb.AppendLine("        <th>Bill Date</th>")
            sb.AppendLine("        <th>Type</th>")
            sb.AppendLine("        <th>Patient ID</th>")
            sb.AppendLine("        <th>Patient Name </th>")
            sb.AppendLine("        <th style='text-align: right;'>Amount</th>")
            sb.AppendLine("        <th style='text-align: center;'>User</th>")
            sb.AppendLine("        <th style='text-align: center;'>Status</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")
            sb.AppendLine("     <tbody>")
            i = 0

            ' i numbers the rows from 1 for the Sl# column.
            For Each dtInPatList As Data.DataRow In dtBillList.Rows
                i = i + 1
                sb.AppendLine("<tr data-ptno='" & HtmlText(dtInPatList("PT_NO")) & "'>")
                ' The hidden input carries the row's RPC_SLNO for client script; because the
                ' markup is written with Response.Write, runat='server' reaches the browser as
                ' plain attribute text.
                sb.AppendLine("<td>" & i & "  <input type='hidden' runat='server' id='rpthidrpcslno' value='" & HtmlText(dtInPatList("RPC_SLNO")) & "' /> </td>")
                sb.AppendLine("<td>" & HtmlText(dtInPatList("RP_NO")) & "</td>")
                ' RPD_DATE is rendered with its default ToString, so the format follows the server
                ' culture, whereas the refund list formats dates explicitly as dd/MM/yyyy.
                sb.AppendLine("<td>" & HtmlText(dtInPatList("RPD_DATE").ToString) & "</td>")
                ' Maps the one-letter payment code to a label: O is OP-Credit, R is Credit, C is
                ' Cash and M is Complimentary, and any other value leaves the cell empty.
                If dtInPatList("RPC_CACR") = "O" Then
                    sb.AppendLine("<td> OP-Credit </td>")
                ElseIf dtInPatList("RPC_CACR") = "R" Then
                    sb.AppendLine("<td> Credit </td>")
                ElseIf dtInPatList("RPC_CACR") = "C" Then
                    sb.AppendLine("<td> Cash </td>")
                ElseIf dtInPatList("RPC_CACR") = "M" Then
                    sb.AppendLine("<td> Complimentary </td>")
                Else
                    sb.AppendLine("<td></td>")
                End If
                sb.AppendLine("<td>" & HtmlText(dtInPatList("PT_NO")) & "</td>")

                sb.AppendLine("<td style='font-weight:bold;vertical-align:middle; max-width:30px' class='PInfoTd' valign='middle'>")
                If IsDBNull(dtInPatList("PTC_PATIENTIMAGENAME")) Then
                    sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    ' The photo URL joins the configured WebImagePath, the PatientPhoto folder and
                    ' the encoded image name; a DBNull image name falls back to the placeholder
                    ' above.
                    sb.AppendLine("<img src='" & objHosSets.WebImagePath & "/PatientPhoto/" & HtmlText(dtInPatList("PTC_PATIENTIMAGENAME")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                ' Dots are removed from the salutation code before ". " is appended, so "Mr." and
                ' a name "Ravi" become "Mr. Ravi" rather than "Mr.. Ravi".
                sb.AppendLine(HtmlText(dtInPatList("SA_CODE").ToString.Replace(".", "")) & ". " & HtmlText(dtInPatList("PTC_PTNAME")) & "</td>")

                ' CDec throws on DBNull, which sends control to the Catch and produces no output
                ' at all; for example, 1234.5 with two decimal places becomes 1,234.50 under a
                ' culture that groups with commas.
                sb.AppendLine("<td style='text-align: right;'>" & FormatNumber(CDec(dtInPatList("TotAmount")), CType(decimalCount, Integer), , , ) & "</td>")
                sb.AppendLine("<td align='center'>" & HtmlText(dtInPatList("USC_NAME")) & "</td>")
                ' The status cell is always present to keep nine columns: C shows Cancelled, P
                ' shows Unsettled, and null or any other value leaves it empty.
                If IsDBNull(dtInPatList("RPC_CANCEL")) Then
                    sb.AppendLine("<td align='center' style='color:red'></td>")
                ElseIf dtInPatList("RPC_CANCEL") = "C" Then
                    sb.AppendLine("<td align='center' style='color:red'> Cancelled </td>")
                ElseIf dtInPatList("RPC_CANCEL") = "P" Then
                    sb.AppendLine("<td align='center' style='color:red'> Unsettled </td>")
                Else
                    sb.AppendLine("<td align='center' style='color:red'></td>")
                End If

            Next
            sb.AppendLine("        </tbody>")
            sb.AppendLine("</table>")
            sb.AppendLine("    </div>")
            sb.AppendLine(" </div>")
            ' The markup is written only once the loop has finished, so an exception in any row
            ' leaves the response without a half-built table.
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' Logs the method name, the message and the request's raw URL; the caller gets no
            ' error markup.
            objGenFunc.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the refund table in the same nine-column layout, using Get_BillRefundList and the
    ''' refund (RF) columns, and adds a placeholder row when nothing is found.
    ''' </summary>
    Private Sub OP_BillingRefundList(ByVal mhcode As String, ByVal Fdate As String, ByVal Tdate As String)
        Dim dtBillList As New Data.DataTable
        Dim objGenFunc As New GenFunction
        Dim object_OPBill As New OPBillBLL
        Dim sb As New StringBuilder

        Dim mhcomm_fromdate As Date
        Dim mhcomm_todate As Date
        Dim i As Integer = 0
        Dim objHosSets As HospitalSettingsDto = (New SettingsBLL).GetHospitalSettings()
        Try
            sb.AppendLine("<div id='DivDashBoardIP' class='LGShadow' style='width: 100% !important;box-sizing:border-box;padding:0px;margin:0px;margin-top:3px;'>")
            objGenFunc.ConvertToDate(Fdate, mhcomm_fromdate, "dd/MM/yyyy")
            objGenFunc.ConvertToDate(Tdate, mhcomm_todate, "dd/MM/yyyy")
            dtBillList = object_OPBill.Get_BillRefundList(mhcode, mhcomm_fromdate, mhcomm_todate)
            sb.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;box-sizing:border-box;'>")
            sb.AppendLine("    <table id='tblIpList' width='100%'  border='0' cellspacing='0' cellpadding='0' class='CommonTable'>")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")
            sb.AppendLine("        <th>Sl#</th>")
            sb.AppendLine("        <th>Refund#</th>")
            sb.AppendLine("        <th>Bill Date</th>")
            sb.AppendLine("        <th>Type</th>")
            sb.AppendLine("        <th>Patient ID</th>")
            sb.AppendLine("        <th>Patient Name </th>")
            sb.AppendLine("        <th style='text-align: right;'>Amount</th>")
            sb.AppendLine("        <th style='text-align: center;'>User</th>")
            sb.AppendLine("        <th style='text-align: center;'>Status</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")
            sb.AppendLine("     <tbody>")
            i = 0


            For Each dtInPatList As Data.DataRow In dtBillList.Rows
                i = i + 1
                sb.AppendLine("<tr data-ptno='" & HtmlText(dtInPatList("PT_NO")) & "'>")
                ' Each row carries two hidden values, the refund serial RFC_SLNO and the bill
                ' serial RPC_SLNO, so client script can reach both the refund and the bill it
                ' belongs to.
                sb.AppendLine("<td>" & i & "  <input type='hidden' runat='server' id='rpthidrfcslno' value='" & HtmlText(dtInPatList("RFC_SLNO")) & "' /> <input type='hidden' runat='server' id='rpthidrpcslno' value='" & HtmlText(dtInPatList("RPC_SLNO")) & "' /> </td>")
                sb.AppendLine("<td>" & HtmlText(dtInPatList("RF_NO")) & "</td>")
                ' Only the date part is kept and formatted as dd/MM/yyyy; for example, a stored
                ' 2:30 PM on the 5th of March shows as 05/03/yyyy without the time.
                sb.AppendLine("<td>" & Convert.ToDateTime(dtInPatList("RFD_DATE")).Date.ToString("dd/MM/yyyy") & "</td>")
                If dtInPatList("RFC_CACR") = "O" Then
                    sb.AppendLine("<td> OP-Credit </td>")
                ElseIf dtInPatList("RFC_CACR") = "R" Then
                    sb.AppendLine("<td> Credit </td>")
                ElseIf dtInPatList("RFC_CACR") = "C" Then
                    sb.AppendLine("<td> Cash </td>")
                ElseIf dtInPatList("RFC_CACR") = "M" Then
                    sb.AppendLine("<td> Complimentary </td>")
                Else
                    sb.AppendLine("<td></td>")
                End If
                sb.AppendLine("<td>" & HtmlText(dtInPatList("PT_NO")) & "</td>")

                sb.AppendLine("<td style='font-weight:bold;vertical-align:middle; max-width:30px' class='PInfoTd' valign='middle'>")
                If IsDBNull(dtInPatList("PTC_PATIENTIMAGENAME")) Then
                    sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    sb.AppendLine("<img src='" & objHosSets.WebImagePath & "/PatientPhoto/" & HtmlText(dtInPatList("PTC_PATIENTIMAGENAME")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                sb.AppendLine(HtmlText(dtInPatList("SA_CODE").ToString.Replace(".", "")) & ". " & HtmlText(dtInPatList("PTC_NAME")) & "</td>")
                ' The shown amount is net plus tax, for example 100 + 18 = 118; either column
                ' being DBNull makes CDec throw and the whole table is skipped.
                sb.AppendLine("<td style='text-align: right;'>" & FormatNumber(CDec(dtInPatList("RFN_NETAMT")) + CDec(dtInPatList("RFN_TOTTAX")), CType(decimalCount, Integer), , , ) & "</td>")
                sb.AppendLine("<td align='center'>" & HtmlText(dtInPatList("USC_NAME")) & "</td>")
                If IsDBNull(dtInPatList("RFC_CANCEL")) Then
                    sb.AppendLine("<td align='center' style='color:red'></td>")
                ElseIf dtInPatList("RFC_CANCEL") = "C" Then
                    sb.AppendLine("<td align='center' style='color:red'> Cancelled </td>")
                ElseIf dtInPatList("RFC_CANCEL") = "P" Then
                    sb.AppendLine("<td align='center' style='color:red'> Unsettled </td>")
                Else
                    sb.AppendLine("<td align='center' style='color:red'></td>")
                End If


            Next
            sb.AppendLine("        </tbody>")
            ' i is still 0 only when the loop ran no rows; the "No Bills Found" row is written
            ' after the closing tbody and spans all nine columns.
            If i = 0 Then
                sb.AppendLine("<tr>")
                sb.AppendLine("<td colspan='9' style='text-align:center'>No Bills Found</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("</table>")
            sb.AppendLine("    </div>")
            sb.AppendLine(" </div>")
            Response.Write(sb.ToString())

        Catch ex As Exception
            objGenFunc.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a list of TPA names matching sWord; each entry calls the page's InsertTPAName with
    ''' the code, name, scheme and scheme code, in that order.
    ''' </summary>
    Private Sub OP_GetTPAName(ByVal sWord As String)

        Dim objGenFunc As New GenFunction

        Dim object_reg As New RegistrationBLL
        Dim dtTPA As New DataTable
        Dim sb As New StringBuilder
        Try
            dtTPA = object_reg.GetTPANameOP(sWord)
            ' The list tags are written only when there are rows, so an empty result writes an
            ' empty response with no message.
            If dtTPA.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each drTPA As DataRow In dtTPA.Rows
                ' Each argument is JsArg-encoded on its own, while the link text runs through
                ' HighlightWord to mark the typed word in red.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPAName('" & JsArg(drTPA("TPACode")) & "','" & JsArg(drTPA("TPAName")) & "','" & JsArg(drTPA("SCHEME")) & "','" & JsArg(drTPA("TPASchemeCode")) & "');"">" & HighlightWord(drTPA("TPAName").ToString(), sWord) & "</a></li>")
            Next
            If dtTPA.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())

        Catch ex As Exception
            objGenFunc.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes taluk suggestions for sWord, asking GetTaluk for up to 50 with the second argument,
    ''' where GetPrTaluk passes 0; each entry calls InsertTaluk with taluk, district and state codes
    ''' and names.
    ''' </summary>
    Private Sub GetTaluk(ByVal sWord As String)
        Dim objGenFunc As New GenFunction
        Dim sb As New StringBuilder
        Dim reg As New RegistrationBLL
        Dim dtTaluk As New DataTable
        Try
            dtTaluk = reg.GetTaluk(sWord, 50)
            If dtTaluk.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            ElseIf dtTaluk.Rows.Count = 0 And sWord = "" Then
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a></li>")
                sb.AppendLine("</Ul>")
            End If
            For Each drTaluk As DataRow In dtTaluk.Rows
                ' "TKC_DESC" and "Tkc_Desc" refer to the same column, because DataRow lookup by
                ' name falls back to case-insensitive matching.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTaluk('" & JsArg(drTaluk("Tk_Code")) & "','" & JsArg(drTaluk("Tkc_Desc")) & "','" & JsArg(drTaluk("Dt_Code")) & "','" & JsArg(drTaluk("Dt_Desc")) & "','" & JsArg(drTaluk("St_Code")) & "','" & JsArg(drTaluk("St_Desc")) & "');"">" & HighlightWord(drTaluk("TKC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If dtTaluk.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            objGenFunc.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Same as GetTaluk, but it passes 0 to GetTaluk, calls InsertPrTaluk, and shows "No Data
    ''' Found" for any empty result, whatever the typed word.
    ''' </summary>
    Private Sub GetPrTaluk(ByVal sWord As String)

        Dim objGenFunc As New GenFunction
        Dim sb As New StringBuilder
        Dim reg As New RegistrationBLL
        Dim dtTaluk As New DataTable
        Try

            dtTaluk = reg.GetTaluk(sWord, 0)
            If dtTaluk.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each drTaluk As DataRow In dtTaluk.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPrTaluk('" & JsArg(drTaluk("Tk_Code")) & "','" & JsArg(drTaluk("Tkc_Desc")) & "','" & JsArg(drTaluk("Dt_Code")) & "','" & JsArg(drTaluk("Dt_Desc")) & "','" & JsArg(drTaluk("St_Code")) & "','" & JsArg(drTaluk("St_Desc")) & "');"">" & HighlightWord(drTaluk("TKC_DESC").ToString(), sWord) & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                ' This branch runs only when no rows came back, so the client always receives a
                ' complete list.
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a></li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            objGenFunc.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
