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

        Public Function GetEmployeeWiseDetails(ByVal strWhere As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
