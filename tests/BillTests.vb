Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' OP_Search (OPBillBLL.GetOPBill, GetDueCollectionDetailsForPrint), OP_BillingList (Get_BillList),
''' OP_BillingRefundList (Get_BillRefundList) and OP_RefundSearch (OPConsolidateRefundBLL.searchRefund).
''' </summary>
Public Class BillTests
    ''' <summary>
    ''' Today and Yesterday are formatted as dd/MM/yyyy with the invariant culture, so the query
    ''' strings carry that day format whatever the machine's culture is. Being Shared ReadOnly, both
    ''' are fixed once when the class is first used, so a run that crosses midnight keeps the
    ''' earlier day.
    ''' </summary>
    Private Shared ReadOnly Today As String = Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    Private Shared ReadOnly Yesterday As String = Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)

    ''' <summary>OP_Search over today's bills of doctor B01, with the extra request values q.</summary>
    Private Shared Function Search(q As String) As String
        ' Every OP_Search here uses today as both ends of the range and doctor B01. q comes last,
        ' so a caller adds mode and filters, or passes an empty string, which leaves a trailing
        ' "&".
        Return Page($"Action=OP_Search&FromDate={Today}&ToDate={Today}&Docode=B01&{q}")
    End Function

    ''' <summary>The bill numbers that OP_Search lists in the plain grid, in order.</summary>
    Private Shared Function Bills(q As String) As String
        ' Bills always puts mode=S ahead of q. It joins every "OPB" plus digits found in the page,
        ' in page order, with single spaces; three rows give "OPB001 OPB002 OPB003". A bill number
        ' written twice in the grid would appear twice.
        Return String.Join(" ", Regex.Matches(Search("mode=S&" & q), "OPB\d+").Select(Function(m) m.Value))
    End Function

    <Fact>
    Public Sub OP_Search_S_lists_the_session_hospitals_bills_in_the_range_with_the_hospitals_decimals()
        Dim html = Search("mode=S")
        Assert.Contains("id='tblSearch'", html)
        Assert.Equal("OPB001 OPB002 OPB003", String.Join(" ", Regex.Matches(html, "OPB\d+").Select(Function(m) m.Value)))
        Assert.Contains("Mr. BRAVO ANIL</td>", html)
        Assert.Contains("Dr. BALA</td>", html)
        Assert.Contains("<td> Credit </td>", html)
        ' Amounts are matched as cell endings with two decimals, such as 1234.50 and 50.25.
        Assert.Contains(">1234.50</td>", html)
        Assert.Contains(">50.25</td>", html)
        ' Exactly one of today's listed bills may carry the cancelled legend.
        Assert.Single(Regex.Matches(html, "Cancelled RowLegend"))
        ' billno=NONE matches no bill, so the empty-grid text is expected.
        Assert.Contains("No Bills !", Search("mode=S&billno=NONE"))
        ' This changes shared data: B3's OPC_CACR becomes 'I', so its type cell should read
        ' "Inpatient Credit", followed by its B0003 patient cell. The Finally sets it to 'M' again
        ' even when the assertion fails, so later tests see the usual row.
        Sql("UPDATE OPBILLMAST SET OPC_CACR = 'I' WHERE OPC_SLNO = 'B3'")
        Try
            Assert.Matches("<td> Inpatient Credit </td>\s*<td>B0003</td>", Search("mode=S"))
        Finally
            Sql("UPDATE OPBILLMAST SET OPC_CACR = 'M' WHERE OPC_SLNO = 'B3'")
        End Try
    End Sub

    <Fact>
    Public Sub OP_Search_dashboard_has_photos_print_flags_and_the_summary_counts()
        ' With an empty q no mode is sent, and the dashboard layout with its heading, photos and
        ' summary comes back instead of the tblSearch grid.
        Dim html = Search("")
        Assert.Contains("<h1>BILL SEARCH</h1>", html)
        Assert.Contains("src='/Photos//PatientPhoto/b1.jpg'", html)
        Assert.Contains("data-ptno='B0002' data-docode='B01'", html)
        ' The data attributes are matched as one run, so their order in the markup matters.
        ' data-opppay is matched only up to "1234.5", so any further digits are not checked.
        Assert.Contains("data-opcslno='B1' data-split='N' data-due='N' data-opcancel='' data-opppay='1234.5", html)
        Assert.Contains("data-opcslno='B2' data-split='Y' data-due='Y'", html)
        ' B3 is expected without the split/due print flags that B1 and B2 carry.
        Assert.DoesNotContain("data-opcslno='B3' data-split", html)
        Assert.Equal(2, Regex.Matches(html, ">Billed<").Count)
        ' The four SummaryCount figures are read in page order and must be 1, 1, 1 and 3.
        Assert.Equal("1 1 1 3", String.Join(" ", Regex.Matches(html, "SummaryCount'>(\d+)<").Select(Function(m) m.Groups(1).Value)))
    End Sub

    <Fact>
    Public Sub OP_Search_branch_code_0_means_all_branches_and_a_code_narrows_to_it()
        ' Branch code 0 adds OPB005, a bill of branch BH2, to the three; BH2 alone narrows the
        ' list to it.
        Assert.Equal("OPB001 OPB002 OPB003 OPB005", Bills("mhCode=0"))
        Assert.Equal("OPB005", Bills("mhCode=BH2"))
    End Sub

    <Fact>
    Public Sub OP_Search_filters_on_bill_patient_and_name_and_0_means_none()
        Assert.Equal("OPB002", Bills("billno=OPB002"))
        ' A 0 in the bill, patient or name field means that filter is off.
        Assert.Equal("OPB001 OPB002 OPB003", Bills("billno=0&ptNo=0&ptName=0"))
        ' " b0002 ", with spaces and lower case, is still expected to find B0002's bill OPB002.
        Assert.Equal("OPB002", Bills("ptNo=%20b0002%20"))
        Assert.Equal("OPB003", Bills("ptName=BOLD"))
    End Sub

    <Fact>
    Public Sub OP_Search_amount_filter_needs_a_listed_operator_and_a_number()
        ' The operator and the number are URL-encoded. ">=" with "1,000.00" keeps only OPB001, so
        ' a thousands separator is accepted; "<" with 600 keeps only OPB002.
        Assert.Equal("OPB001", Bills("type=%3E%3D&net=1%2C000.00"))
        Assert.Equal("OPB002", Bills("type=%3C&net=600"))
        ' An operator outside the accepted set (LIKE) or an amount that is not a number (abc)
        ' leaves the amount filter off, so all three bills come back.
        Assert.Equal("OPB001 OPB002 OPB003", Bills("type=LIKE&net=500"))
        Assert.Equal("OPB001 OPB002 OPB003", Bills("type=%3D&net=abc"))
    End Sub

    <Fact>
    Public Sub OP_Search_filters_on_customer_and_bill_serial_and_select_means_none()
        Assert.Equal("OPB002", Bills("customer=BC1"))
        Assert.Equal("OPB002", Bills("billserial=BS2"))
        ' "--Select--" in either picker means no filter.
        Assert.Equal("OPB001 OPB002 OPB003", Bills("customer=--Select--&billserial=--Select--"))
    End Sub

    <Fact>
    Public Sub OP_BillingList_lists_the_hospitals_receipts_in_the_range_with_photos_under_WebImagePath()
        ' The receipt list takes mhcode with Fdate/Tdate from yesterday to today. RPB003 is
        ' expected to fall outside that range or branch.
        Dim html = Page($"Action=OP_BillingList&mhcode=BH1&Fdate={Yesterday}&Tdate={Today}")
        Assert.Contains("id='tblIpList'", html)
        Assert.Contains("RPB001", html)
        Assert.Contains("RPB002", html)
        Assert.Contains("RPB004", html)
        Assert.DoesNotContain("RPB003", html)
        Assert.Contains("<td> Cash </td>", html)
        Assert.Contains("<td> Credit </td>", html)
        Assert.Contains(">250.50</td>", html)
        Assert.Contains(">80.00</td>", html)
        Assert.Contains(">BUSER</td>", html)
        Assert.Contains("> Cancelled </td>", html)
        ' The doubled slash follows from joining the image path with "/PatientPhoto/", as the grid
        ' code does with WebImagePath.
        Assert.Contains("src='/Photos//PatientPhoto/b1.jpg'", html)
        Assert.Contains("Mr. BRAVO ANIL</td>", html)
    End Sub

    <Fact>
    Public Sub OP_BillingRefundList_lists_the_refunds_in_the_range_net_plus_tax()
        Dim html = Page($"Action=OP_BillingRefundList&mhcode=BH1&Fdate={Yesterday}&Tdate={Today}")
        Assert.Contains("RFB001", html)
        Assert.Contains("RFB002", html)
        Assert.DoesNotContain("RFB003", html)
        ' Refund amounts are net plus tax, so a refund shows as 118.00 while its tax cell shows
        ' 10.00.
        Assert.Contains(">118.00</td>", html)
        Assert.Contains(">10.00</td>", html)
        Assert.Contains("<td>" & Today & "</td>", html)
        Assert.Contains("<td> Complimentary </td>", html)
        Assert.Contains("> Unsettled </td>", html)
        Assert.Contains("src='/Photos//PatientPhoto/b1.jpg'", html)
        ' The apostrophe in the name must arrive HTML-encoded as &#39;.
        Assert.Contains("Ms. BETA D&#39;SOUZA</td>", html)
        ' A reversed range, from today back to yesterday, is expected to give the empty-list text
        ' rather than an error.
        Assert.Contains("No Bills Found", Page($"Action=OP_BillingRefundList&mhcode=BH1&Fdate={Today}&Tdate={Yesterday}"))
    End Sub

    <Fact>
    Public Sub OP_RefundSearch_lists_the_days_refunds_narrowed_by_refund_and_patient_number()
        ' Empty rfno and ptno mean no narrowing, so every refund of rfdate is listed except
        ' ROB003.
        Dim html = Page($"Action=OP_RefundSearch&rfdate={Today}&rfno=&ptno=")
        Assert.Contains("id='tblSearchrefund'", html)
        ' Each refund row shows the bill number it refunds, such as OPB001.
        Assert.Contains("<td  class='TAL'>OPB001</td>", html)
        Assert.Contains("ROB002", html)
        Assert.DoesNotContain("ROB003", html)
        Assert.Contains(">75.50</td>", html)
        Assert.Contains("Mr. BRAVO ANIL", html)
        Assert.Contains("Ms. BETA D&#39;SOUZA</td>", html)
        Assert.Single(Regex.Matches(html, ">Cancelled<"))
        ' Narrowing by refund number keeps ROB002 and drops ROB001; narrowing by patient below
        ' does the reverse.
        Dim byNo = Page($"Action=OP_RefundSearch&rfdate={Today}&rfno=ROB002&ptno=")
        Assert.Contains("ROB002", byNo)
        Assert.DoesNotContain("ROB001", byNo)
        Dim byPatient = Page($"Action=OP_RefundSearch&rfdate={Today}&rfno=&ptno=B0001")
        Assert.Contains("ROB001", byPatient)
        Assert.DoesNotContain("ROB002", byPatient)
        ' ROB003 is not among the day's refunds, so searching for it gives the empty-grid text.
        Assert.Contains("No Bills !", Page($"Action=OP_RefundSearch&rfdate={Today}&rfno=ROB003&ptno="))
    End Sub
End Class
