Namespace Cylaza.Mediware.CAS.Domain
    Public Class HouseKeepingBLL
        Public Function GetEmployee(ByVal moduleCode As String, ByVal empCode As String, ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
