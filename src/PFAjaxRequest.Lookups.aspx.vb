Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.Services.WebService


Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds text with every regex match wrapped in a red span, HTML-encoding both the pieces
    ''' between matches and the matched text itself. Matching ignores case, but the span keeps the
    ''' text's own casing. For text "Kollam" and pattern "LLA" the match is at index 2, so the
    ''' output is "Ko", then a red span holding "lla", then "m".
    ''' </summary>
    Private Shared Function HighlightWord(ByVal text As String, ByVal pattern As String, ByVal sWord As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim pos As Integer = 0
        ' An empty pattern matches a zero-length string at every position, so each character is
        ' followed by an empty span and the visible text is unchanged.
        For Each m As Match In Regex.Matches(text, pattern, RegexOptions.IgnoreCase)
            ' pos marks the end of the previous match, so this substring is the plain text between
            ' matches. Regex.Matches returns matches in order and without overlap, so m.Index -
            ' pos is never negative.
            sb.Append(HttpUtility.HtmlEncode(text.Substring(pos, m.Index - pos)))
            sb.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(m.Value)).Append("</span>")
            pos = m.Index + m.Length
        Next
        ' Appends whatever follows the last match, or the whole text when nothing matched.
        sb.Append(HttpUtility.HtmlEncode(text.Substring(pos)))
        Return sb.ToString()
    End Function

