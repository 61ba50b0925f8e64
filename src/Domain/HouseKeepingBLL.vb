Namespace Cylaza.Mediware.CAS.Domain
    Public Class HouseKeepingBLL
        ''' <summary>
        ''' Employee codes and names (EMPCODE, EMPNAME) from the employee master, named EMPMASTER in
        ''' the query, in name order; condition is appended as given (terms that start with AND).
        ''' moduleCode names the calling module and narrows nothing.
        ''' </summary>
        Public Function GetEmployee(ByVal moduleCode As String, ByVal empCode As String, ByVal condition As String) As DataTable
            Return DataAccess.GetDataTable("SELECT EMPMASTER.EM_CODE AS EMPCODE, EMPMASTER.EMC_NAME AS EMPNAME FROM EMPLOYMAST EMPMASTER" & _
                " WHERE 1 = 1 " & condition & " ORDER BY EMPMASTER.EMC_NAME")
        End Function
    End Class
End Namespace
