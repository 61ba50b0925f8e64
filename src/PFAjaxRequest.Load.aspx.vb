Imports System.Reflection
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class PFAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>The handler Subs that Action may name.</summary>
    Private Shared ReadOnly Handlers() As String = {
        "FB_GetFeedBacks", "FB_GetPendingFeedBacksForCancel", "FB_GetActionPendingList", "FB_GetPatientsList",
        "FB_GetPatientsForFbGeneration", "FB_GetOptionList", "OP_GetOp_App_List", "OP_BillingList",
        "OP_BillingRefundList", "OP_Search", "OP_RefundSearch", "OP_GetTPAName", "GetTaluk", "GetPrTaluk",
        "GetDepartment", "GetConsultDepartment", "InsuranceList", "SchemeList", "EMR_inOrganisationList",
        "EMR_EmployeeList", "GetTVRegionDetails", "GetTVDistrict", "GetOccupation", "GetBloodGroup", "GetAgent",
        "SearchEmployee", "GetTaxes"}

    ''' <summary>
    ''' Calls the handler Sub that the request value Action names, with each argument taken from the
    ''' request value named like its parameter; a missing value gets the parameter's Optional
    ''' default, or "". An unknown Action writes nothing.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim action As String = Request("Action")
        If Array.IndexOf(Handlers, action) < 0 Then Return
        objGenFun = New GenFunction
        decimalCount = (New SettingsBLL).GetHospitalSettings().HospitalDecimal
        Dim handler As MethodInfo = GetType(PFAjaxRequest).GetMethod(action, BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim args As New List(Of Object)
        For Each parameter As ParameterInfo In handler.GetParameters()
            Dim value As String = Request(parameter.Name)
            If value Is Nothing Then value = If(parameter.HasDefaultValue, CStr(parameter.DefaultValue), "")
            args.Add(value)
        Next
        handler.Invoke(Me, args.ToArray())
    End Sub
End Class
