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

        Public Function GetOptions(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
