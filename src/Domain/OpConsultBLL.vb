Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Out-patient consultation: the consulting rooms and who is in them.
    ''' </summary>
    Public Class OpConsultBLL
        ''' <summary>
        ''' The consulting rooms of hospital hoCode and OPD opdCode in code order, with CRC_ENGAGED
        ''' "Y" or "N" (never null: a room with no flag is free).
        ''' </summary>
        Public Function OProoms(ByVal hoCode As String, ByVal opdCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CRC_CODE, CRC_DESC, CRC_ALIAS, NVL(CRC_ENGAGED, 'N') CRC_ENGAGED FROM CONSULTROOM" & _
                " WHERE MH_CODE = ? AND OPDC_CODE = ? ORDER BY CRC_CODE", hoCode, opdCode)
        End Function

        ''' <summary>
        ''' The visit in consulting room roomCode: PT_NO, DO_CODE and VSC_SLNO; no row when the room
        ''' holds no visit.
        ''' </summary>
        Public Function GetPatDocDetails(ByVal roomCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT VISITDETL.PT_NO, VISITDETL.DO_CODE, VISITDETL.VSC_SLNO FROM CONSULTROOM, VISITDETL" & _
                " WHERE CONSULTROOM.VSC_SLNO = VISITDETL.VSC_SLNO AND CONSULTROOM.CRC_CODE = ?", roomCode)
        End Function

        ''' <summary>
        ''' The patient ptNo: PTC_PTNAME and the salutation SAC_DESC.
        ''' </summary>
        Public Function Pat_details(ByVal ptNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT PATIENT.PT_NO, SALUTATION.SAC_DESC, PATIENT.PTC_PTNAME FROM PATIENT" & _
                " LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE WHERE PATIENT.PT_NO = ?", ptNo)
        End Function

        ''' <summary>
        ''' The doctor doCode: DOC_NAME.
        ''' </summary>
        Public Function doc_details(ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DO_CODE, DOC_NAME FROM DOCTOR WHERE DO_CODE = ?", doCode)
        End Function
    End Class
End Namespace
