Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientFeedBackBLL
        Public Function GetFeedBackList(ByVal userCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal mode As String, ByVal ptNo As String, ByVal filter As String, ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInPatientListFrontDesk(ByVal fromDate As Object, ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutPatientList(ByVal fromDate As Object, ByVal condition As String) As DataTable
            Throw New NotImplementedException()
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
