Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.IO
Imports System.Text
Imports System.Web.UI.WebControls
Imports System.Reflection
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page
#Region "Queue managment system"
    Dim objGenFun As GenFunction

#Region "Department and Insurance Lists"
    ''' <summary>
    ''' Builds an unordered list of department links and writes it straight to the response, so the
    ''' caller gets raw HTML rather than a return value. Each link calls the client function
    ''' InsertDepartment with the upper-cased description, the department code and the start
    ''' character, in that order. When the request carries a ctrlId, that value is added as a fourth
    ''' argument. An empty result table writes an empty string, because both list tags are emitted
    ''' only when rows exist.
    ''' </summary>
    Private Sub GetDepartment(ByVal mhCode As String, Optional ByVal sWord As String = "")
        Dim dtDepartments As New DataTable
        Dim sbDeps As New StringBuilder
        Dim ctrlID As String = ""
        Try
            dtDepartments = (New RegistrationBLL).GetDoctorDepartments(mhCode, sWord)
            ' Request("ctrlId") searches query string, form, cookies and server variables, so the
            ' value can come from any of them.
            If Not IsNothing(Request("ctrlId")) Then
                ctrlID = Request("ctrlId")
            End If
            If (dtDepartments.Rows.Count > 0) Then
                sbDeps.AppendLine("<Ul>")
            End If
            For Each drowItem As DataRow In dtDepartments.Rows


                If Not String.IsNullOrEmpty(ctrlID) Then
                    ' The ctrlId is JavaScript-string-encoded first and HTML-attribute-encoded
                    ' second. It sits inside a single-quoted script string that is itself inside
                    ' the double-quoted onclick attribute, so each layer needs its own encoding,
                    ' applied in that order.
                    sbDeps.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(drowItem("DPC_DESC").ToString.ToUpper()) & "','" & JsArg(drowItem("DP_CODE")) & "','" & JsArg(drowItem("DPC_PTNOSTARTCHAR")) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(ctrlID)) & "');"">" & HighlightMatches(drowItem("DPC_DESC").ToString(), sWord) & "</a></li>")
                Else
                    sbDeps.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(drowItem("DPC_DESC").ToString.ToUpper()) & "','" & JsArg(drowItem("DP_CODE")) & "','" & JsArg(drowItem("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatches(drowItem("DPC_DESC").ToString(), sWord) & "</a></li>")
                End If

            Next
            If (dtDepartments.Rows.Count > 0) Then
                sbDeps.AppendLine("</Ul>")
            End If
            ' The markup is written only after the loop finishes, so an exception on any row
            ' writes none of the list. The exception is logged and swallowed, and the response
            ' stays empty.
            Response.Write(sbDeps.ToString)

        Catch ex As Exception
            ' This local variable shadows the class-level objGenFun, so logging here does not
            ' depend on whether that field was ever assigned.
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Like GetDepartment, but it reads consult departments and has no ctrlId argument. Instead,
    ''' sFrom picks the client callback. "KR2" routes the click to InsertDepartment2. "KR" and any
    ''' other value produce identical InsertDepartment links.
    ''' </summary>
    Private Sub GetConsultDepartment(ByVal mhCode As String, Optional ByVal sWord As String = "", Optional ByVal sFrom As String = "")
        Dim dtDepartments As New DataTable
        Dim sbDeps As New StringBuilder
        Try
            dtDepartments = (New RegistrationBLL).GetConsultDepartments(mhCode, sWord)
            If (dtDepartments.Rows.Count > 0) Then
                sbDeps.AppendLine("<Ul>")
            End If
            For Each drowItem As DataRow In dtDepartments.Rows
                ' sFrom is trimmed before comparison, so " KR2 " also selects InsertDepartment2.
                If sFrom.Trim = "KR" Then
                    sbDeps.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(drowItem("DPC_DESC").ToString.ToUpper()) & "','" & JsArg(drowItem("DP_CODE")) & "','" & JsArg(drowItem("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatches(drowItem("DPC_DESC").ToString(), sWord) & "</a></li>")
                ElseIf sFrom.Trim = "KR2" Then
                    sbDeps.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment2('" & JsArg(drowItem("DPC_DESC").ToString.ToUpper()) & "','" & JsArg(drowItem("DP_CODE")) & "','" & JsArg(drowItem("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatches(drowItem("DPC_DESC").ToString(), sWord) & "</a></li>")
                Else
                    sbDeps.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDepartment('" & JsArg(drowItem("DPC_DESC").ToString.ToUpper()) & "','" & JsArg(drowItem("DP_CODE")) & "','" & JsArg(drowItem("DPC_PTNOSTARTCHAR")) & "');"">" & HighlightMatches(drowItem("DPC_DESC").ToString(), sWord) & "</a></li>")
                End If
            Next
            If (dtDepartments.Rows.Count > 0) Then
                sbDeps.AppendLine("</Ul>")
            End If
            Response.Write(sbDeps.ToString)

        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the insurance matches as a link list whose click passes seven values to
    ''' InsertInsurance. The client reads them by position, so the argument order here must match
    ''' that function's parameter order.
    ''' </summary>
    Private Sub InsuranceList(ByVal sWord As String, Optional ByVal mhcode As String = "")
        Dim objGenFun As New GenFunction
        Dim objRegBal As New RegistrationBLL, drowItem As DataRow
        Dim dtIns As New DataTable, sbStr As New StringBuilder
        Try
            dtIns = objRegBal.GetInsurance(sWord, mhcode)
            If (dtIns.Rows.Count > 0) Then
                sbStr.AppendLine("<Ul>")
            End If
            ' drowItem is declared outside the loop, so after the loop it still refers to the last
            ' row. Nothing here reads it afterwards.
            For Each drowItem In dtIns.Rows
                sbStr.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsurance('" & JsArg(drowItem("in_CODE")) & "','" & JsArg(drowItem("inC_DESC")) & "','" & JsArg(drowItem("ONLVALIDTN")) & "','" & JsArg(drowItem("INC_COPAYDED_SPLIT")) & "','" & JsArg(drowItem("INC_MEMIDFORMAT")) & "','" & JsArg(drowItem("CUC_NAME")) & "','" & JsArg(drowItem("CU_CODE")) & "');"">" & HighlightMatches(drowItem("inC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If (dtIns.Rows.Count > 0) Then
                sbStr.AppendLine("</Ul>")
            End If
            Response.Write(sbStr.ToString())

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes scheme matches as links that call InsertScheme with the scheme code and description.
    ''' The visible text highlights every occurrence of sWord.
    ''' </summary>
    Private Sub SchemeList(ByVal sWord As String)
        Dim objGenFun As New GenFunction
        Dim objRegBal As New RegistrationBLL, drowItem As DataRow
        Dim dtIns As New DataTable, sbStr As New StringBuilder
        Try
            dtIns = objRegBal.GetAllScheme(sWord, 50)
            If (dtIns.Rows.Count > 0) Then
                sbStr.AppendLine("<Ul>")
            End If
            For Each drowItem In dtIns.Rows
                sbStr.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertScheme('" & JsArg(drowItem("SC_CODE")) & "','" & JsArg(drowItem("SCC_DESC")) & "');"">" & HighlightMatches(drowItem("SCC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If (dtIns.Rows.Count > 0) Then
                sbStr.AppendLine("</Ul>")
            End If
            Response.Write(sbStr.ToString())

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes organisation matches as links that call InsertinOrganisation with the organisation
    ''' code and name.
    ''' </summary>
    Private Sub EMR_inOrganisationList(ByVal sWord As String)
        Dim objGenFun As New GenFunction
        Dim objRegBal As New RegistrationBLL, drowItem As DataRow
        Dim dtIns As New DataTable, sbStr As New StringBuilder
        Try
            dtIns = objRegBal.GetInsuranceOrganisation(sWord)
            If (dtIns.Rows.Count > 0) Then
                sbStr.AppendLine("<Ul>")
            End If
            For Each drowItem In dtIns.Rows
                sbStr.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertinOrganisation('" & JsArg(drowItem("ORGANISATIONCODE")) & "','" & JsArg(drowItem("ORGANISATION")) & "');"">" & HighlightMatches(drowItem("ORGANISATION").ToString(), sWord) & "</a></li>")
            Next
            If (dtIns.Rows.Count > 0) Then
                sbStr.AppendLine("</Ul>")
            End If
            Response.Write(sbStr.ToString())

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#End Region
    ''' <summary>
    ''' Writes a refund-bill table for the given refund date (read as dd/MM/yyyy), refund number and
    ''' patient number. Rows are numbered from 1 in the Sl# column, and an empty result produces a
    ''' single "No Bills !" row instead.
    ''' </summary>
    Private Sub OP_RefundSearch(ByVal rfdate As String, ByVal rfno As String, ByVal ptno As String)
        Dim objOpRefund As New OPConsolidateRefundBLL
        Dim dtrefund As New DataTable

        Dim sbRefund As New StringBuilder()
        Dim daterf As Date
        Dim i As Int32

        Try
            ' This is the only use of the class-level objGenFun field in the method, so the field
            ' must hold an instance before this call. The Boolean result of the conversion is not
            ' checked.
            objGenFun.ConvertToDate(rfdate, daterf, "dd/MM/yyyy")
            dtrefund = objOpRefund.searchRefund(daterf, rfno, ptno)

            sbRefund.AppendLine("<div id='divOPRefund' class='LGBorder' style='color:black;' >")
            sbRefund.AppendLine("   <h1>Refund Bills</h1>")
            sbRefund.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='Height:100%' >")
            sbRefund.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataa'   id='tblSearchrefund' >")
            sbRefund.AppendLine("    <thead>")
            sbRefund.AppendLine("      <tr role='row' >")
            sbRefund.AppendLine("       <th  class='TAL W2 hd'> Sl# </th>")
            sbRefund.AppendLine("       <th  class='TAL hd'> Bill# </th>")
            sbRefund.AppendLine("        <th  class='TAL hd'> Refund#</th>")
            sbRefund.AppendLine("        <th  class='TAL hd'>  Refund Date</th>")
            sbRefund.AppendLine("        <th  class='TAL hd'> Type</th>")
            sbRefund.AppendLine("        <th  class='TAL hd'> Patient ID</th>")
            sbRefund.AppendLine("        <th  class='TAL hd'> Patient Name</th>")
            sbRefund.AppendLine("        <th  class='TAR W10 hd'  style='text-align: right;'> Amount</th>")
            sbRefund.AppendLine("        <th  class='TAL hd'style='padding-left:10px'>Status</th>")
            sbRefund.AppendLine("      </tr>")
            sbRefund.AppendLine("     </thead>")
            sbRefund.AppendLine("     <tbody >")
            i = 0
            For Each drRefund As DataRow In dtrefund.Rows
                i = i + 1
                sbRefund.AppendLine("<tr>")
                sbRefund.AppendLine("<td class='TAL W2'>" & i & "</td>")
                sbRefund.AppendLine("<td  class='TAL'>" & drRefund("BillNo").ToString.Trim & "</td>")
                ' The refund serial number is not shown in the cell. It is carried in the hidden
                ' input's data-rfslno attribute so client script can read it from the row.
                sbRefund.AppendLine("<td  class='TAL'>" & drRefund("RO_NO") & "<input id='hdnrfslno' type='hidden'  data-rfslno='" & drRefund("ROC_SLNO") & "' class ='noclass' /></td>")
                ' The stored date goes through its string form and CDate, which parses it with the
                ' current culture. It is then rendered with the invariant culture, so a 14:05:09
                ' refund on 3 March shows as "03/03/yyyy 02:05:09 PM".
                sbRefund.AppendLine("<td  class='TAL'>" & CDate(drRefund("ROD_DATE").ToString).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                ' Only the exact value "C" shows as Cash. Every other value, including an empty
                ' one, shows as Credit.
                If drRefund("ROC_CACR").ToString = "C" Then
                    sbRefund.AppendLine("<td  class='TAL'>" & "Cash" & "</td>")
                Else
                    sbRefund.AppendLine("<td  class='TAL'>" & "Credit" & "</td>")
                End If

                sbRefund.AppendLine("<td  class='TAL'>" & drRefund("PT_NO") & "</td>")
                sbRefund.AppendLine("<td  class='TAL'>" & HtmlText(drRefund("SAC_ALIAS")) & " " & HtmlText(drRefund("PTC_PTNAME")) & "</td>")
                ' The net amount is rounded to decimalCount places. For example, 1234.5 with a
                ' count of 2 gives "1,234.50" under a culture that groups thousands with commas.
                sbRefund.AppendLine("<td class='TAR W10' >" & FormatNumber(drRefund("RON_NETAMT"), CType(decimalCount, Integer)) & "</td>")
                ' Non-cancelled rows still emit an empty red cell, so every row keeps the same
                ' nine columns.
                If drRefund("ROC_CANCEL").ToString = "C" Then
                    sbRefund.AppendLine("<td class='TAL' style='color:red ;padding-left:10px'>" & "Cancelled" & "</td>")
                Else
                    sbRefund.AppendLine("<td class='TAL' style='color:red;padding-left:10px'>" & "" & "</td>")
                End If


                sbRefund.AppendLine("</tr>")
            Next
            If i = 0 Then
                sbRefund.AppendLine("<tr>")
                ' A colspan of 20 is larger than the nine header columns, so the message spans the
                ' whole table width.
                sbRefund.AppendLine("<td colspan='20' style='text-align:center'>No Bills !</td>")
                sbRefund.AppendLine("</tr>")
            End If
            sbRefund.AppendLine("        </tbody></table>")
            sbRefund.AppendLine("    </div>")
            sbRefund.AppendLine("    </div>")
            Response.Write(sbRefund.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns text HTML-encoded with every case-insensitive occurrence of sWord wrapped in a red
    ''' span. Regex.Escape makes characters such as "(" or "." in the typed word match literally.
    ''' The gaps between matches are encoded separately, so no raw input reaches the markup. For
    ''' example, text "Cardiology" with sWord "card" gives "&lt;span
    ''' style='color:red'&gt;Card&lt;/span&gt;iology". An empty sWord matches at every position,
    ''' which produces an empty span between every character.
    ''' </summary>
    Private Shared Function HighlightMatches(ByVal text As String, ByVal sWord As String) As String
        Dim sbText As New StringBuilder
        Dim lastIndex As Integer = 0
        For Each m As Match In Regex.Matches(text, Regex.Escape(sWord), RegexOptions.IgnoreCase)
            sbText.Append(HttpUtility.HtmlEncode(text.Substring(lastIndex, m.Index - lastIndex)))
            sbText.Append("<span style='color:red'>" & HttpUtility.HtmlEncode(m.Value) & "</span>")
            ' Matches never overlap, so lastIndex only moves forward and the Substring lengths
            ' stay non-negative.
            lastIndex = m.Index + m.Length
        Next
        ' This appends the tail after the final match, or the whole encoded text when nothing
        ' matched.
        sbText.Append(HttpUtility.HtmlEncode(text.Substring(lastIndex)))
        Return sbText.ToString()
    End Function
End Class
