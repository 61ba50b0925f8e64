Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
