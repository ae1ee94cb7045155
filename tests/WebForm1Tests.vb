' Starts the site as the README's start command does, once for the tests, and stops it after them.
Public Class Site
    Implements IDisposable
    ''' <summary>
    ''' Every test shares this client through the class fixture, and relative paths like
    ''' WebForm1.aspx resolve against its base address.
    ''' </summary>
    Public ReadOnly Client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    ReadOnly Server As Process

    Public Sub New()
        ' start.sh is looked for four folders above the directory the test binaries run from.
        Server = Process.Start("sh", Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "start.sh"))
        ' Polls once a second for up to 60 tries; if the page never answers, the constructor still
        ' returns and the tests fail on their own requests.
        For attempt As Integer = 1 To 60
            Try
                Client.GetStringAsync("WebForm1.aspx").Wait()
                Return
            Catch ex As AggregateException
                Threading.Thread.Sleep(1000)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) ends the whole process tree started by sh.
        Server.Kill(True)
    End Sub
End Class

Public Class WebForm1Tests
    Implements IClassFixture(Of Site)
    ReadOnly Client As HttpClient

    Public Sub New(ByVal site As Site)
        Client = site.Client
    End Sub

    <Fact> Public Sub FirstLoadListsEveryRoomOfTheDatabase()
        Dim page As String = Client.GetStringAsync("WebForm1.aspx").Result
        ' The option texts are sorted, so their order in the page doesn't matter.
        Dim rooms = From m As Match In Regex.Matches(page, "<option[^>]*>([^<]*)</option>") Select m.Groups(1).Value Order By Value
        Assert.Equal({"Bluebell", "Heather", "Primrose", "Thistle"}, rooms)
    End Sub

    ' Bluebell is selected on load; Thistle's BedCode is NULL.
    <Fact> Public Sub ChoosingARoomShowsItsBedCodeAndNotThePreviousOne()
        Dim page As String = Choose(Client.GetStringAsync("WebForm1.aspx").Result, "Heather")
        Assert.Equal("K", BedType(page))
        ' Posts back from the Heather page, so an empty label means Heather's code was replaced.
        Assert.Equal("", BedType(Choose(page, "Thistle")))
    End Sub

    Function Choose(ByVal page As String, ByVal room As String) As String
        Dim fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", "ddlRooms"}, {"ddlRooms", room}}
        ' View state and event validation are copied from the previous page so the server takes
        ' the post as that page's postback.
        For Each m As Match In Regex.Matches(page, "<input type=""hidden"" name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            fields(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Dim answer As HttpResponseMessage = Client.PostAsync("WebForm1.aspx", New FormUrlEncodedContent(fields)).Result
        ' A non-success status throws here rather than passing an error page on.
        Return answer.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
    End Function

    Function BedType(ByVal page As String) As String
        ' An absent span also gives an empty string.
        Return Regex.Match(page, "<span id=""lblBedType"">([^<]*)</span>").Groups(1).Value
    End Function
End Class
