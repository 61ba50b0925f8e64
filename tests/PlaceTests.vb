''' <summary>GetTaluk and GetPrTaluk (PFAjaxRequest.BillingLists.aspx.vb) through RegistrationBLL.GetTaluk.</summary>
Public Class PlaceTests
    <Fact>
    Public Sub GetTaluk_lists_the_matching_taluks_with_district_and_state()
        ' The lowercase word "ko" matches "Kochi" and "Kothamangalam", so matching ignores case.
        ' Each InsertTaluk call passes the taluk, district and state in that order, each as a code
        ' followed by a name.
        Dim html = Page("Action=GetTaluk&sWord=ko")
        Assert.StartsWith("<Ul>", html)
        Assert.Contains("InsertTaluk('T01','Kochi','EKM','Ernakulam','KL','Kerala');", html)
        Assert.Contains("InsertTaluk('T02','Kothamangalam','EKM','Ernakulam','KL','Kerala');", html)
        Assert.DoesNotContain("Aluva", html)
        ' The highlight wraps the matched start in the spelling the data row uses ("Ko"), not the
        ' typed "ko".
        Assert.Contains("<span style='color:red'>Ko</span>chi", html)
    End Sub

    <Fact>
    Public Sub GetTaluk_with_no_match_writes_nothing_but_with_an_empty_word_lists_all()
        ' With no match, GetTaluk returns an empty body with no list wrapper. An empty word
        ' applies no filter.
        Assert.Equal("", Page("Action=GetTaluk&sWord=zz"))
        Dim html = Page("Action=GetTaluk&sWord=")
        Assert.Contains("InsertTaluk('T03','Aluva'", html)
        Assert.Contains("InsertTaluk('T01','Kochi'", html)
    End Sub

    <Fact>
    Public Sub GetPrTaluk_lists_the_matches_with_InsertPrTaluk_and_no_match_says_no_data()
        Dim html = Page("Action=GetPrTaluk&sWord=KO")
        Assert.Contains("InsertPrTaluk('T01','Kochi','EKM','Ernakulam','KL','Kerala');", html)
        Assert.Contains("InsertPrTaluk('T02','Kothamangalam'", html)
        Assert.DoesNotContain("Aluva", html)
        ' Unlike GetTaluk, GetPrTaluk answers a miss with a "No Data Found" text.
        Assert.Contains("No Data Found", Page("Action=GetPrTaluk&sWord=zz"))
    End Sub

    <Fact>
    Public Sub An_unknown_action_writes_nothing()
        Assert.Equal("", Page("Action=NoSuchHandler&sWord=ko"))
        ' HtmlText, given only a value, returns an empty body just as an unknown action does.
        Assert.Equal("", Page("Action=HtmlText&value=ko"))
    End Sub
End Class
