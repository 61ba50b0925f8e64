Namespace Cylaza.Mediware.CAS.Domain
    Public Class OPConsolidateRefundBLL
        ''' <summary>
        ''' The consolidated OP refunds made on refundDate, narrowed to refund number rfNo and patient
        ''' number ptNo where they are given, with the bill number, patient, type, amount and cancel
        ''' flag, in refund order.
        ''' </summary>
        Public Function searchRefund(ByVal refundDate As Date, ByVal rfNo As String, ByVal ptNo As String) As DataTable
            Dim sql As String = "SELECT OPBILLMAST.OP_NO AS BILLNO, OPCONSREFUND.RO_NO, OPCONSREFUND.ROC_SLNO, OPCONSREFUND.ROD_DATE, OPCONSREFUND.ROC_CACR," & _
                " OPCONSREFUND.PT_NO, SALUTATION.SAC_ALIAS, PATIENT.PTC_PTNAME, NVL(OPCONSREFUND.RON_NETAMT, 0) AS RON_NETAMT, OPCONSREFUND.ROC_CANCEL" & _
                " FROM OPCONSREFUND LEFT JOIN OPBILLMAST ON OPBILLMAST.OPC_SLNO = OPCONSREFUND.OPC_SLNO" & _
                " LEFT JOIN PATIENT ON PATIENT.PT_NO = OPCONSREFUND.PT_NO LEFT JOIN SALUTATION ON SALUTATION.SA_CODE = PATIENT.SA_CODE" & _
                " WHERE TRUNC(OPCONSREFUND.ROD_DATE) = ?"
            Dim values As New List(Of Object) From {refundDate.Date}
            If Not String.IsNullOrEmpty(rfNo) Then
                sql &= " AND OPCONSREFUND.RO_NO = ?"
                values.Add(rfNo)
            End If
            If Not String.IsNullOrEmpty(ptNo) Then
                sql &= " AND OPCONSREFUND.PT_NO = ?"
                values.Add(ptNo)
            End If
            Return DataAccess.GetDataTable(sql & " ORDER BY OPCONSREFUND.ROD_DATE, OPCONSREFUND.ROC_SLNO", values.ToArray())
        End Function
    End Class
End Namespace
