Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Registration look-ups: places, departments, insurance and the other masters the
    ''' registration pages search as the user types.
    ''' </summary>
    Public Class RegistrationBLL
        ''' <summary>
        ''' Taluks whose description contains sWord (any case), with their district and state, in
        ''' description order; at most count rows, or all of them when count is 0.
        ''' </summary>
        Public Function GetTaluk(ByVal sWord As String, ByVal count As Integer) As DataTable
            Dim sql As String = "SELECT TALUK.TK_CODE, TALUK.TKC_DESC, DISTRICT.DT_CODE, DISTRICT.DT_DESC, STATE.ST_CODE, STATE.ST_DESC" & _
                " FROM TALUK, DISTRICT, STATE WHERE TALUK.DT_CODE = DISTRICT.DT_CODE AND DISTRICT.ST_CODE = STATE.ST_CODE" & _
                " AND UPPER(TALUK.TKC_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY TALUK.TKC_DESC"
            Return GetFirstRows(sql, count, sWord)
        End Function

        ''' <summary>
        ''' Regions whose description contains sWord (any case), with their pin, taluk, district and
        ''' state, in description order; at most count rows, or all of them when count is 0.
        ''' </summary>
        Public Function GetRegionDetails(ByVal sWord As String, ByVal tkCode As String, ByVal count As Integer) As DataTable
            Dim sql As String = "SELECT REGION.RG_CODE, REGION.RGC_DESC, REGION.RGC_PIN, TALUK.TK_CODE, TALUK.TKC_DESC, DISTRICT.DT_CODE, DISTRICT.DT_DESC, STATE.ST_CODE, STATE.ST_DESC" & _
                " FROM REGION, TALUK, DISTRICT, STATE WHERE REGION.TK_CODE = TALUK.TK_CODE AND TALUK.DT_CODE = DISTRICT.DT_CODE AND DISTRICT.ST_CODE = STATE.ST_CODE" & _
                " AND UPPER(REGION.RGC_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY REGION.RGC_DESC"
            Return GetFirstRows(sql, count, sWord)
        End Function

        ''' <summary>
        ''' Districts whose description contains sWord (any case), with their state and the state's
        ''' nationality (empty when it has none), in description order; at most count rows, or all of
        ''' them when count is 0.
        ''' </summary>
        Public Function GetDistrict(ByVal sWord As String, ByVal count As Integer) As DataTable
            Dim sql As String = "SELECT DISTRICT.DT_CODE, DISTRICT.DT_DESC, STATE.ST_CODE, STATE.ST_DESC, NATIONALITY.NC_CODE, NATIONALITY.NCC_NATION" & _
                " FROM DISTRICT JOIN STATE ON DISTRICT.ST_CODE = STATE.ST_CODE LEFT JOIN NATIONALITY ON STATE.NC_CODE = NATIONALITY.NC_CODE" & _
                " WHERE UPPER(DISTRICT.DT_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY DISTRICT.DT_DESC"
            Return GetFirstRows(sql, count, sWord)
        End Function

        ''' <summary>Occupations whose description contains sWord (any case), in description order.</summary>
        Public Function GetOccupation(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT OC_CODE, OCC_DESC FROM OCCUPATION" & _
                " WHERE UPPER(OCC_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY OCC_DESC", sWord)
        End Function

        ''' <summary>Blood groups whose name contains sWord (any case), with their Rh type, in name order.</summary>
        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT BLOODGROUPCODE, BGRPNAME, BGC_RHTYPE FROM BLOODGROUP" & _
                " WHERE UPPER(BGRPNAME) LIKE '%' || UPPER(?) || '%' ORDER BY BGRPNAME", sWord)
        End Function

        ''' <summary>Agents whose name contains sWord (any case), in name order.</summary>
        Public Function GetAgent(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT AG_CODE, AGC_NAME FROM AGENT" & _
                " WHERE UPPER(AGC_NAME) LIKE '%' || UPPER(?) || '%' ORDER BY AGC_NAME", sWord)
        End Function

        ''' <summary>
        ''' TPAs whose name contains sWord (any case), with their scheme's code and description
        ''' (SCHEME), in name order.
        ''' </summary>
        Public Function GetTPANameOP(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT TPA.TPACODE, TPA.TPANAME, SCHEME.SCC_DESC AS SCHEME, TPA.TPASCHEMECODE" & _
                " FROM TPA LEFT JOIN SCHEME ON TPA.TPASCHEMECODE = SCHEME.SC_CODE" & _
                " WHERE UPPER(TPA.TPANAME) LIKE '%' || UPPER(?) || '%' ORDER BY TPA.TPANAME", sWord)
        End Function

        ''' <summary>
        ''' Departments of the hospital mhCode whose description contains sWord (any case), in
        ''' description order.
        ''' </summary>
        Public Function GetDoctorDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DP_CODE, DPC_DESC, DPC_PTNOSTARTCHAR FROM DEPARTMENT" & _
                " WHERE MH_CODE = ? AND UPPER(DPC_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY DPC_DESC", mhCode, sWord)
        End Function

        ''' <summary>
        ''' The consulting departments (DPC_CONSULTING 'Y') of the hospital mhCode whose description
        ''' contains sWord (any case), in description order.
        ''' </summary>
        Public Function GetConsultDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DP_CODE, DPC_DESC, DPC_PTNOSTARTCHAR FROM DEPARTMENT" & _
                " WHERE MH_CODE = ? AND DPC_CONSULTING = 'Y' AND UPPER(DPC_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY DPC_DESC", mhCode, sWord)
        End Function

        ''' <summary>
        ''' Insurance companies whose description contains sWord (any case), with their customer, in
        ''' description order; only those of the hospital mhCode unless it is "".
        ''' </summary>
        Public Function GetInsurance(ByVal sWord As String, ByVal mhCode As String) As DataTable
            Dim sql As String = "SELECT INSURANCE.IN_CODE, INSURANCE.INC_DESC, INSURANCE.ONLVALIDTN, INSURANCE.INC_COPAYDED_SPLIT, INSURANCE.INC_MEMIDFORMAT, CUSTOMER.CUC_NAME, INSURANCE.CU_CODE" & _
                " FROM INSURANCE LEFT JOIN CUSTOMER ON INSURANCE.CU_CODE = CUSTOMER.CU_CODE" & _
                " WHERE UPPER(INSURANCE.INC_DESC) LIKE '%' || UPPER(?) || '%'"
            If mhCode <> "" Then
                Return DataAccess.GetDataTable(sql & " AND INSURANCE.MH_CODE = ? ORDER BY INSURANCE.INC_DESC", sWord, mhCode)
            End If
            Return DataAccess.GetDataTable(sql & " ORDER BY INSURANCE.INC_DESC", sWord)
        End Function

        ''' <summary>
        ''' Schemes whose description contains sWord (any case), in description order; at most count
        ''' rows, or all of them when count is 0.
        ''' </summary>
        Public Function GetAllScheme(ByVal sWord As String, ByVal count As Integer) As DataTable
            Dim sql As String = "SELECT SC_CODE, SCC_DESC FROM SCHEME WHERE UPPER(SCC_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY SCC_DESC"
            Return GetFirstRows(sql, count, sWord)
        End Function

        ''' <summary>Insurance organisations whose name contains sWord (any case), in name order.</summary>
        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT ORGANISATIONCODE, ORGANISATION FROM INSURANCEORGANISATION" & _
                " WHERE UPPER(ORGANISATION) LIKE '%' || UPPER(?) || '%' ORDER BY ORGANISATION", sWord)
        End Function

        ''' <summary>
        ''' Runs the ordered search sql with its values, keeping the first count rows, or all of them
        ''' when count is 0.
        ''' </summary>
        Private Shared Function GetFirstRows(ByVal sql As String, ByVal count As Integer, ByVal ParamArray values() As Object) As DataTable
            If count > 0 Then
                Return DataAccess.GetDataTable(sql & " FETCH FIRST ? ROWS ONLY", values.Concat({CObj(count)}).ToArray())
            End If
            Return DataAccess.GetDataTable(sql, values)
        End Function
    End Class
End Namespace
