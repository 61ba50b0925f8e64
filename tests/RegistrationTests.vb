''' <summary>
''' The registration and master look-ups of PFAjaxRequest's Lookups, FeedBackActions, BillingLists and
''' DepartmentsAndInsurance parts, each through its BLL member (data: tests/data/registration.sql).
''' </summary>
Public Class RegistrationTests
    <Fact>
    Public Sub GetTVRegionDetails_lists_the_matching_regions_with_taluk_district_and_state()
        ' The ctrl value comes back as the last argument of every InsertRegion call.
        Dim html = Page("Action=GetTVRegionDetails&sWord=fair&ctrl=txtRg")
        Assert.StartsWith("<Ul>", html)
        ' The arguments run region code and name, a six-digit number, then the taluk, district and
        ' state, each as a code followed by a name, then ctrl.
        Assert.Contains("InsertRegion('R1','Fairlands','636016','RT1','Omalur','RS1','Salem North','RTN','Tamil Nadu','txtRg');", html)
        Assert.Contains("InsertRegion('R2','Fairview'", html)
        Assert.DoesNotContain("Hasthampatti", html)
        Assert.Contains("<span style='color:red'>Fair</span>lands", html)
    End Sub

    <Fact>
    Public Sub GetTVDistrict_lists_the_matching_districts_with_state_and_nationality()
        Dim html = Page("Action=GetTVDistrict&sWord=salem&ctrl=txtDt")
        Assert.Contains("InsertDistrict('RS1','Salem North','RTN','Tamil Nadu','R1','Indian','txtDt');", html)
        Assert.Contains("InsertDistrict('RS2','Salem South'", html)
        Assert.DoesNotContain("Vellore", html)
    End Sub

    <Fact>
    Public Sub GetOccupation_GetBloodGroup_and_GetAgent_list_the_matching_rows()
        Dim html = Page("Action=GetOccupation&sWord=teach&ctrl=c")
        Assert.Contains("InsertOccupation('Teacher','R1','c');", html)
        Assert.Contains("InsertOccupation('Teaching Assistant','R2','c');", html)
        Assert.DoesNotContain("Farmer", html)
        html = Page("Action=GetBloodGroup&sWord=a&ctrl=c")
        Assert.Contains("InsertBloodGroup('A+','R1','POS','c');", html)
        Assert.Contains("InsertBloodGroup('AB-','R2','NEG','c');", html)
        Assert.DoesNotContain("O+", html)
        ' "a%2B" decodes to "a+", and the whole "A+" is highlighted, so the plus is matched as a
        ' literal character.
        Assert.Contains("<span style='color:red'>A+</span></a>", Page("Action=GetBloodGroup&sWord=a%2B&ctrl=c"))
        html = Page("Action=GetAgent&sWord=ravi")
        Assert.Contains("InsertAgent('Ravi Agencies','R1');", html)
        Assert.Contains("InsertAgent('Ravi Travels','R2');", html)
        Assert.DoesNotContain("Suresh", html)
    End Sub

    <Fact>
    Public Sub GetTaxes_lists_matches_an_empty_word_lists_all_and_no_rows_say_so_only_for_an_empty_word()
        ' GetTaxes takes its control id as ctrlId, not ctrl.
        Dim html = Page("Action=GetTaxes&sWord=gst&ctrlId=txtTax")
        Assert.Contains("InsertTax('R1','GST 5%','5.00','txtTax');", html)
        Assert.Contains("InsertTax('R2','GST 12%','12.00','txtTax');", html)
        Assert.DoesNotContain("Service Cess", html)
        html = Page("Action=GetTaxes&sWord=&ctrlId=t")
        Assert.Contains("InsertTax('R3','Service Cess','1.50','t');", html)
        Assert.Contains("InsertTax('R1','GST 5%'", html)
        ' A word that matches nothing gives an empty body even while the table still has rows.
        Assert.Equal("", Page("Action=GetTaxes&sWord=zzq&ctrlId=t"))
        ' TAX is copied aside first, so the Finally block can refill it even when an assertion
        ' fails. The site and every other test read this same database.
        Sql("CREATE TABLE TAX_R AS SELECT * FROM TAX")
        Try
            Sql("DELETE FROM TAX")
            ' Once the table is empty, only an empty word gets the "No data found." item. A search
            ' word still gets an empty body.
            Assert.Contains("<li>No data found.</li>", Page("Action=GetTaxes&sWord=&ctrlId=t"))
            Assert.Equal("", Page("Action=GetTaxes&sWord=gst&ctrlId=t"))
        Finally
            Sql("INSERT INTO TAX SELECT * FROM TAX_R")
            Sql("DROP TABLE TAX_R")
        End Try
    End Sub

    ''' <summary>
    ''' Code and name are URL-escaped because they may hold spaces, as "ravi menon" does. The
    ''' single-letter type is passed as it is.
    ''' </summary>
    Private Shared Function SearchEmployee(empCode As String, empName As String, type As String) As String
        Return Page($"Action=SearchEmployee&empCode={Uri.EscapeDataString(empCode)}&empName={Uri.EscapeDataString(empName)}&type={type}")
    End Function

    <Fact>
    Public Sub SearchEmployee_writes_the_grid_of_the_matching_employees()
        ' Type "A" with an empty code and the name "ravi" matches names that contain the word.
        ' That gives RAVI MENON and ANIL RAVI but not RANI KUMAR.
        Dim html = SearchEmployee("", "ravi", "A")
        Assert.StartsWith("<div id='divEmployeeGrid'", html)
        ' The code cell also carries hidden inputs whose data attributes hold the scheme code and
        ' description for the row.
        Assert.Contains("<td class='TAL W2'>RE002<input id='hidSccode' type='hidden'  data-sccode='R1'", html)
        Assert.Contains("data-sccdesc='Gold Plan'", html)
        Assert.Contains("<td>RAVI MENON </td>", html)
        ' 15/01/2020 can only be day/month/year, because the second field is 01 and the first is
        ' 15.
        Assert.Contains("<td>15/01/2020</td>", html)
        Assert.Contains("<td>Staff Nurse<input id='emnage' type='hidden'  data-emnage='41'", html)
        Assert.Contains("<td>Cardiology</td>", html)
        Assert.Contains("<td>Riverside Hospitals</td>", html)
        Assert.Contains("ANIL RAVI", html)
        Assert.DoesNotContain("RANI KUMAR", html)
        Assert.Contains("No employee !", SearchEmployee("", "zzq", "A"))
    End Sub

    <Fact>
    Public Sub SearchEmployee_matches_contains_exact_starts_and_ends_on_alias_and_name()
        ' RAVI MENON's code RE002 contains "re" but its name lacks "kumar", so code and name
        ' conditions must both hold.
        Dim html = SearchEmployee("re", "kumar", "A")
        Assert.Contains("RANI KUMAR", html)
        Assert.DoesNotContain("RAVI MENON", html)
        ' Type "X" needs the whole name to match, ignoring case. So "ravi menon" finds RAVI MENON
        ' but not ANIL RAVI.
        html = SearchEmployee("", "ravi menon", "X")
        Assert.Contains("RAVI MENON", html)
        Assert.DoesNotContain("ANIL RAVI", html)
        html = SearchEmployee("re001", "", "X")
        Assert.Contains("RANI KUMAR", html)
        Assert.DoesNotContain("RAVI MENON", html)
        ' Type "S" matches the start of the name: "ra" finds RANI and RAVI, while ANIL RAVI only
        ' contains it.
        html = SearchEmployee("", "ra", "S")
        Assert.Contains("RANI KUMAR", html)
        Assert.Contains("RAVI MENON", html)
        Assert.DoesNotContain("ANIL RAVI", html)
        html = SearchEmployee("", "ravi", "E")
        Assert.Contains("ANIL RAVI", html)
        Assert.DoesNotContain("RAVI MENON", html)
        ' Type "E" also applies to the code. RX100 ends in "00"; RE001 does not.
        html = SearchEmployee("00", "", "E")
        Assert.Contains("RX100", html)
        Assert.DoesNotContain("RE001", html)
    End Sub

    <Fact>
    Public Sub SearchEmployee_with_no_search_lists_all()
        ' Both an empty search and an unrecognised type "Q" with values filled in return every
        ' employee.
        For Each html In {SearchEmployee("", "", "A"), SearchEmployee("re001", "ravi", "Q")}
            Assert.Contains("RANI KUMAR", html)
            Assert.Contains("RAVI MENON", html)
            Assert.Contains("ANIL RAVI", html)
            Assert.Contains("<td>10/03/2023</td>", html)
        Next
    End Sub

    <Fact>
    Public Sub EMR_EmployeeList_and_FB_GetOptionList_list_the_matching_names()
        ' InsertDoctor takes the name first and the code second, the reverse of most other calls
        ' here.
        Dim html = Page("Action=EMR_EmployeeList&sWord=ravi")
        Assert.Contains("InsertDoctor('ANIL RAVI','R03');", html)
        Assert.Contains("InsertDoctor('RAVI MENON','R02');", html)
        Assert.DoesNotContain("RANI KUMAR", html)
        html = Page("Action=FB_GetOptionList&sWord=excel")
        Assert.Contains("SelectOption('EXCELLENT FOOD','R2');", html)
        Assert.Contains("SelectOption('EXCELLENT SERVICE','R1');", html)
        Assert.DoesNotContain("POOR", html)
    End Sub

    <Fact>
    Public Sub OP_GetTPAName_lists_the_matching_TPAs_with_their_scheme()
        Dim html = Page("Action=OP_GetTPAName&sWord=medi")
        Assert.Contains("InsertTPAName('R1','MediLink TPA','Gold Plan','R1');", html)
        ' A TPA with no scheme still gets both scheme arguments, as empty strings.
        Assert.Contains("InsertTPAName('R2','MediPlus TPA','','');", html)
        Assert.DoesNotContain("CareFirst", html)
    End Sub

    <Fact>
    Public Sub GetDepartment_lists_the_hospitals_departments_with_ctrlId_only_when_given()
        ' mhCode picks the hospital. CARDIO LAB is left out even though its name contains the
        ' word.
        Dim html = Page("Action=GetDepartment&mhCode=RH1&sWord=cardi")
        Assert.Contains("InsertDepartment('CARDIOLOGY','R1','C');", html)
        Assert.Contains("InsertDepartment('CARDIO REHAB','R3','R');", html)
        Assert.Contains("<span style='color:red'>Cardi</span>ology", html)
        Assert.DoesNotContain("NEUROLOGY", html)
        Assert.DoesNotContain("CARDIO LAB", html)
        ' Only when ctrlId is given does it become a fourth argument of InsertDepartment.
        html = Page("Action=GetDepartment&mhCode=RH1&sWord=cardi&ctrlId=txtDep")
        Assert.Contains("InsertDepartment('CARDIOLOGY','R1','C','txtDep');", html)
        Assert.Contains("InsertDepartment('CARDIAC SURGERY','R2','S','txtDep');", html)
        ' "(ent" is matched literally in the middle of "Ear (ENT)", so the match is not limited to
        ' the start of the name.
        Assert.Contains("Ear <span style='color:red'>(ENT</span>)</a>", Page("Action=GetDepartment&mhCode=RH1&sWord=(ent"))
    End Sub

    <Fact>
    Public Sub GetConsultDepartment_lists_only_consulting_departments_and_KR2_calls_InsertDepartment2()
        ' CARDIO REHAB, listed by GetDepartment, is absent here, which shows the consulting filter
        ' at work.
        Dim html = Page("Action=GetConsultDepartment&mhCode=RH1&sWord=cardi")
        Assert.Contains("InsertDepartment('CARDIOLOGY','R1','C');", html)
        Assert.Contains("InsertDepartment('CARDIAC SURGERY','R2','S');", html)
        Assert.DoesNotContain("CARDIO REHAB", html)
        Assert.DoesNotContain("CARDIO LAB", html)
        ' With sFrom=KR2 every row uses InsertDepartment2, and no plain InsertDepartment( call
        ' remains.
        html = Page("Action=GetConsultDepartment&mhCode=RH1&sWord=cardi&sFrom=KR2")
        Assert.Contains("InsertDepartment2('CARDIOLOGY','R1','C');", html)
        Assert.DoesNotContain("InsertDepartment(", html)
    End Sub

    <Fact>
    Public Sub InsuranceList_lists_the_matching_insurers_with_customer_of_the_hospital_or_all()
        ' The parameter here is spelled mhcode in lowercase. Only R1 has customer fields filled;
        ' the others get three empty strings.
        Dim html = Page("Action=InsuranceList&sWord=starlit&mhcode=RH1")
        Assert.Contains("InsertInsurance('R1','Starlit Health','Y','N','AA9999','Northwind Corp','R1');", html)
        Assert.Contains("InsertInsurance('R2','Starlit Life','N','Y','','','');", html)
        Assert.Contains("InsertInsurance('R5','Starlit O\u0027Brien','N','N','','','');", html)
        Assert.DoesNotContain("Unity", html)
        Assert.DoesNotContain("Starlit Mutual", html)
        ' Starlit Mutual is hidden when mhcode=RH1 is given but listed when mhcode is left out.
        Assert.Contains("InsertInsurance('R4','Starlit Mutual'", Page("Action=InsuranceList&sWord=starlit"))
    End Sub

    <Fact>
    Public Sub SchemeList_and_EMR_inOrganisationList_list_the_matching_rows()
        Dim html = Page("Action=SchemeList&sWord=gold")
        Assert.Contains("InsertScheme('R1','Gold Plan');", html)
        Assert.Contains("InsertScheme('R2','Gold Plus');", html)
        Assert.Contains("InsertScheme('R4','Gold\u0027s Choice');", html)
        Assert.DoesNotContain("Silver", html)
        html = Page("Action=EMR_inOrganisationList&sWord=contoso")
        Assert.Contains("InsertinOrganisation('R1','Contoso Health');", html)
        Assert.Contains("InsertinOrganisation('R2','Contoso Care');", html)
        Assert.Contains("InsertinOrganisation('R4','Contoso\u0027s Clinic');", html)
        Assert.DoesNotContain("Fabrikam", html)
    End Sub
End Class
