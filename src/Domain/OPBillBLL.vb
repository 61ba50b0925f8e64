Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPBillBLL
        Public Function GetAppointmentDetails(ByVal hoCode As String, ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ptName As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutPatientList(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetClinicWiseNewOld(ByVal hoCode As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetOPBill(ByVal strWhere As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDueCollectionDetailsForPrint(ByVal opcSlNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Get_BillList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Get_BillRefundList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Employees (EMPLOYMAST) with their scheme, designation, department and company, in name
        ''' order; strWhere is appended as given (terms that start with And, or "" for all), and a
        ''' missing join date reads as today.
        ''' </summary>
        Public Function GetEmployeeWiseDetails(ByVal strWhere As String) As DataTable
            Return DataAccess.GetDataTable("SELECT EMPLOYMAST.EMC_ALIAS, EMPLOYMAST.SC_CODE, SCHEME.SCC_DESC, EMPLOYMAST.EMC_NAME," & _
                " NVL(EMPLOYMAST.EMD_DOJ, TRUNC(SYSDATE)) AS EMD_DOJ, DESIGNATION.DSC_DESC, EMPLOYMAST.EMN_AGEYRS, DEPARTMENT.DPC_DESC, COMPANY.COC_NAME" & _
                " FROM EMPLOYMAST LEFT JOIN SCHEME ON EMPLOYMAST.SC_CODE = SCHEME.SC_CODE" & _
                " LEFT JOIN DESIGNATION ON EMPLOYMAST.DS_CODE = DESIGNATION.DS_CODE" & _
                " LEFT JOIN DEPARTMENT ON EMPLOYMAST.DP_CODE = DEPARTMENT.DP_CODE" & _
                " LEFT JOIN COMPANY ON EMPLOYMAST.CO_CODE = COMPANY.CO_CODE" & _
                " WHERE 1 = 1 " & strWhere & " ORDER BY EMPLOYMAST.EMC_NAME")
        End Function
    End Class
End Namespace