#Region " TV Region "

    ''' <summary>
    ''' Writes an HTML list built from the rows GetRegionDetails returns for sWord. Each item calls
    ''' the client function InsertRegion with nine column values of its row plus ctrl, and shows
    ''' Rgc_Desc with sWord highlighted.
    ''' </summary>
    Private Sub GetTVRegionDetails(ByVal sWord As String, ByVal ctrl As String)
        Dim genFun As New GenFunction
        Dim regnBAL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtList As New DataTable
        Dim sbList As New System.Text.StringBuilder

        Try
            dtList = regnBAL.GetRegionDetails(sWord, "", 0)
            ' The Ul tags are written only when rows exist, so an empty result gives an empty
            ' response rather than an empty list.
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dtList.Rows
                ' The onclick attribute is delimited by double quotes and each script argument by
                ' single quotes, with every value passed through JsArg first. The visible text
                ' comes from HighlightWord, which HTML-encodes it. Regex.Escape turns sWord into a
                ' literal pattern, so characters such as "." or "(" in the search match only
                ' themselves.
                sbList.AppendLine("<li><a href='javascript:void(0)' onclick=" & """" & "javascript:InsertRegion('" & JsArg(row("Rg_Code")) & "','" & JsArg(row("Rgc_Desc")) & "','" & JsArg(row("Rgc_Pin")) & "','" & JsArg(row("Tk_Code")) & "','" & JsArg(row("Tkc_Desc")) & "','" & JsArg(row("Dt_Code")) & "','" & JsArg(row("Dt_Desc")) & "','" & JsArg(row("St_Code")) & "','" & JsArg(row("St_Desc")) & "','" & JsArg(ctrl) & "');" & """" & ">" & HighlightWord(row("Rgc_Desc").ToString(), Regex.Escape(sWord), sWord) & "</a></li>")
            Next
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("</Ul>")
            End If
            ' Output is buffered in sbList and written once, so an exception part-way through the
            ' rows writes nothing at all.
            Response.Write(sbList.ToString())
        Catch ex As Exception
            ' Failures are only logged, with the method name and raw URL; the client gets an empty
            ' response and cannot tell it from a search with no matches.
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Same list shape as GetTVRegionDetails, but the rows come from GetDistrict. Dt_Desc is
    ''' highlighted, and InsertDistrict receives six row values plus ctrl.
    ''' </summary>
    Private Sub GetTVDistrict(ByVal sWord As String, ByVal ctrl As String)
        Dim genFun As New GenFunction
        Dim regnBAL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtList As New DataTable
        Dim sbList As New System.Text.StringBuilder

        Try
            dtList = regnBAL.GetDistrict(sWord, 0)
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dtList.Rows
                sbList.AppendLine("<li><a href='javascript:void(0)' onclick=" & """" & "javascript:InsertDistrict('" & JsArg(row("Dt_Code")) & "','" & JsArg(row("Dt_Desc")) & "','" & JsArg(row("St_Code")) & "','" & JsArg(row("St_Desc")) & "','" & JsArg(row("NC_CODE")) & "','" & JsArg(row("NCC_NATION")) & "','" & JsArg(ctrl) & "');" & """" & ">" & HighlightWord(row("Dt_Desc").ToString(), Regex.Escape(sWord), sWord) & "</a></li>")
            Next
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("</Ul>")
            End If
            Response.Write(sbList.ToString())
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region " Customer and Agent "
    ''' <summary>
    ''' Lists occupations matching sWord. InsertOccupation receives the description before the code,
    ''' the reverse of the order the region and district handlers use.
    ''' </summary>
    Private Sub GetOccupation(ByVal sWord As String, ByVal ctrl As String)
        Dim genFun As New GenFunction
        Dim regnBAL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtList As New DataTable
        Dim sbList As New System.Text.StringBuilder

        Try

            dtList = regnBAL.GetOccupation(sWord)
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dtList.Rows
                sbList.AppendLine("<li><a href='javascript:void(0)' onclick=" & """" & "javascript:InsertOccupation('" & JsArg(row("Occ_Desc")) & "','" & JsArg(row("Oc_Code")) & "','" & JsArg(ctrl) & "');" & """" & ">" & HighlightWord(row("Occ_Desc").ToString(), Regex.Escape(sWord), sWord) & "</a></li>")
            Next
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("</Ul>")
            End If
            Response.Write(sbList.ToString())
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists blood groups from GetBloodGroup, highlighting the name. InsertBloodGroup receives the
    ''' name, the code and BGC_RHTYPE, plus ctrl.
    ''' </summary>
    Private Sub GetBloodGroup(ByVal sWord As String, ByVal ctrl As String)
        Dim genFun As New GenFunction
        Dim regnBAL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtList As New DataTable
        Dim sbList As New System.Text.StringBuilder

        Try
            dtList = regnBAL.GetBloodGroup(sWord)
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dtList.Rows
                sbList.AppendLine("<li><a href='javascript:void(0)' onclick=" & """" & "javascript:InsertBloodGroup('" & JsArg(row("BGRPNAME")) & "','" & JsArg(row("BLOODGROUPCODE")) & "','" & JsArg(row("BGC_RHTYPE")) & "','" & JsArg(ctrl) & "');" & """" & ">" & HighlightWord(row("BGRPNAME").ToString(), Regex.Escape(sWord), sWord) & "</a></li>")
            Next
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("</Ul>")
            End If
            Response.Write(sbList.ToString())
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other list handlers it takes no ctrl, so InsertAgent receives only the name and
    ''' the code.
    ''' </summary>
    Private Sub GetAgent(ByVal sWord As String)
        Dim genFun As New GenFunction
        Dim regnBAL As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
        Dim dtList As New DataTable
        Dim sbList As New System.Text.StringBuilder

        Try
            dtList = regnBAL.GetAgent(sWord)
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("<Ul>")
            End If
            For Each row As DataRow In dtList.Rows
                sbList.AppendLine("<li><a href='javascript:void(0)' onclick=" & """" & "javascript:InsertAgent('" & JsArg(row("Agc_Name")) & "','" & JsArg(row("Ag_Code")) & "');" & """" & ">" & HighlightWord(row("Agc_Name").ToString(), Regex.Escape(sWord), sWord) & "</a></li>")
            Next
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("</Ul>")
            End If
            Response.Write(sbList.ToString())
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Searching the Employee Details For HR"

    ''' <summary>
    ''' Builds a filter fragment from empCode and empName according to type, fetches the matching
    ''' employees through GetEmployeeWiseDetails and writes them as an HTML table. The dispatcher
    ''' supplies "" for any missing request value, so ToString and Trim never receive Nothing from
    ''' it.
    ''' </summary>
    Private Sub SearchEmployee(ByVal empCode As String, ByVal empName As String, ByVal type As String)

        Dim strWhere As String
        Dim Rcount As Integer
        Dim sbTable As New System.Text.StringBuilder
        Rcount = 0
        strWhere = ""
        Dim _objBLLService As New OPBillBLL
        Try

            Dim dtTable As New DataTable
            ' type picks the match mode: "A" contains, "X" equals, "S" starts with and "E" ends
            ' with; any other value adds no clause. Each clause starts with " And ", so the code
            ' and name clauses work together or alone. Both the column and the value are
            ' upper-cased, so matching ignores case.
            If type.ToString().Trim() = "A" Then
                ' Whitespace-only input is skipped, but the clause uses the untrimmed value, so
                ' surrounding spaces stay part of the pattern. Single quotes are doubled inside
                ' the literal: for type "A" and empCode "o'n" the clause is " And
                ' Upper(Employmast.Emc_Alias) Like ('%O''N%')".
                If empCode.ToString.Trim.Length > 0 And empCode.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Alias) Like ('%" & empCode.ToUpper.Replace("'", "''") & "%')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Name) Like ('%" & empName.ToUpper.Replace("'", "''") & "%')  "
                End If
            ElseIf type.ToString().Trim() = "X" Then
                ' Exact mode uses = instead of Like, so any % or _ the user types is compared
                ' literally.
                If empCode.ToString.Trim.Length > 0 And empCode.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Alias) = ('" & empCode.ToUpper.Replace("'", "''") & "')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Name) = ('" & empName.ToUpper.Replace("'", "''") & "')  "
                End If
            ElseIf type.ToString().Trim() = "S" Then
                ' Prefix mode: for empName "ra" the clause is " And Upper(Employmast.Emc_Name)
                ' Like ('RA%')".
                If empCode.ToString.Trim.Length > 0 And empCode.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Alias) Like ('" & empCode.ToUpper.Replace("'", "''") & "%')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Name) Like ('" & empName.ToUpper.Replace("'", "''") & "%')  "
                End If
            ElseIf type.ToString().Trim() = "E" Then
                ' Suffix mode puts the wildcard only in front, giving for example Like ('%RA').
                If empCode.ToString.Trim.Length > 0 And empCode.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Alias) Like ('%" & empCode.ToUpper.Replace("'", "''") & "')  "
                End If
                If empName.ToString.Trim.Length > 0 And empName.ToString <> "" Then
                    strWhere = strWhere & " And Upper(Employmast.Emc_Name) Like ('%" & empName.ToUpper.Replace("'", "''") & "')  "
                End If
            End If

            ' When no clause was added, strWhere is "" and GetEmployeeWiseDetails receives an
            ' empty fragment.
            dtTable = _objBLLService.GetEmployeeWiseDetails(strWhere)

            sbTable.AppendLine("<div id='divEmployeeGrid' class='LGShadow' >")
            sbTable.AppendLine("<div id='divEmployeeGridDetails' style='Height:100%' >")
            sbTable.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable datatable' id='tblSearch' >")
            sbTable.AppendLine("<thead>")
            sbTable.AppendLine("<tr role='row' >")
            sbTable.AppendLine("<th class='TAL W2 hd'>Employee#</th>")
            sbTable.AppendLine("<th class='TAL hd'>Employee Name</th>")
            sbTable.AppendLine("<th class='TAL hd'>Date of Join</th>")
            sbTable.AppendLine("<th class='TAL hd'>Designation</th>")
            sbTable.AppendLine("<th class='TAL hd'>Department</th>")
            sbTable.AppendLine("<th class='TAL hd'>Company</th>")

            sbTable.AppendLine("</tr>")
            sbTable.AppendLine("</thead>")
            sbTable.AppendLine("<tbody >")
            Rcount = 0
            ' Rcount counts the rows written so the empty case can be detected after the loop. The
            ' join date is converted with CDate from its string form and reformatted as
            ' dd/MM/yyyy. A null date turns into "" there, CDate throws, and the whole table is
            ' lost to the catch block.
            For Each drow As DataRow In dtTable.Rows
                Rcount = Rcount + 1
                sbTable.AppendLine("<tr>")
                'Employeecode
                sbTable.AppendLine("<td class='TAL W2'>" & HttpUtility.HtmlEncode(Convert.ToString(drow("Emc_Alias"))) & "<input id='hidSccode' type='hidden'  data-sccode='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(drow("Sc_Code"))) & "' class ='noclass' />")
                ' Sc_Code and Scc_Desc here, and Emn_Ageyrs in the designation cell, travel as
                ' attribute-encoded data- attributes on hidden inputs that are never displayed.
                sbTable.AppendLine("<input id='hidSccode' type='hidden'  data-sccdesc='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(drow("Scc_Desc"))) & "' class ='noclass' /></td>")
                'Employee Name
                sbTable.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("Emc_Name"))) & " </td>")
                'Date of Join
                sbTable.AppendLine("<td>" & CDate(drow("Emd_Doj").ToString()).ToString("dd/MM/yyyy") & "</td>")
                'Designation
                sbTable.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("Dsc_Desc"))) & "<input id='emnage' type='hidden'  data-emnage='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(drow("Emn_Ageyrs"))) & "' class ='noclass' /></td>")
                'Department
                sbTable.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("Dpc_Desc"))) & "</td>")
                'Company
                sbTable.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("Coc_Name"))) & "</td>")
                sbTable.AppendLine("</tr>")
            Next
            ' A colspan of 20 is wider than the six header columns, so the message row spans the
            ' whole table.
            If Rcount = 0 Then
                sbTable.AppendLine("<tr>")
                sbTable.AppendLine("<td colspan='20' style='text-align:center'>No employee !</td>")
                sbTable.AppendLine("</tr>")
            End If
            sbTable.AppendLine("        </tbody></table>")
            sbTable.AppendLine("    </div>")
            sbTable.AppendLine("</div>")
            ' As in the list handlers, the table is written in one piece, and only after every row
            ' is built.
            Response.Write(sbTable.ToString())
        Catch ex As Exception
            Dim objLogFile As New GenFunction
            objLogFile.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a one-letter gender code to its label. "O", any unlisted code and Nothing all give
    ''' "Other", because a Nothing string compares equal to "" in Select Case.
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function

