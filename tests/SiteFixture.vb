''' <summary>
''' The site started by start.sh, on the tests' own rows (rows.sql, loaded into the database that the site's
''' web.config names), signed in through the sign-in stand-in with the session cookie kept.
''' </summary>
Public Class SiteFixture
    Public Const Site As String = "http://127.0.0.1:8080/"
    Public ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(Site)}

    Public Sub New()
        Dim config = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.config"))
        Dim connection = config...<connectionStrings>.<add>.First(Function(a) a.@name = "HospitalDB").@connectionString
        Using con As New NpgsqlConnection(connection)
            con.Open()
            Using cmd As New NpgsqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "rows.sql")), con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Assert.Contains("Signed in", Client.GetStringAsync("SignIn.ashx?UserCode=TEST").Result)
    End Sub

    ''' <summary>What the page answers to the query.</summary>
    Public Function Page(ByVal query As String) As String
        Return Client.GetStringAsync("HK/HKAjaxRequest.aspx?" & query).Result
    End Function

    ''' <summary>The count that the page's summary gives beside the note.</summary>
    Public Shared Function Summary(ByVal html As String, ByVal note As String) As Integer
        Return CInt(Regex.Match(html, ">(\d+)(</label>)?</div>\s*<div class='SummaryNote'>" & note & "<").Groups(1).Value)
    End Function
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class
