Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientFeedBackBLL
        ''' <summary>
        ''' The feedbacks of type "I" (in-patient) or "O" (out-patient) dated fromDate to toDate, with
        ''' the patient, the form, the Y/N status flags (fb_PendStatus, fb_ActionStatus, fb_CancStatus,
        ''' fb_ClosedStatus) and rights: 'true' when one of the feedback's detail rows belongs to a
        ''' group that userCode's employee has in PFGROUPRIGHTS. mode: "PendingAll" the ones still
        ''' open (neither cancelled nor closed), "ActionPending" those with detail rows awaiting
        ''' action, any other mode beginning with "P" (such as "PAll") the pending ones, "" or "All"
        ''' all of them. ptNo, where given, narrows to that patient. Unless filter is "NoFilter", an
        ''' in-patient list holds discharged admissions only. A non-empty condition is ANDed in as
        ''' given; the feedback master is alias A.
        ''' </summary>
        Public Function GetFeedBackList(ByVal userCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal mode As String, ByVal ptNo As String, ByVal filter As String, ByVal condition As String) As DataTable
            Dim sql As String = "SELECT A.PFB_SLNO fb_pfbSlNo, A.FBF_SLNO fb_formSlNo, A.PT_NO fb_PtNo, A.IP_NO fb_IpNo, A.PFC_TYPE fb_Type," & _
                " SALUTATION.SAC_ALIAS fb_AliasName, PATIENT.PTC_PTNAME fb_PtName, PATIENT.PTN_YEARAGE YearAge, PATIENT.PTN_MONTHAGE MonthAge," & _
                " PATIENT.PTN_DAYAGE DayAge, NVL(PATIENT.PTC_SEX, 'O') Sex, PATIENT.PTC_MOBILE fb_PtMob, PATIENT.PTC_PATIENTIMAGENAME PATIENTPHOTO," & _
                " TO_CHAR(A.PFD_DATE, 'DD/MM/YYYY') fb_editDate, TO_CHAR(A.ADMN_DATE, 'DD/MM/YYYY') fb_AdmnDate, TO_CHAR(A.DISC_DATE, 'DD/MM/YYYY') fb_DiscDate," & _
                " TO_CHAR(CASE WHEN A.PFC_TYPE = 'I' THEN A.DISC_DATE ELSE A.CONS_DATE END, 'DD/MM/YYYY') consultOrDischDate," & _
                " NVL(PFBFORM.FBC_FORMNAME, ' ') FBC_FORMNAME, NVL(A.PFC_PENDSTATUS, 'N') fb_PendStatus, NVL(A.PFC_ACTIONSTATUS, 'N') fb_ActionStatus," & _
                " NVL(A.PFC_CANCSTATUS, 'N') fb_CancStatus, NVL(A.PFC_CLOSEDSTATUS, 'N') fb_ClosedStatus," & _
                " CASE WHEN EXISTS (SELECT 1 FROM PFBDETL, PFGROUPRIGHTS, USEREMPLINK WHERE PFBDETL.PFB_SLNO = A.PFB_SLNO AND PFGROUPRIGHTS.GR_CODE = PFBDETL.GR_CODE" & _
                " AND USEREMPLINK.EM_CODE = PFGROUPRIGHTS.EM_CODE AND USEREMPLINK.US_CODE = ?) THEN 'true' ELSE 'false' END rights" & _
                " FROM PFBMAST A JOIN PATIENT ON PATIENT.PT_NO = A.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE LEFT JOIN PFBFORM ON PFBFORM.FBF_SLNO = A.FBF_SLNO" & _
                " WHERE A.PFC_TYPE = ? AND TRUNC(A.PFD_DATE) BETWEEN ? AND ?"
            Dim values As New List(Of Object) From {userCode, type, fromDate.Date, toDate.Date}
            If mode = "PendingAll" Then
                sql &= " AND NVL(A.PFC_CANCSTATUS, 'N') = 'N' AND NVL(A.PFC_CLOSEDSTATUS, 'N') = 'N'"
            ElseIf mode = "ActionPending" Then
                sql &= " AND EXISTS (SELECT 1 FROM PFBDETL WHERE PFBDETL.PFB_SLNO = A.PFB_SLNO AND PFBDETL.PFB_ACTION_STATUS = 'N')"
            ElseIf mode.StartsWith("P") Then
                sql &= " AND A.PFC_PENDSTATUS = 'Y'"
            End If
            If ptNo <> "" Then
                sql &= " AND A.PT_NO = ?"
                values.Add(ptNo)
            End If
            If type = "I" AndAlso filter <> "NoFilter" Then sql &= " AND A.DISC_DATE IS NOT NULL"
            If condition <> "" Then sql &= " AND " & condition
            Return DataAccess.GetDataTable(sql & " ORDER BY A.PFD_DATE, A.PFB_SLNO", values.ToArray())
        End Function

        ''' <summary>
        ''' Admitted patients with bed, room type, doctor, admission and discharge dates (dd/MM/yyyy
        ''' text) and count, the feedbacks already taken for the admission. condition, which begins
        ''' with AND, holds the date and rights filters on IPADMISS and BED; fromDate, a Date or the
        ''' page's raw dd/MM/yyyy text (possibly ""), is the day those filters are built for.
        ''' </summary>
        Public Function GetInPatientListFrontDesk(ByVal fromDate As Object, ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT IPADMISS.PT_NO, PATIENT.PTC_PATIENTIMAGENAME PatientPhoto, PATIENT.PTC_PTNAME PatientName," & _
                " (SELECT COUNT(*) FROM PFBMAST WHERE PFBMAST.IP_NO = IPADMISS.IP_NO) count, PATIENT.PTN_YEARAGE, PATIENT.PTN_MONTHAGE, PATIENT.PTN_DAYAGE," & _
                " NVL(PATIENT.PTC_SEX, 'O') PTC_SEX, PATIENT.PTC_MOBILE, DOCTOR.DOC_NAME DoctorName, IPADMISS.IP_NO, BED.BDC_DESC BedNo, ROOMTYPE.RTC_DESC RoomType," & _
                " TO_CHAR(IPADMISS.IPD_DATE, 'DD/MM/YYYY') AdmitDate, TO_CHAR(IPADMISS.IPD_DISC, 'DD/MM/YYYY') DiscDate" & _
                " FROM IPADMISS JOIN PATIENT ON PATIENT.PT_NO = IPADMISS.PT_NO LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = IPADMISS.DO_CODE" & _
                " LEFT JOIN BED ON BED.BD_CODE = IPADMISS.BD_CODE LEFT JOIN ROOMTYPE ON ROOMTYPE.RT_CODE = BED.RT_CODE" & _
                " WHERE 1 = 1 " & condition & " ORDER BY IPADMISS.IPD_DATE, IPADMISS.IP_NO")
        End Function

        ''' <summary>
        ''' OP visits of the day visitDate, which condition (beginning with AND) filters on
        ''' visitdetl, PATIENT and DOCTOR: as GetOutPatientList(condition, "").
        ''' </summary>
        Public Function GetOutPatientList(ByVal visitDate As Date, ByVal condition As String) As DataTable
            Return GetOutPatientList(condition, "")
        End Function

        ''' <summary>
        ''' OP visits with patient, doctor, department, token, status and count, the feedbacks
        ''' already taken for the visit; VSD_DATE comes as dd-MM-yyyy text and VISIT as the arrival
        ''' time. condition and moreCondition, each "" or beginning with AND, are appended as given
        ''' and may name visitdetl, PATIENT and DOCTOR.
        ''' </summary>
        Public Function GetOutPatientList(ByVal condition As String, ByVal moreCondition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT visitdetl.VSC_SLNO, visitdetl.VSC_STATUS, visitdetl.VSC_FIRST, visitdetl.VSN_TOKEN, visitdetl.DO_CODE," & _
                " TO_CHAR(visitdetl.VSD_DATE, 'DD-MM-YYYY') VSD_DATE, TO_CHAR(visitdetl.VSD_DATE, 'HH12:MI AM') VISIT, PATIENT.PT_NO," & _
                " PATIENT.PTC_PATIENTIMAGENAME PATIENTPHOTO, SALUTATION.SAC_ALIAS, PATIENT.PTC_PTNAME PatientName, PATIENT.PTN_YEARAGE," & _
                " PATIENT.PTN_MONTHAGE MONTHAGE, PATIENT.PTN_DAYAGE DAYAGE, NVL(PATIENT.PTC_SEX, 'O') PTC_SEX, NATIONALITY.NCC_NATION Nationality," & _
                " DOCTOR.DOC_NAME DoctorName, DEPARTMENT.DPC_DESC Department, (SELECT COUNT(*) FROM PFBMAST WHERE PFBMAST.VSC_SLNO = visitdetl.VSC_SLNO) count" & _
                " FROM visitdetl JOIN PATIENT ON PATIENT.PT_NO = visitdetl.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE LEFT JOIN NATIONALITY ON NATIONALITY.NC_CODE = PATIENT.NC_CODE" & _
                " LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = visitdetl.DO_CODE LEFT JOIN SPECIALITY ON SPECIALITY.SP_CODE = DOCTOR.SP_CODE" & _
                " LEFT JOIN DEPARTMENT ON DEPARTMENT.DP_CODE = SPECIALITY.DP_CODE" & _
                " WHERE 1 = 1 " & condition & " " & moreCondition & " ORDER BY visitdetl.VSD_DATE, visitdetl.VSC_SLNO")
        End Function

        ''' <summary>
        ''' Feedback options (PFOP_SLNO, PFC_OPTION) that meet condition, a predicate appended as
        ''' given after WHERE, in option order.
        ''' </summary>
        Public Function GetOptions(ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT PFOP_SLNO, PFC_OPTION FROM PFOPTION WHERE " & condition & " ORDER BY PFC_OPTION")
        End Function
    End Class
End Namespace
