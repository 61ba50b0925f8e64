Imports System.Net
Imports System.Net.Http
Imports MySqlConnector

' The tests change rows of the one database the running site reads, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The running site (./run.sh test starts it and sets SITE_URL): signs in through the sign-in
''' stand-in and requests the page, as a browser would.
''' </summary>
Public Module Site
    Private ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})

    Public Sub SignIn(Optional userCode As String = "U1", Optional userName As String = "Admin", Optional hoCode As String = "H1", Optional opdCode As String = "O1")
        Client.GetStringAsync($"{BaseUrl}/SignIn.axd?UserCode={userCode}&UserName={userName}&HoCode={hoCode}&OPDcode={opdCode}").Wait()
    End Sub

    ''' <summary>
    ''' Signs in as the default user, then GETs PFAjaxRequest.aspx with the query; with signInFirst False
    ''' it keeps the user signed in last (see SignIn).
    ''' </summary>
    Public Function Page(query As String, Optional signInFirst As Boolean = True) As String
        If signInFirst Then SignIn()
        Return Client.GetStringAsync($"{BaseUrl}/PFAjaxRequest.aspx?{query}").Result
    End Function

    ''' <summary>Runs SQL on the site's database (the database stand-in that ./run.sh test starts).</summary>
    Public Sub Sql(statement As String)
        Dim port As String = If(Environment.GetEnvironmentVariable("DB_PORT"), "3306")
        Using con As New MySqlConnection($"Server=127.0.0.1;Port={port};Database=cas;User ID=cas;Password=cas")
            con.Open()
            Using cmd As New MySqlCommand(statement, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Module
