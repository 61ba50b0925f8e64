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

        ''' <summary>
        ''' The OP bills matching strWhere (an Oracle condition on OPBILLMAST and PATIENT, appended as
        ''' given), with the patient, salutation, photo, doctor, amounts and cancel and split flags, in
        ''' bill date order.
        ''' </summary>
        Public Function GetOPBill(ByVal strWhere As String) As DataTable
            Return DataAccess.GetDataTable("SELECT OPBILLMAST.OPC_SLNO, OPBILLMAST.OP_NO, OPBILLMAST.OPD_DATE, OPBILLMAST.OP_VISTNO, OPBILLMAST.OPC_CACR," & _
                " OPBILLMAST.PT_NO, OPBILLMAST.DO_CODE, SALUTATION.SAC_ALIAS, PATIENT.PTC_PTNAME, PATIENT.PTC_PATIENTIMAGENAME AS PATIENTPHOTO," & _
                " DOCTOR.DOC_NAME, NVL(OPBILLMAST.OPN_PTPAYABLE, 0) AS PTPAYABLE, NVL(OPBILLMAST.OPN_CREDIT, 0) AS OPN_CREDIT," & _
                " NVL(OPBILLMAST.OPN_CRRECVD, 0) AS OPN_CRRECVD, NVL(OPBILLMAST.OPN_NETAMT, 0) AS OPN_NETAMT, OPBILLMAST.OPN_CANCEL," & _
                " NVL(OPBILLMAST.OPC_SPLIT, 'N') AS SPLIT" & _
                " FROM OPBILLMAST JOIN PATIENT ON PATIENT.PT_NO = OPBILLMAST.PT_NO" & _
                " LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = OPBILLMAST.DO_CODE" & _
                " WHERE " & strWhere & " ORDER BY OPBILLMAST.OPD_DATE, OPBILLMAST.OPC_SLNO")
        End Function

        ''' <summary>
        ''' The due collections made against the bill opcSlNo.
        ''' </summary>
        Public Function GetDueCollectionDetailsForPrint(ByVal opcSlNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DC_SLNO, NVL(DCN_AMOUNT, 0) AS DCN_AMOUNT FROM OPDUECOLLECTION WHERE OPC_SLNO = ? ORDER BY DC_SLNO", opcSlNo)
        End Function

        ''' <summary>
        ''' The OP receipts of hospital mhCode dated fromDate to toDate (whole days), with the patient,
        ''' type, cancel flag, amount and the name of the user who made them, in date order.
        ''' </summary>
        Public Function Get_BillList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetDataTable("SELECT OPRECEIPT.PT_NO, OPRECEIPT.RPC_SLNO, OPRECEIPT.RP_NO, OPRECEIPT.RPD_DATE, NVL(OPRECEIPT.RPC_CACR, ' ') AS RPC_CACR," & _
                " PATIENT.PTC_PATIENTIMAGENAME, PATIENT.SA_CODE, PATIENT.PTC_PTNAME, NVL(OPRECEIPT.RPN_AMOUNT, 0) AS TOTAMOUNT, USERS.USC_NAME, OPRECEIPT.RPC_CANCEL" & _
                " FROM OPRECEIPT LEFT JOIN PATIENT ON PATIENT.PT_NO = OPRECEIPT.PT_NO LEFT JOIN USERS ON USERS.US_CODE = OPRECEIPT.US_CODE" & _
                " WHERE OPRECEIPT.MH_CODE = ? AND TRUNC(OPRECEIPT.RPD_DATE) BETWEEN ? AND ? ORDER BY OPRECEIPT.RPD_DATE, OPRECEIPT.RPC_SLNO", mhCode, fromDate.Date, toDate.Date)
        End Function

        ''' <summary>
        ''' The OP refunds of hospital mhCode dated fromDate to toDate (whole days), with the patient,
        ''' type, cancel flag, net amount and tax and the name of the user who made them, in date order.
        ''' </summary>
        Public Function Get_BillRefundList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetDataTable("SELECT OPREFUND.PT_NO, OPREFUND.RFC_SLNO, OPREFUND.RPC_SLNO, OPREFUND.RF_NO, OPREFUND.RFD_DATE, NVL(OPREFUND.RFC_CACR, ' ') AS RFC_CACR," & _
                " PATIENT.PTC_PATIENTIMAGENAME, PATIENT.SA_CODE, PATIENT.PTC_PTNAME AS PTC_NAME, NVL(OPREFUND.RFN_NETAMT, 0) AS RFN_NETAMT," & _
                " NVL(OPREFUND.RFN_TOTTAX, 0) AS RFN_TOTTAX, USERS.USC_NAME, OPREFUND.RFC_CANCEL" & _
                " FROM OPREFUND LEFT JOIN PATIENT ON PATIENT.PT_NO = OPREFUND.PT_NO LEFT JOIN USERS ON USERS.US_CODE = OPREFUND.US_CODE" & _
                " WHERE OPREFUND.MH_CODE = ? AND TRUNC(OPREFUND.RFD_DATE) BETWEEN ? AND ? ORDER BY OPREFUND.RFD_DATE, OPREFUND.RFC_SLNO", mhCode, fromDate.Date, toDate.Date)
        End Function

        Public Function GetEmployeeWiseDetails(ByVal strWhere As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
