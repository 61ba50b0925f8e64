Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL
        ''' <summary>
        ''' The patient number as typed, in the form it is stored in: trimmed and upper-case.
        ''' </summary>
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            Return ptNo.Trim().ToUpperInvariant()
        End Function
    End Class
End Namespace