#End Region

#Region " Taxes "

    ''' <summary>
    ''' Lists taxes from GetTaxes. InsertTax receives Tx_Code, Txc_Desc, Txn_Salper and ctrlId.
    ''' </summary>
    Private Sub GetTaxes(ByVal sWord As String, ByVal ctrlId As String)
        Dim genFun As New GenFunction
        Dim HospitalBAL As New Cylaza.Mediware.CAS.Domain.HospitalBLL
        Dim dtList As New DataTable
        Dim sbList As New System.Text.StringBuilder

        Try
            ' A Nothing sWord is replaced with "" before it reaches GetTaxes and Regex.Escape,
            ' which throws on Nothing.
            If IsNothing(sWord) Then
                sWord = ""
            End If
            dtList = HospitalBAL.GetTaxes(sWord)
            ' Only an empty search that returns no rows gets a "No data found." list. A non-empty
            ' search with no rows writes nothing, as the other handlers do.
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("<Ul>")
            ElseIf dtList.Rows.Count = 0 And sWord = "" Then
                sbList.AppendLine("<Ul>")
                sbList.AppendLine("<li>No data found.</li>")
                sbList.AppendLine("</Ul>")
            End If

            ' The highlighting reads "TXC_DESC" while the script argument reads "Txc_Desc".
            ' DataRow lookup by name falls back to a case-insensitive match, so both find the same
            ' column. When sWord is empty the pattern is empty too, and every row is shown with no
            ' visible highlighting.
            For Each row As DataRow In dtList.Rows
                sbList.AppendLine("<li><a href='javascript:void(0)' onclick=" & """" & "javascript:InsertTax('" & JsArg(row("Tx_Code")) & "','" & JsArg(row("Txc_Desc")) & "','" & JsArg(row("Txn_Salper")) & "','" & JsArg(ctrlId) & "');" & """" & ">" & HighlightWord(row("TXC_DESC").ToString(), Regex.Escape(sWord), sWord) & "</a></li>")
            Next
            If dtList.Rows.Count > 0 Then
                sbList.AppendLine("</Ul>")
            End If
            Response.Write(sbList.ToString())
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region


End Class
