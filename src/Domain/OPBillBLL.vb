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
                " PATIENT.PTN_YEARAGE YEARAGE, PATIENT.MONTHAGE, PATIENT.DAYAGE, PATIENT.PTC_SEX SEX, PATIENT.PTC_LOPHONE," & _
                " NATIONALITY.NAC_DESC NATIONALITY, DOCTOR.DOC_NAME FROM APPOINTMENTBOOKING" & _
                " LEFT JOIN PATIENT ON PATIENT.PT_NO = APPOINTMENTBOOKING.APBK_PTNO LEFT JOIN NATIONALITY ON NATIONALITY.NA_CODE = PATIENT.NA_CODE" & _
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
                " SALUTATION.SAC_ALIAS, NVL(PATIENT.PTC_PTNAME, '') PATIENTNAME, PATIENT.PTN_YEARAGE, PATIENT.MONTHAGE, PATIENT.DAYAGE, PATIENT.PTC_SEX," & _
                " PATIENT.PTC_MOBILE, PATIENT.EMERGENCY, PATIENT.PTTYPE, PATIENT.INFECTSTATUS, NATIONALITY.NAC_DESC NATIONALITY, DOCTOR.DOC_NAME" & _
                " FROM VISITDETL JOIN PATIENT ON PATIENT.PT_NO = VISITDETL.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE" & _
                " LEFT JOIN NATIONALITY ON NATIONALITY.NA_CODE = PATIENT.NA_CODE LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = VISITDETL.DO_CODE" & _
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
