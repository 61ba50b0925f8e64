Namespace Cylaza.Mediware.CAS.Domain
    Public Class DoctorBLL
    End Class
End Namespace
