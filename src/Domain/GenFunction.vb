Imports System.Configuration
Imports System.Globalization
Imports System.IO

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Date parsing and formatting shared by the pages, and the error log.
    ''' </summary>
    Public Class GenFunction
        ''' <summary>
        ''' Parses text in the given format (for example "dd/MM/yyyy") into result; False, with
        ''' result left unchanged, when the text does not fit.
        ''' </summary>
        Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
            Dim parsed As Date
            If Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
                result = parsed
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' A date or a row value in the given format; "" for DBNull or Nothing.
        ''' </summary>
        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The time of day of a date or row value, in the given format such as "hh:mm tt". The
        ''' database keeps the hospital's local time, so no zone conversion is needed.
        ''' </summary>
        Public Function GetLocalTime(ByVal value As Object, ByVal format As String) As String
            Return GetDateString(value, format)
        End Function

        ''' <summary>
        ''' Appends the message, the exception and the two context values to the day's log file in
        ''' the folder that the "LogFolder" setting names.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal pageName As String)
            Dim folder As String = ConfigurationManager.AppSettings("LogFolder")
            If Not Path.IsPathRooted(folder) AndAlso System.Web.HttpContext.Current IsNot Nothing Then
                folder = System.Web.HttpContext.Current.Server.MapPath("~/" & folder)
            End If
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "Log_" & Date.Today.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ".txt"), _
                Date.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & userCode & " " & pageName & " " & message & Environment.NewLine & _
                If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
        End Sub
    End Class
End Namespace
