Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalBLL
        ''' <summary>
        ''' Taxes whose description contains sWord (any case; "" lists all), with their percentage
        ''' TXN_SALPER, in description order.
        ''' </summary>
        Public Function GetTaxes(ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT TX_CODE, TXC_DESC, TXN_SALPER FROM TAX" & _
                " WHERE UPPER(TXC_DESC) LIKE '%' || UPPER(?) || '%' ORDER BY TXC_DESC", sWord)
        End Function
    End Class
End Namespace
