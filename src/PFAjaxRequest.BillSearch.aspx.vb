' Builds an HTML fragment listing outpatient bills that match the search filters, and writes it
' straight to the response for the page's script to insert. OP_Search parses the date range and
' assembles an SQL WHERE fragment from the arguments, the session's HoCode and the request's
' Docode. It passes that fragment to OPBillBLL.GetOPBill, then reads hospital settings for the
' number of decimals and the photo path. Mode "S" renders a compact grid with payable, credit and
' received columns. Any other mode renders a spaced dashboard table with photos, edit and print
' buttons, a due lookup for each bill and a summary panel of counts.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Text
Imports System.Web
Partial Class PFAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns nothing and writes its HTML to Response. For billno, ptNo and ptName, an empty or
    ''' blank value or "0" means no filter. For customer and billserial, an empty value or
    ''' "--Select--" means no filter. An empty mode gives the dashboard layout, and mhCode selects
    ''' the mh_code branch below.
    ''' </summary>
    Private Sub OP_Search(ByVal FromDate As String, ByVal ToDate As String, ByVal billno As String, ByVal ptNo As String, ByVal ptName As String _
                                   , ByVal type As String, ByVal net As String, ByVal customer As String, ByVal billserial As String, Optional ByVal mode As String = "", Optional ByVal mhCode As String = "")
        Dim gen As New GenFunction
        Dim FDate As Date
        Dim TDate As Date
        Dim strHTML As New StringBuilder
        ' Counts the rendered rows. It also serves as the serial number printed in each row and
        ' decides whether the "No Bills !" row is added.
        Dim i As Integer = 0
        ' Accumulates the WHERE fragment. The mh_code clause ends in "and", and the date clause is
        ' always appended right after it, so every later clause must start with " and " to keep
        ' the SQL well formed.
        Dim strWhere As String = ""
        Dim bll As New SettingsBLL
        Dim HospitalSettings As New HospitalSettingsDto
        Dim objOPBillBLL As New OPBillBLL
        Dim objPatientBLL As New PatientBLL
        Try

            Dim ds As New DataTable

            ' An empty FromDate skips parsing. Text that does not fit dd/MM/yyyy, such as a month
            ' above 12, falls back to today instead of raising an error.
            If FromDate = "" Then
            Else
                If gen.ConvertToDate(FromDate, FDate, "dd/MM/yyyy") = False Then
                    FDate = Date.Today
                Else
                End If
            End If
            ' An unparsable ToDate falls back to FDate, so the search covers a single day. An
            ' empty ToDate takes the open-ended branch further down.
            If ToDate = "" Then
            Else
                If gen.ConvertToDate(ToDate, TDate, "dd/MM/yyyy") = False Then
                    TDate = FDate
                Else
                End If
            End If
            ' Three cases. A code other than "0" filters by that code, with single quotes doubled.
            ' "0" adds no clause, so every mh_code matches. An empty code filters by the session's
            ' HoCode.
            If mhCode <> "" And mhCode <> "0" Then
                strWhere = strWhere & "   OPBILLMAST.mh_code ='" & Replace(mhCode, "'", "''") & "' and  "
            ElseIf mhCode = "0" Then
            Else
                strWhere = strWhere & "   OPBILLMAST.mh_code ='" & Session("HoCode") & "' and  "
            End If
            ' With no ToDate the range is open-ended from FDate. Otherwise BETWEEN runs from
            ' midnight of FDate to 23:59:59 of TDate, so bills made late on the last day are still
            ' included. Invariant culture keeps the text in step with the 'dd/MM/yyyy' mask given
            ' to TO_DATE, whatever the server's culture.
            If ToDate = "" Then
                strWhere = strWhere + " OPBILLMAST.OPD_DATE >= TO_DATE ('" + FDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy')"
            Else

                strWhere = strWhere & " OPBILLMAST.OPD_DATE " + "BETWEEN TO_DATE ('" + FDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "',  'dd/MM/yyyy') " + " And TO_DATE ('" + TDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " 23:59:59',  'dd/MM/yyyy hh24:mi:ss')  "
            End If
            ' Bill number needs an exact match. Quotes are doubled so a value containing an
            ' apostrophe stays inside the literal.
            If billno.ToString.Trim.Length > 0 And billno.ToString <> "0" Then
                strWhere = strWhere + " and OPBILLMAST.OP_NO ='" & Replace(billno, "'", "''") & "'  "
            End If

            ' The entered number first goes through PatientNumberConvert, and the result is
            ' matched as a substring with %...% on both sides.
            If ptNo.ToString.Trim.Length > 0 And ptNo.ToString <> "0" Then
                ptNo = objPatientBLL.PatientNumberConvert(ptNo.Trim())
                strWhere = strWhere + " and OPBILLMAST.PT_NO Like ('%" & Replace(ptNo, "'", "''") & "%')  "
            End If

            ' Matches the name as a substring. The pattern is upper-cased inside the SQL by Upper.
            If ptName.ToString.Trim.Length > 0 And ptName.ToString <> "0" Then
                strWhere = strWhere + " and PATIENT.PTC_PTNAME Like Upper('%" & Replace(ptName, "'", "''") & "%')  "
            End If


            ' The operator must be one of the seven listed, and net must parse as an invariant
            ' decimal; otherwise no amount clause is added. Only the parsed number, not the raw
            ' text, reaches the SQL. Example: type ">=" and net "1,500.50" parse to 1500.50
            ' because NumberStyles.Number allows thousands separators, giving " and
            ' OPBILLMAST.OPN_NETAMT >= 1500.50 ".
            If type.ToString.Trim.Length > 0 And net.ToString <> "" Then
                Dim netAmount As Decimal
                If Array.IndexOf(New String() {"=", "<", ">", "<=", ">=", "<>", "!="}, type.Trim) >= 0 AndAlso Decimal.TryParse(net, NumberStyles.Number, CultureInfo.InvariantCulture, netAmount) Then
                    strWhere = strWhere + " and OPBILLMAST.OPN_NETAMT " & type & " " & netAmount.ToString(CultureInfo.InvariantCulture) & " "
                End If
            End If
            ' "--Select--" is the unselected value of the customer choice and adds no filter.
            If customer.ToString.Trim.Length > 0 And customer.ToString <> "--Select--" Then
                strWhere = strWhere + " and OPBILLMAST.Cu_Code = '" & Replace(customer, "'", "''") & "' "
            End If
            If billserial.ToString.Trim.Length > 0 And billserial.ToString <> "--Select--" Then
                strWhere = strWhere + " and OPBILLMAST.Bl_Code = '" & Replace(billserial, "'", "''") & "' "
            End If
            ' The doctor filter comes from the raw request rather than a parameter. Both a missing
            ' key and a blank value are ignored.
            If Not IsNothing(Request("Docode")) Then
                If Request("Docode").ToString.Trim.Length > 0 Then
                    strWhere = strWhere + " and OPBILLMAST.Do_Code = '" & Replace(Request("Docode"), "'", "''") & "' "
                End If
            End If
            ' Every column read below (OPD_DATE, OP_VISTNO, OP_NO, OPC_SLNO, OPC_CACR, PT_NO,
            ' SAC_ALIAS, PTC_PTNAME, Doc_Name, the amounts, OPN_CANCEL, and in the dashboard
            ' PATIENTPHOTO, DO_CODE and Split) must be in the returned table. A missing one throws
            ' and ends in the Catch block with nothing written.
            ds = objOPBillBLL.GetOPBill(strWhere)
            ' HospitalDecimal sets the decimal places of every amount shown. WebImagePath is the
            ' base for patient photo URLs.
            HospitalSettings = bll.GetHospitalSettings()

            ' "S" selects the compact grid. Any other value, including the empty default, selects
            ' the dashboard layout with its summary panel.
            If mode = "S" Then
                strHTML.AppendLine("<div id='divConsoleGrid' class='LGShadow' >")
                strHTML.AppendLine("   	<div id='divConsoleGridDetails' style='Height:100%' >")
                strHTML.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable datatable' id='tblSearch' >")
                strHTML.AppendLine("    <thead>")
                strHTML.AppendLine("      <tr role='row' >")
                strHTML.AppendLine("       <th  class='TAL W2 hd'>Sl# </th>")
                strHTML.AppendLine("       <th  class='TAL hd'>Bill Date</th>")
                strHTML.AppendLine("        <th  class='TAL hd'>Bill#</th>")
                strHTML.AppendLine("        <th  class='TAL hd'>Type</th>")
                strHTML.AppendLine("        <th  class='TAL hd'> Patient ID</th>")
                strHTML.AppendLine("        <th  class='TAL hd'> Patient Name</th>")
                strHTML.AppendLine("        <th  class='TAL hd'> Doctor</th>")
                strHTML.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Patient Payable</th>")
                strHTML.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Credit</th>")
                strHTML.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Credit Received</th>")
                strHTML.AppendLine("        <th  class='TAR W10 hd' style='text-align: right;'> Amount</th>")
                strHTML.AppendLine("        <th  class='TAL hd'style='padding-left:10px'>Status</th>")
                strHTML.AppendLine("      </tr>")
                strHTML.AppendLine("     </thead>")
                strHTML.AppendLine("     <tbody >")
                i = 0
                For Each REC As DataRow In ds.Rows
                    i = i + 1
                    strHTML.AppendLine("<tr>")
                    strHTML.AppendLine("<td class='TAL W2'>" & i & "</td>")

                    ' OPD_DATE goes through its string form and CDate, which parses with the
                    ' current culture, before being reformatted as dd/MM/yyyy. The hidden inputs
                    ' carry the visit and bill serials in data attributes for the client script to
                    ' read from the row.
                    strHTML.AppendLine("<td>" + CDate(REC("OPD_DATE").ToString()).ToString("dd/MM/yyyy") + " <input id='vscslno' type='hidden'  data-vscslno='" & HtmlText(REC("OP_VISTNO")) & "' class ='noclass' /></td>")

                    strHTML.AppendLine("<td>" & HtmlText(REC("OP_NO")) & " <input id='opcslno' type='hidden'  data-opcslno='" & HtmlText(REC("OPC_SLNO")) & "' class ='noclass' value='" & HtmlText(REC("OPC_SLNO")) & "' />   </td>")
                    ' Every bill gets one type cell, empty for no OPC_CACR or an unknown code, so
                    ' the later cells stay under their headers.
                    If Not IsDBNull(REC("OPC_CACR")) Then
                        ' Maps the one-letter bill type to a label: O OP Credit, C Cash, R Credit,
                        ' M Complimentary, I Inpatient Credit. The same codes drive the summary
                        ' counts in the other layout.
                        Select Case REC("OPC_CACR").ToString
                            Case "O"
                                strHTML.AppendLine("<td> OP Credit </td>")
                            Case "C"
                                strHTML.AppendLine("<td> Cash  </td>")
                            Case "R"
                                strHTML.AppendLine("<td> Credit </td>")
                            Case "M"
                                strHTML.AppendLine("<td> Complimentary </td>")
                            Case "I"
                                strHTML.AppendLine("<td> Inpatient Credit </td>")
                            Case Else
                                strHTML.AppendLine("<td></td>")
                        End Select
                    Else
                        strHTML.AppendLine("<td></td>")
                    End If
                    strHTML.AppendLine("<td>" & HtmlText(REC("PT_NO")) & "</td>")
                    ' Dots are stripped from SAC_ALIAS before exactly one ". " is added, so an
                    ' alias stored as "Mr." still shows as "Mr. NAME" without a doubled dot.
                    strHTML.AppendLine("<td style='  text-overflow: ellipsis;max-width: 150px;'  class='TAL'>" + HtmlText(REC("SAC_ALIAS").ToString.Replace(".", "")) + ". " & HtmlText(REC("PTC_PTNAME")) & "</td>")
                    strHTML.AppendLine("<td style='  text-overflow: ellipsis;max-width: 150px;' class='TAL'>Dr. " & HtmlText(REC("Doc_Name")) & "</td>")
                    ' FormatNumber uses HospitalDecimal digits, and its last argument
                    ' (TriState.False) turns off digit grouping. For example, 1234.5 with two
                    ' decimals shows as "1234.50".
                    strHTML.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(REC("PTPAYABLE"), HospitalSettings.HospitalDecimal, , , TriState.False) & "</td>")
                    strHTML.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(REC("OPN_CREDIT"), HospitalSettings.HospitalDecimal, , , TriState.False) & "</td>")
                    strHTML.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(REC("OPN_CRRECVD"), HospitalSettings.HospitalDecimal, , , TriState.False) & "</td>")
                    strHTML.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(REC("OPN_NETAMT"), HospitalSettings.HospitalDecimal, , , TriState.False) & "</td>")
                    ' Only OPN_CANCEL "C" shows a status. Every other value leaves the cell empty
                    ' so the row keeps twelve cells.
                    If REC("OPN_CANCEL").ToString = "C" Then
                        strHTML.AppendLine("<td><div class='Cancelled RowLegend'>Cancelled</div></td>")
                    Else
                        strHTML.AppendLine("<td></td>")
                    End If
                    strHTML.AppendLine("</tr>")
                Next
                ' i is still 0 only when the table had no rows, so the placeholder appears only
                ' for an empty result.
                If i = 0 Then
                    strHTML.AppendLine("<tr>")
                    strHTML.AppendLine("<td colspan='22' style='text-align:center'>No Bills !</td>")
                    strHTML.AppendLine("</tr>")
                End If
                strHTML.AppendLine("        </tbody></table>")
                strHTML.AppendLine("    </div>")
                ' The whole grid is written in one call at the end, so an exception earlier in the
                ' method leaves the response without a partial table.
                Response.Write(strHTML.ToString)
            Else
                strHTML.AppendLine("<div id='DivDashBoardOP' class='LGShadow'  >")
                strHTML.AppendLine("   <h1>BILL SEARCH</h1>")
                strHTML.AppendLine("   	<div id='DivOutPatListPending' style='Height:100%;    overflow: hidden;' >")
                strHTML.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting1' >")
                strHTML.AppendLine("    <thead>")
                strHTML.AppendLine("      <tr>")
                ' Spacer headers alternate with data headers. Each data row below must emit its
                ' cells in the same order, or values drift under the wrong header.
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th align='center'>Sl#</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th>Bill Date</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th>Bill#</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th>Bill Type </th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th>Patient ID</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th>Patient Name</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th>Doctor</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th  style='text-align:right;'> Amount</th>")
                strHTML.AppendLine("        <th style='width:5px'>&nbsp;&nbsp;</th>")
                strHTML.AppendLine("        <th  style='width:5px;text-align:right;'></th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp</th>")
                strHTML.AppendLine("        <th>&nbsp;&nbsp</th>")
                strHTML.AppendLine("      </tr>")
                strHTML.AppendLine("     </thead>")
                strHTML.AppendLine("     <tbody >")
                i = 0
                ' Same row loop as the "S" grid, with a 5px spacer cell between each pair of data
                ' cells.
                For Each REC As DataRow In ds.Rows
                    i = i + 1
                    strHTML.AppendLine("<tr>")
                    strHTML.AppendLine("<td style='width:5px' ></td>")
                    strHTML.AppendLine("<td>" & i & "</td>")
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    strHTML.AppendLine("<td>" + CDate(REC("OPD_DATE").ToString()).ToString("dd/MM/yyyy") + " <input id='vscslno' type='hidden'  data-vscslno='" & HtmlText(REC("OP_VISTNO")) & "' class ='noclass' /></td>")
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    strHTML.AppendLine("<td>" & HtmlText(REC("OP_NO")) & " <input id='opcslno' type='hidden'  data-opcslno='" & HtmlText(REC("OPC_SLNO")) & "' class ='noclass' value='" & HtmlText(REC("OPC_SLNO")) & "' />   </td>")
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    ' As in the "S" grid, every bill gets one type cell.
                    If Not IsDBNull(REC("OPC_CACR")) Then
                        Select Case REC("OPC_CACR").ToString
                            Case "O"
                                strHTML.AppendLine("<td> OP Credit </td>")
                            Case "C"
                                strHTML.AppendLine("<td> Cash  </td>")
                            Case "R"
                                strHTML.AppendLine("<td> Credit </td>")
                            Case "M"
                                strHTML.AppendLine("<td> Complimentary </td>")
                            Case "I"
                                strHTML.AppendLine("<td> Inpatient Credit </td>")
                            Case Else
                                strHTML.AppendLine("<td></td>")
                        End Select
                    Else
                        strHTML.AppendLine("<td></td>")
                    End If
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    strHTML.AppendLine("<td>" & HtmlText(REC("PT_NO")) & "</td>")
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    ' This cell stays open across the photo branch and is closed by the name line
                    ' after it, so the image and the name share one cell.
                    strHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                    ' With no photo, a placeholder image is used and also carries data-docode. A
                    ' stored photo name is appended under PatientPhoto in WebImagePath, and the
                    ' whole URL is HTML-encoded.
                    If IsDBNull(REC("PATIENTPHOTO")) Then
                        strHTML.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient' class='PLink' data-ptno='" & HtmlText(REC("PT_NO")) & "' data-docode='" & HtmlText(REC("DO_CODE")) & "'/>")
                    Else
                        strHTML.AppendLine("<img src='" & HtmlText(HospitalSettings.WebImagePath & "/PatientPhoto/" & Convert.ToString(REC("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient' class='PLink' data-ptno='" & HtmlText(REC("PT_NO")) & "'/>")
                    End If

                    strHTML.AppendLine(HtmlText(REC("SAC_ALIAS").ToString.Replace(".", "")) + ". " & HtmlText(REC("PTC_PTNAME")) & "</td>")
                    strHTML.AppendLine("<td style='width:5px'></td>")

                    ' A null doctor gives an empty cell; unlike the "S" grid, no "Dr." prefix is
                    ' added.
                    If Not IsDBNull(REC("Doc_Name")) Then
                        strHTML.AppendLine("<td>" & HtmlText(REC("Doc_Name")) & "</td>")
                    Else
                        strHTML.AppendLine("<td></td>")
                    End If
                    strHTML.AppendLine("        <td>&nbsp;&nbsp;</td>")
                    strHTML.AppendLine("<td class='CBillTd' style='text-align:right;'>" & FormatNumber(REC("OPN_NETAMT"), HospitalSettings.HospitalDecimal, , , TriState.False) & "</td>")
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    ' Non-cancelled bills show a "Billed" legend here, where the "S" grid shows an
                    ' empty cell.
                    If REC("OPN_CANCEL").ToString = "C" Then
                        strHTML.AppendLine("<td><div class='Cancelled RowLegend'>Cancelled</div></td>")
                    Else
                        strHTML.AppendLine("<td><div class='Consulted RowLegend'>Billed</div></td>")
                    End If
                    ' added due payments
                    strHTML.AppendLine("<td style='width:5px'></td>")
                    ' Runs one extra query for each bill, keyed by OPC_SLNO. dueprint is "Y" when
                    ' any due collection row exists and travels to the client as data-due on the
                    ' print button.
                    Dim dspay As New DataTable
                    Dim dueprint As String
                    dspay = objOPBillBLL.GetDueCollectionDetailsForPrint(REC("OPC_SLNO"))
                    If dspay.Rows.Count > 0 Then
                        dueprint = "Y"
                    Else
                        dueprint = "N"
                    End If
                    ' Cancelled bills get two empty button cells and no edit or print images.
                    ' Otherwise the Split flag decides data-split, and the print button also
                    ' carries the serial, cancel flag and patient payable for the client's print
                    ' handler.
                    If REC("OPN_CANCEL").ToString = "C" Then
                        strHTML.AppendLine("<td  class ='btnclass'>")
                        strHTML.AppendLine("<td  class ='btnclass'>")
                    ElseIf REC("Split").ToString = "Y" Then
                        strHTML.AppendLine("<td  class ='btnclass'>  <img id='btnEdit' src='../img/Edit.png' CssClass ='btnclass'  alt='' title ='Edit Bill' />")
                        strHTML.AppendLine("<td  class ='btnclass'>  <img id='btnPrint' src='../img/print.png' CssClass ='btnclass'  alt='' title ='Print Bill' data-opcslno='" & HtmlText(REC("OPC_SLNO")) & "' data-split='Y' data-due='" & dueprint & "' data-opcancel='" & HtmlText(REC("OPN_CANCEL")) & "' data-opppay='" & HtmlText(REC("PTPAYABLE")) & "' />")
                    Else
                        strHTML.AppendLine("<td  class ='btnclass'>  <img id='btnEdit' src='../img/Edit.png' CssClass ='btnclass'  alt='' title ='Edit Bill' />")
                        strHTML.AppendLine("<td  class ='btnclass'>  <img id='btnPrint' src='../img/print.png' CssClass ='btnclass'  alt='' title ='Print Bill' data-opcslno='" & HtmlText(REC("OPC_SLNO")) & "' data-split='N' data-due='" & dueprint & "' data-opcancel='" & HtmlText(REC("OPN_CANCEL")) & "' data-opppay='" & HtmlText(REC("PTPAYABLE")) & "'/>")
                    End If
                    strHTML.AppendLine("</tr>")
                Next
                If i = 0 Then
                    strHTML.AppendLine("<tr>")
                    strHTML.AppendLine("<td colspan='22' style='text-align:center'>No Bills !</td>")
                    strHTML.AppendLine("</tr>")
                End If
                strHTML.AppendLine("        </tbody></table>")
                strHTML.AppendLine("    </div>")

                ' The WHERE fragment is not needed once the bill table has been built.
                strWhere = ""
                Dim count As Integer
                strHTML.AppendLine("         <div id='DivRightSummary' class='LGShadow'  style='height: 464px;'>                  ")
                strHTML.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                strHTML.AppendLine("      <!-- Summary Values and Notes -->                               ")
                ' DataTable.Select counts rows with each type code in the table already loaded,
                ' without another query. Bills with codes O or I, or with no code, are counted
                ' only in Total Bills.
                count = ds.Select("[OPC_CACR]='M'").Count
                strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
                strHTML.AppendLine("     	<div class='SummaryCount'>" & count & "</div>")
                strHTML.AppendLine("         <div class='SummaryNote'>Complimentary Bills</div>          ")
                strHTML.AppendLine("     </div>")
                count = ds.Select("[OPC_CACR]='R'").Count
                strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
                strHTML.AppendLine("     	<div class='SummaryCount'>" & count & "</div>")
                strHTML.AppendLine("         <div class='SummaryNote'>Credit Bills</div>              ")
                strHTML.AppendLine("     </div>")
                count = ds.Select("[OPC_CACR]='C'").Count
                strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
                strHTML.AppendLine("     	<div class='SummaryCount'>" & count & "</div>")
                strHTML.AppendLine("         <div class='SummaryNote'>Cash Bills</div>           ")
                strHTML.AppendLine("     </div> ")
                ' Total Bills is every row returned, cancelled ones included, so it can exceed the
                ' sum of the three type counts.
                count = ds.Rows.Count
                strHTML.AppendLine("     <div class='SummaryMain'>                                        ")
                strHTML.AppendLine("     	<div class='SummaryCount'>" & count & "</div>")
                strHTML.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Bills</b></div>  ")
                strHTML.AppendLine("     </div>")


                strHTML.AppendLine(" </div> ")
                ' Table and summary panel leave in one write, so the client receives both or,
                ' after an exception, neither.
                Response.Write(strHTML.ToString)
            End If
        Catch ex As Exception
            ' Failures are only logged, with the method name, the message and the raw URL. The
            ' caller receives an empty response body instead of an error page.
            Dim oGenFunction As New GenFunction
            oGenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
