#Region "Namespace"
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

#End Region

Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "PatientFeedback"

    ''' <summary>
    ''' Writes two panels: the feedbacks awaiting action for the session user, and a summary of
    ''' counts by status. FromDate and ToDate are read as dd/MM/yyyy. Type "O" selects out-patient
    ''' layout and "I" selects in-patient layout. A Group of "..Select.." means no group filter.
    ''' When chkActionPending is "Y" for in-patients, rows whose discharge date is empty are listed
    ''' after the first set.
    ''' </summary>
    Private Sub FB_GetActionPendingList(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Type As String = "I", Optional Group As String = "", Optional ByVal chkActionPending As String = "")
        Dim genFun As New GenFunction
        Dim hospitalSettings As Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim discPenBll As PatientFeedBackBLL = New PatientFeedBackBLL
        Dim sb = New System.Text.StringBuilder
        Dim dtFeedBack As DataTable = New DataTable
        Dim dtActionPend As DataTable = New DataTable
        Dim set_bll As SettingsBLL
        Dim sdate, ToDt As Date
        Dim iCount As Integer
        Dim sbtn As String = ""
        iCount = 0

        set_bll = New SettingsBLL
        hospitalSettings = New HospitalSettingsDto

        Try

            ' An empty or unparsable start date falls back to today. An empty or unparsable end
            ' date falls back to the start date, so bad input gives a single-day range rather than
            ' an error.
            If FromDate = "" Then
                sdate = Date.Today
            Else
                If genFun.ConvertToDate(FromDate, sdate, "dd/MM/yyyy") = False Then
                    sdate = Date.Today
                End If
            End If

            If ToDate = "" Then
                ToDt = sdate
            Else
                If genFun.ConvertToDate(ToDate, ToDt, "dd/MM/yyyy") = False Then
                    ToDt = sdate
                End If
            End If
            ' Both queries add a condition requiring at least one detail row with action status
            ' 'N' in a group where one of the user's linked employees holds rights. The second
            ' query also passes "NoFilter" and requires A.DISC_DATE to be null. Single quotes in
            ' the group and user code are doubled so the values stay inside their SQL string
            ' literals.
            If Not Group = "..Select.." Then
                dtFeedBack = discPenBll.GetFeedBackList(Session("UserCode"), sdate, ToDt, Type, "ActionPending", "", "", "  (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND  PFGROUPRIGHTS.GR_CODE = '" & Replace(Group, "'", "''") & "' AND PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'))> 0 ")
                dtActionPend = discPenBll.GetFeedBackList(Session("UserCode"), sdate, ToDt, Type, "ActionPending", "", "NoFilter", " (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND  PFGROUPRIGHTS.GR_CODE = '" & Replace(Group, "'", "''") & "' AND PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'))> 0 AND A.DISC_DATE is null")
            Else
                dtFeedBack = discPenBll.GetFeedBackList(Session("UserCode"), sdate, ToDt, Type, "ActionPending", "", "", "  (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND   PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'))> 0 ")
                dtActionPend = discPenBll.GetFeedBackList(Session("UserCode"), sdate, ToDt, Type, "ActionPending", "", "NoFilter", " (SELECT COUNT(*) FROM PFGROUPRIGHTS,PFBDETL WHERE PFGROUPRIGHTS.GR_CODE =PFBDETL.GR_CODE AND PFBDETL.PFB_ACTION_STATUS='N' AND PFBDETL.PFB_SLNO=A.PFB_SLNO AND   PFGROUPRIGHTS.EM_CODE IN (SELECT EM_CODE  FROM USEREMPLINK  WHERE US_CODE = '" & Replace(CStr(Session("UserCode")), "'", "''") & "'))> 0 AND A.DISC_DATE is null")
            End If


            ' The hospital settings supply WebImagePath, which is used to build the patient photo
            ' URLs below.
            hospitalSettings = set_bll.GetHospitalSettings

            sb.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")

            If Type = "O" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>Out Patient</span> Feedbacks </h1>")
            ElseIf Type = "I" Then
                sb.AppendLine("   <h1>Pending <span class='SelList'>In Patient</span> Feedbacks ")
                ' The "include Non-Discharged" checkbox appears only in the in-patient heading. It
                ' is pre-checked when chkActionPending is "Y", so the state survives a reload of
                ' this fragment.
                sb.AppendLine("<span  style='background: #66A3AD;float: right;margin-top: 5px;width: 180px;margin-right: 220px;text-transform: capitalize;' class='SubTitle'>" _
                            & " <input type='checkbox' " & IIf(chkActionPending = "Y", "checked", "") & " id='chkDiscActionPending'  style='margin-bottom: 4px;margin-right: 2px;'>" _
                          & "<label id='spanchkDiscActionPending'> include Non-Discharged </label></span>")
                sb.AppendLine("</h1>")
            End If

            sb.AppendLine("   " & vbTab & "<div id='DivInPatListPending' style='width: 100%;'>")
            sb.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr>")
            sb.AppendLine("        <th align='center'>Sl#</th>")
            sb.AppendLine("        <th>" & "Patient ID" & "</th>")
            sb.AppendLine("        <th>" & "Patient Name" & "</th>")
            sb.AppendLine("        <th>Age/Gender</th>")
            sb.AppendLine("        <th>Type</th>")
            ' In-patient tables add the IP No, Admitted Date and Discharge Date columns. Row cells
            ' must follow the same Type tests, or columns will shift.
            If Type = "I" Then
                sb.AppendLine("        <th>IP No</th>")
            End If
            sb.AppendLine("        <th></th>")

            sb.AppendLine("        <th>Feedback Date</th>")
            If Type = "O" Then
                sb.AppendLine("        <th>Consulting Date</th>")
            ElseIf Type = "I" Then
                sb.AppendLine("        <th>" & "Admitted Date" & "</th>")
                sb.AppendLine("        <th>" & "Discharge Date" & "</th>")
            End If

            sb.AppendLine("        <th>&nbsp;</th>")
            sb.AppendLine("      </tr>")
            sb.AppendLine("     </thead>")
            sb.AppendLine("     <tbody >")
            iCount = 0
            Dim currentdt = New DataTable
            Dim flag As Integer = 0

            currentdt = dtFeedBack
' The loop body runs once over dtFeedBack. When the GoTo below fires, it runs a second time over
' dtActionPend. iCount is not reset between passes, so serial numbers continue across both sets.
GetNext:
            ' Only rows that are not pending and already have action status 'Y' are listed, from
            ' whichever table is current.
            For Each drRow As DataRow In currentdt.Select("[fb_PendStatus]='N' AND [fb_ActionStatus]='Y'")
                With drRow
                    iCount = iCount + 1

                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>" & iCount & "</td>")
                    sb.AppendLine("<td>" & HtmlText(.Item("fb_PtNo")) & "</td>")
                    sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='' valign='middle'>")
                    ' A missing photo falls back to a placeholder image. Otherwise the URL is
                    ' built as WebImagePath + "/PatientPhoto/" + the stored file name.
                    If IsDBNull(.Item("PATIENTPHOTO")) = True Then
                        sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        sb.AppendLine("<img src='" & hospitalSettings.WebImagePath & "/PatientPhoto/" & HtmlText(.Item("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the alias and one is added back, so "Mr." and "Mr"
                    ' both display as "Mr. ".
                    sb.AppendLine(HtmlText(.Item("fb_AliasName").ToString.Replace(".", "")) & ". " & HtmlText(.Item("fb_PtName")) & "</td>")


                    ' Only positive age parts are shown. For example, YearAge 2, MonthAge 0 and
                    ' DayAge 5 gives "2Y 5D", with each number in orange-red.
                    Dim Ageyr As String = ""
                    If Not IsDBNull(.Item("YearAge")) AndAlso .Item("YearAge") > 0 Then
                        Ageyr = "<span style='color:orangered;'>" & .Item("YearAge") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(.Item("MonthAge")) AndAlso .Item("MonthAge") > 0 Then
                        Ageyr = Ageyr & "<span style='color:orangered;'>" & .Item("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(.Item("DayAge")) AndAlso .Item("DayAge") > 0 Then
                        Ageyr = Ageyr & "<span style='color:orangered;'>" & .Item("DayAge") & "</span>" & "D"
                    End If

                    sb.AppendLine("<td>" & Ageyr & " / " & GetGender(.Item("Sex")) & "</td>")
                    sb.AppendLine("<td>" & HtmlText(.Item("fb_Type")) & "</td>")

                    If Type = "I" Then
                        sb.AppendLine("<td>" & HtmlText(.Item("fb_IpNo")) & "</td>")
                    End If

                    ' sbtn collects the data attributes that the hidden cancel icon carries for
                    ' client script. It must be empty at the start of each row, which the resets
                    ' further down guarantee.
                    If Not IsDBNull(.Item("fb_IpNo")) Then
                        sbtn = sbtn & "data-ipno='" & HtmlText(.Item("fb_IpNo")) & "' "
                    Else
                        sbtn = sbtn & "data-ipno='' "
                    End If

                    sbtn = sbtn & "data-ptno='" & HtmlText(.Item("fb_PtNo")) & "' "
                    sbtn = sbtn & "data-formno='" & HtmlText(.Item("fb_formSlNo")) & "' "
                    sbtn = sbtn & "data-fbslno='" & HtmlText(.Item("fb_pfbSlNo")) & "' "
                    sbtn = sbtn & "data-fbDate='" & .Item("consultOrDischDate") & "' "

                    sb.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & sbtn & " title='Cancel Patient Feedback'></td>")

                    sb.AppendLine("<td>" & .Item("fb_editDate") & "</td>")
                    If Type = "O" Then
                        sb.AppendLine("<td>" & .Item("consultOrDischDate") & "</td>")
                    ElseIf Type = "I" Then
                        sb.AppendLine("<td>" & .Item("fb_AdmnDate") & "</td>")
                        sb.AppendLine("<td>" & .Item("fb_DiscDate") & "</td>")
                    End If

                    ' Clearing sbtn here keeps the next row's attributes from being appended to
                    ' this row's attributes.
                    sbtn = ""

                    sb.AppendLine("<td>   <input type ='hidden' id='hdnPfbSlNo' value=" & .Item("fb_pfbSlNo") & " /></td>")

                    sbtn = ""

                    sb.AppendLine("</tr>")

                End With
            Next
            ' The flag allows the second pass only once. Without it, the jump would loop forever
            ' over dtActionPend.
            If flag = 0 And chkActionPending = "Y" And Type = "I" Then
                currentdt = dtActionPend
                flag = 1
                GoTo GetNext
            End If

            If iCount = 0 Then
                sb.AppendLine("<tr>")
                ' The empty-table message spans 12 or 14 columns for out-patients or in-patients
                ' respectively. Any other Type produces an empty row.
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

            'end of list dashboard 
            Dim Totval As Integer = 0
            Dim dtAction As New DataTable
            ' Two more queries feed the summary. dtAction uses no list mode, and dtFeedBack is
            ' reused for "PAll" mode now that the list above no longer needs it.
            dtAction = discPenBll.GetFeedBackList(Session("UserCode"), sdate, ToDt, Type, "", "", "", "")
            dtFeedBack = discPenBll.GetFeedBackList(Session("UserCode"), sdate, ToDt, Type, "PAll", "", "", "")
            'Summary part
            sb.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            sb.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sb.AppendLine("      <!-- Summary Values and Notes -->                               ")

            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            ' Each count is added to Totval, so the final figure is the sum of the five counts.
            ' For example, 3 pending, 2 verified, 1 unverified, 0 cancelled and 4 closed gives a
            ' total of 10.
            iCount = dtFeedBack.Select("[fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            Totval = Totval + iCount
            sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & iCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Pending Feedbacks</div>          ")
            sb.AppendLine("     </div>")


            iCount = dtAction.Select("[fb_ActionStatus]='Y' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            Totval = Totval + iCount
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & iCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Verified Feedbacks</div>        ")
            sb.AppendLine("     </div>")

            iCount = dtAction.Select("[fb_ActionStatus]='N' AND [fb_PendStatus]='N' AND [fb_CancStatus]='N' AND [fb_ClosedStatus]='N'").Count
            Totval = Totval + iCount
            sb.AppendLine("      <div class='SummaryMain'>                                       ")
            sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & iCount & "</div> ")
            sb.AppendLine("         <div class='SummaryNote'>Unverified Feedbacks</div>        ")
            sb.AppendLine("     </div>  ")

            ' Cancelled and closed counts combine matching rows from both summary tables. From
            ' dtAction, only non-pending rows are counted.
            iCount = dtAction.Select("[fb_CancStatus]='Y' AND [fb_PendStatus]='N' AND [fb_ClosedStatus]='N'").Count + dtFeedBack.Select("[fb_CancStatus]='Y' AND [fb_ClosedStatus]='N'").Count
            Totval = Totval + iCount

            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & iCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Cancelled Feedbacks</div>           ")
            sb.AppendLine("     </div> ")

            iCount = dtAction.Select("[fb_ClosedStatus]='Y' AND [fb_PendStatus]='N'").Count + dtFeedBack.Select("[fb_ClosedStatus]='Y'").Count
            Totval = Totval + iCount

            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & iCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'>Closed Feedbacks</div>           ")
            sb.AppendLine("     </div> ")

            iCount = Totval
            sb.AppendLine("     <div class='SummaryMain'>                                        ")
            sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & iCount & "</div>")
            sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Feedbacks</b></div>  ")
            sb.AppendLine("     </div>")

            sb.AppendLine(" </div> ")
            ' The whole fragment is written once at the end, so an exception at any earlier point
            ' leaves the response empty apart from the log entry.
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim gen As New GenFunction
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name _
              & " , Exception: " & ex.Message _
               & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "EMR Insertion"
    ''' <summary>
    ''' Writes matching employees as links that call InsertDoctor with the name and the code. The
    ''' filter is a LIKE on the upper-cased word, with single quotes doubled and the word wrapped in
    ''' % so it matches anywhere in the name.
    ''' </summary>
    Private Sub EMR_EmployeeList(ByVal sWord As String)
        Dim objHouseKeepingBLL As HouseKeepingBLL = New HouseKeepingBLL
        Dim dt As New DataTable
        Dim Builder = New System.Text.StringBuilder
        Try

            Dim str As String = "  AND EMPMASTER.EMC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"

            dt = objHouseKeepingBLL.GetEmployee("PF", "", str)
            If dt.Rows.Count > 0 Then
                Builder.AppendLine("<Ul>")
            End If
            For Each _row As DataRow In dt.Rows
                ' The name and code are JavaScript-encoded and then HTML-attribute-encoded,
                ' because they sit in single-quoted script strings inside the double-quoted
                ' onclick attribute. The highlight uses the original sWord, which still matches
                ' the upper-cased search because the match ignores case.
                Builder.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(_row("EMPNAME").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(_row("EMPCODE").ToString())) & "');"">" & HighlightMatch(_row("EMPNAME").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                Builder.AppendLine("</Ul>")
            End If
            Response.Write(Builder.ToString())
        Catch ex As Exception
            Dim gen As New GenFunction
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name _
              & " , Exception: " & ex.Message _
               & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
#End Region

#Region "Patient Feedback Option"

    'When starts to type the option in Textbox it search relative option
    Private Sub FB_GetOptionList(ByVal sWord As String)
        ' Writes matching feedback options as links that call SelectOption with the option text
        ' and its serial number.
        Dim dtList As New DataTable
        Dim bllFeed As PatientFeedBackBLL = New PatientFeedBackBLL
        Dim Builder = New System.Text.StringBuilder
        Try
            Dim sWhere As String
            ' Single quotes in the typed word are doubled and the word is wrapped in %, so any
            ' option containing it matches.
            sWhere = " PFC_OPTION like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            dtList = bllFeed.GetOptions(sWhere)
            If dtList.Rows.Count > 0 And Not IsNothing(dtList) Then
                Builder.AppendLine("<Ul>")
            End If
            For Each _row As DataRow In dtList.Rows
                Builder.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectOption('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(_row("PFC_OPTION").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(_row("PFOP_SLNO").ToString())) & "');"">" & HighlightMatch(_row("PFC_OPTION").ToString(), sWord) & "</a></li>")
            Next
            If dtList.Rows.Count > 0 Then
                Builder.AppendLine("</Ul>")
            End If
            Response.Write(Builder.ToString())
        Catch ex As Exception
            Dim gen As New GenFunction
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name _
              & " , Exception: " & ex.Message _
               & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Produces the same output as HighlightMatches for the same input: encoded gaps, with each
    ''' case-insensitive literal match wrapped in a red span. An empty sWord likewise inserts an
    ''' empty span at every position.
    ''' </summary>
    Private Function HighlightMatch(ByVal text As String, ByVal sWord As String) As String
        Dim result As New System.Text.StringBuilder
        Dim pos As Integer = 0
        For Each m As Match In Regex.Matches(text, Regex.Escape(sWord), RegexOptions.IgnoreCase)
            result.Append(HttpUtility.HtmlEncode(text.Substring(pos, m.Index - pos)))
            result.Append("<span style='color:red'>" & HttpUtility.HtmlEncode(m.Value) & "</span>")
            pos = m.Index + m.Length
        Next
        ' This appends whatever follows the final match, or the whole encoded text when nothing
        ' matched.
        result.Append(HttpUtility.HtmlEncode(text.Substring(pos)))
        Return result.ToString()
    End Function

#End Region

End Class
