Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPBillBLL
        ''' <summary>
        ''' The appointment bookings of hospital hoCode dated fromDate to toDate (whole days), cancelled
        ''' ones included, with the booked patient's photo, age, sex, nationality and phone and the
        ''' doctor's name; narrowed to doctor doCode, patient number ptNo and names containing ptName
        ''' (any case) where those are not empty. APBK_APPCONFIRM and APBK_APPARRIVALMARK are never
        ''' null ("N" when unset).
        ''' </summary>
        Public Function GetAppointmentDetails(ByVal hoCode As String, ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ptName As String) As DataTable
            Dim sql As String = "SELECT APPOINTMENTBOOKING.APBK_SLNO, APBK_APPHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_APPFROM, APBK_APPTOKEN," & _
                " APBK_PTNO, APBK_PTNAME, APBK_PTMOBILE, APBK_APPCANCEL, NVL(APBK_APPCONFIRM, 'N') APBK_APPCONFIRM," & _
                " NVL(APBK_APPARRIVALMARK, 'N') APBK_APPARRIVALMARK, APBK_APPSTANDBY, APBK_APPREMARKS, PATIENT.PTC_PATIENTIMAGENAME PATIENTPHOTO," & _
                " PATIENT.PTN_YEARAGE YEARAGE, PATIENT.PTN_MONTHAGE MONTHAGE, PATIENT.PTN_DAYAGE DAYAGE, PATIENT.PTC_SEX SEX, PATIENT.PTC_LOPHONE," & _
                " NATIONALITY.NCC_NATION NATIONALITY, DOCTOR.DOC_NAME FROM APPOINTMENTBOOKING" & _
                " LEFT JOIN PATIENT ON PATIENT.PT_NO = APPOINTMENTBOOKING.APBK_PTNO LEFT JOIN NATIONALITY ON NATIONALITY.NC_CODE = PATIENT.NC_CODE" & _
                " LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = APPOINTMENTBOOKING.APBK_DOCTORCODE" & _
                " WHERE APBK_APPHOSPITALCODE = ? AND TRUNC(APBK_APPDATE) BETWEEN ? AND ?"
            Dim values As New List(Of Object) From {hoCode, fromDate.Date, toDate.Date}
            If doCode <> "" Then
                sql &= " AND APBK_DOCTORCODE = ?"
                values.Add(doCode)
            End If
            If ptNo <> "" Then
                sql &= " AND APBK_PTNO = ?"
                values.Add(ptNo)
            End If
            If ptName <> "" Then
                sql &= " AND UPPER(APBK_PTNAME) LIKE '%' || UPPER(?) || '%'"
                values.Add(ptName)
            End If
            Return DataAccess.GetDataTable(sql, values.ToArray())
        End Function

        ''' <summary>
        ''' The out-patient visits dated fromDate to toDate (whole days), of doctor doCode when it is
        ''' not empty, with the patient, doctor, nationality, token, status and flag columns of the OP
        ''' lists; condition is appended to the WHERE clause as given (tables VISITDETL, PATIENT,
        ''' DOCTOR). PATIENTNAME is never null, and vsc_reopenstatus is "N" when unset.
        ''' </summary>
        Public Function GetOutPatientList(ByVal doCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal condition As String) As DataTable
            Dim sql As String = "SELECT VISITDETL.VSC_SLNO, VISITDETL.VSC_SLNOUNIQ, VISITDETL.PT_NO, VISITDETL.DO_CODE, VISITDETL.VSC_STATUS," & _
                " NVL(VISITDETL.VSC_REOPENSTATUS, 'N') VSC_REOPENSTATUS, VISITDETL.VSN_TOKEN, VISITDETL.VSN_SERIALNO, VISITDETL.VSC_FIRST, VISITDETL.VSC_ENT," & _
                " VISITDETL.VSD_DATE, VISITDETL.VSD_APPDATETIME, VISITDETL.CONSULTSTARTTIME, VISITDETL.INS_SLNO, VISITDETL.SCHEMECODE," & _
                " VISITDETL.EMERGENCY_VISIT, VISITDETL.BK_SLNO, VISITDETL.ADC_APPTYPE, VISITDETL.VSC_FOLLOWUP, PATIENT.PTC_PATIENTIMAGENAME PATIENTPHOTO," & _
                " SALUTATION.SAC_ALIAS, NVL(PATIENT.PTC_PTNAME, '') PATIENTNAME, PATIENT.PTN_YEARAGE, PATIENT.PTN_MONTHAGE MONTHAGE, PATIENT.PTN_DAYAGE DAYAGE, PATIENT.PTC_SEX," & _
                " PATIENT.PTC_MOBILE, PATIENT.EMERGENCY, PATIENT.PTTYPE, PATIENT.INFECTSTATUS, NATIONALITY.NCC_NATION NATIONALITY, DOCTOR.DOC_NAME" & _
                " FROM VISITDETL JOIN PATIENT ON PATIENT.PT_NO = VISITDETL.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE" & _
                " LEFT JOIN NATIONALITY ON NATIONALITY.NC_CODE = PATIENT.NC_CODE LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = VISITDETL.DO_CODE" & _
                " WHERE TRUNC(VISITDETL.VSD_DATE) BETWEEN ? AND ?"
            Dim values As New List(Of Object) From {fromDate.Date, toDate.Date}
            If doCode <> "" Then
                sql &= " AND VISITDETL.DO_CODE = ?"
                values.Add(doCode)
            End If
            Return DataAccess.GetDataTable(sql & condition, values.ToArray())
        End Function

        ''' <summary>
        ''' The clinic-wise new/old setting of hospital hoCode: "N" when a visit's new/old type is
        ''' read clinic-wise (VSC_FIRST); any other value, "" when unset, reads it from VSC_ENT.
        ''' </summary>
        Public Function GetClinicWiseNewOld(ByVal hoCode As String) As String
            Dim table As DataTable = DataAccess.GetDataTable("SELECT MHC_CLINICWISENEWOLD FROM HOSPITALMASTER WHERE MH_CODE = ?", hoCode)
            If table.Rows.Count = 0 Then Return ""
            Return table.Rows(0)(0).ToString()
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
                " PATIENT.PTC_PATIENTIMAGENAME, SALUTATION.SAC_ALIAS AS SA_CODE, PATIENT.PTC_PTNAME, NVL(OPRECEIPT.RPN_AMOUNT, 0) AS TOTAMOUNT, USERS.USC_NAME, OPRECEIPT.RPC_CANCEL" & _
                " FROM OPRECEIPT LEFT JOIN PATIENT ON PATIENT.PT_NO = OPRECEIPT.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE LEFT JOIN USERS ON USERS.US_CODE = OPRECEIPT.US_CODE" & _
                " WHERE OPRECEIPT.MH_CODE = ? AND TRUNC(OPRECEIPT.RPD_DATE) BETWEEN ? AND ? ORDER BY OPRECEIPT.RPD_DATE, OPRECEIPT.RPC_SLNO", mhCode, fromDate.Date, toDate.Date)
        End Function

        ''' <summary>
        ''' The OP refunds of hospital mhCode dated fromDate to toDate (whole days), with the patient,
        ''' type, cancel flag, net amount and tax and the name of the user who made them, in date order.
        ''' </summary>
        Public Function Get_BillRefundList(ByVal mhCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataAccess.GetDataTable("SELECT OPREFUND.PT_NO, OPREFUND.RFC_SLNO, OPREFUND.RPC_SLNO, OPREFUND.RF_NO, OPREFUND.RFD_DATE, NVL(OPREFUND.RFC_CACR, ' ') AS RFC_CACR," & _
                " PATIENT.PTC_PATIENTIMAGENAME, SALUTATION.SAC_ALIAS AS SA_CODE, PATIENT.PTC_PTNAME AS PTC_NAME, NVL(OPREFUND.RFN_NETAMT, 0) AS RFN_NETAMT," & _
                " NVL(OPREFUND.RFN_TOTTAX, 0) AS RFN_TOTTAX, USERS.USC_NAME, OPREFUND.RFC_CANCEL" & _
                " FROM OPREFUND LEFT JOIN PATIENT ON PATIENT.PT_NO = OPREFUND.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE LEFT JOIN USERS ON USERS.US_CODE = OPREFUND.US_CODE" & _
                " WHERE OPREFUND.MH_CODE = ? AND TRUNC(OPREFUND.RFD_DATE) BETWEEN ? AND ? ORDER BY OPREFUND.RFD_DATE, OPREFUND.RFC_SLNO", mhCode, fromDate.Date, toDate.Date)
        End Function

        ''' <summary>
        ''' Employees (EMPLOYMAST) with their scheme, designation, department and company, in name
        ''' order; strWhere is appended as given (terms that start with And, or "" for all).
        ''' </summary>
        Public Function GetEmployeeWiseDetails(ByVal strWhere As String) As DataTable
            Return DataAccess.GetDataTable("SELECT EMPLOYMAST.EMC_ALIAS, EMPLOYMAST.SC_CODE, SCHEME.SCC_DESC, EMPLOYMAST.EMC_NAME," & _
                " EMPLOYMAST.EMD_DOJ, DESIGNATION.DSC_DESC, EMPLOYMAST.EMN_AGEYRS, DEPARTMENT.DPC_DESC, COMPANY.COC_NAME" & _
                " FROM EMPLOYMAST LEFT JOIN SCHEME ON EMPLOYMAST.SC_CODE = SCHEME.SC_CODE" & _
                " LEFT JOIN DESIGNATION ON EMPLOYMAST.DS_CODE = DESIGNATION.DS_CODE" & _
                " LEFT JOIN DEPARTMENT ON EMPLOYMAST.DP_CODE = DEPARTMENT.DP_CODE" & _
                " LEFT JOIN COMPANY ON EMPLOYMAST.CO_CODE = COMPANY.CO_CODE" & _
                " WHERE 1 = 1 " & strWhere & " ORDER BY EMPLOYMAST.EMC_NAME")
        End Function
    End Class
End Namespace
