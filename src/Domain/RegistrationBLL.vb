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
            If count > 0 Then
                Return DataAccess.GetDataTable(sql & " FETCH FIRST ? ROWS ONLY", sWord, count)
            End If
            Return DataAccess.GetDataTable(sql, sWord)
        End Function

        Public Function GetRegionDetails(ByVal sWord As String, ByVal tkCode As String, ByVal count As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDistrict(ByVal sWord As String, ByVal count As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOccupation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAgent(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTPANameOP(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetConsultDepartments(ByVal mhCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsurance(ByVal sWord As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAllScheme(ByVal sWord As String, ByVal count As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
