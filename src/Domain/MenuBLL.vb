Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' The menus and menu rights of the signed-in user.
    ''' </summary>
    Public Class MenuBLL
        ''' <summary>
        ''' The menu entries of module moduleCode and type menuType that the user userCode holds in
        ''' hospital hoCode, with their CMENU_UNIQUEID (for example ALLOW_MARK_ARRIVAL). userName and
        ''' parentCode are not used: the callers pass the signed-in user's name and "".
        ''' </summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal parentCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT MENUMASTER.CMENU_CODE, MENUMASTER.CMENU_UNIQUEID FROM MENUMASTER, USERMENURIGHTS" & _
                " WHERE MENUMASTER.CMENU_CODE = USERMENURIGHTS.CMENU_CODE AND USERMENURIGHTS.MH_CODE = ? AND USERMENURIGHTS.US_CODE = ?" & _
                " AND MENUMASTER.CMENU_MODULE = ? AND MENUMASTER.CMENU_TYPE = ?", hoCode, userCode, moduleCode, menuType)
        End Function
    End Class
End Namespace
