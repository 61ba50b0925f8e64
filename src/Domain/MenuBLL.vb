Namespace Cylaza.Mediware.CAS.Domain
    Public Class MenuBLL
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal parentCode As String) As DataTable
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
