Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Opening the page: the top bar, the visit list, the dates, the script and the sign-in gate.
''' </summary>
<Collection("site")>
Public Class PageTests
    Private ReadOnly ptNo As String = NewCode()

    <Fact>
    Public Sub SignedIn_ShowsTheLatestVisitAndTheVisitList()
        ' Only the first doctor gets a settings row, so the caption shows that doctor's label here
        ' and the default "Dr:" in the second part of the test.
        Dim doCode As String = AddDoctor("Dr.", "Asha Menon"), otherDoctor As String = AddDoctor("Prof.", "Ravi Nair")
        Insert("doctor_settings", "do_code", doCode, "default_doc_label", "Consultant:")
        AddVisit(ptNo, otherDoctor, 7, Day(30))
        ' The latest visit, 3 days ago with ip_no 8, is the selected one: its key and ip_no must
        ' show as the hidden hdnVisitKey and hdnVisitSlno.
        Dim latest As Integer = AddVisit(ptNo, doCode, 8, Day(3))
        Dim html As String = Site.Html(OpenPage("pt_no=" & ptNo & "&DoCode=" & doCode))
        Assert.Matches("id=""spnDate""[^>]*>" & Text(Day(3)) & "<", html)
        Assert.Matches("id=""spnDocCaption""[^>]*>Consultant:<", html)
        Assert.Matches("id=""spnDoctor""[^>]*>Dr. Asha Menon<", html)
        Assert.Matches("<tr class='ClsSelectedDate'><td>" & Text(Day(3)) & " <input type='hidden' id='hdnVisitKey' value='" & latest &
                       "'/> <input type='hidden' id='hdnVisitSlno' value='8'/> </td><td>Dr. Asha Menon.*<tr><td>" & Text(Day(30)) & ".*Prof. Ravi Nair", html)
        ' The search boxes default to 90 days back and today. The hidden treatment dates span the
        ' earliest visit (30 days) to the latest (3 days).
        Assert.Matches("id=""txtFrom""[^>]*value=""" & Text(Day(90)) & """", html)
        Assert.Matches("id=""txtTo""[^>]*value=""" & Text(Day(0)) & """", html)
        Assert.Matches("id=""hidTreatmentFDate""[^>]*value=""" & Text(Day(30)) & """", html)
        Assert.Matches("id=""hidTreatmentTDate""[^>]*value=""" & Text(Day(3)) & """", html)

        ' Without a label setting the caption is "Dr:"; with one visit both hidden dates are its date.
        Dim onlyVisit As String = NewCode()
        AddVisit(onlyVisit, otherDoctor, 1, Day(4))
        html = Site.Html(OpenPage("pt_no=" & onlyVisit & "&DoCode=" & otherDoctor))
        Assert.Matches("id=""spnDocCaption""[^>]*>Dr:<", html)
        Assert.Matches("id=""hidTreatmentFDate""[^>]*value=""" & Text(Day(4)) & """", html)
    End Sub

    <Fact>
    Public Sub QueryValues_AreJavaScriptEscaped_AndTheScriptParses_TagsAreRefused()
        ' DoCode holds a single quote, a double quote and a backslash, and Type and
        ' ShowAntenatalCard hold quotes, to test the escaping of each value written into the
        ' script.
        Dim html As String = Site.Html(OpenPage("pt_no=" & ptNo & "&DoCode=a'b%22c%5Cd&Type=T'&ShowAntenatalCard=Y'"))
        Assert.DoesNotContain("a'b", html)
        Dim script As String = Regex.Match(html, "<script type=""text/javascript"">(.*?)</script>", RegexOptions.Singleline).Groups(1).Value
        Assert.Contains("DateWiseSearch", script)
        Dim file As String = Path.GetTempFileName() & ".js"
        IO.File.WriteAllText(file, script)
        ' node --check parses the extracted script without running it; exit code 0 means it
        ' parsed. This needs node on the PATH.
        Using node As Process = Process.Start(New ProcessStartInfo("node", "--check " & file) With {.UseShellExecute = False})
            node.WaitForExit()
            Assert.Equal(0, node.ExitCode)
            IO.File.Delete(file)
        End Using
        ' A DoCode holding a tag makes the page answer 500 instead of rendering.
        Assert.Equal(HttpStatusCode.InternalServerError, OpenPage("pt_no=" & ptNo & "&DoCode=%3Cb%3E").StatusCode)
    End Sub

    <Fact>
    Public Sub NotSignedIn_IsSentToTheSignInAddress()
        Dim response As HttpResponseMessage = OpenPage("pt_no=" & ptNo, signedIn:=False)
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        ' The redirect is 302 to the sign-in address with the page's path and query as ReturnUrl,
        ' compared ignoring case.
        Assert.Equal("/Login.aspx?ReturnUrl=" & WebUtility.UrlEncode("/EMR/AntenatalSummary.aspx?pt_no=" & ptNo), response.Headers.Location.OriginalString, ignoreCase:=True)
    End Sub

    <Fact>
    Public Sub APatientWithNoVisits_GetsAnEmptyList()
        Dim html As String = Site.Html(OpenPage("pt_no=" & ptNo))
        ' With no visits, the date span is empty and the list has no hidden visit key.
        Assert.Matches("id=""spnDate""[^>]*></span>", html)
        Assert.DoesNotContain("hdnVisitKey'", html)
    End Sub

    <Fact>
    Public Sub AnUnknownDoctor_IsLogged_AndThePageStillRenders()
        ' The visit's doctor code has no doctors row, so loading the visit list fails. The page
        ' logs the method name and the query string, and still renders to the end.
        AddVisit(ptNo, NewCode(), 1, Day(1))
        Dim html As String = Site.Html(OpenPage("pt_no=" & ptNo))
        Assert.Contains("</html>", html)
        Dim log As String = File.ReadAllText(Path.Combine(SiteDir, "App_Data", "Error.log"))
        Assert.Contains("Method : LoadPreviousVisits , Exception: ", log)
        Assert.Contains("pt_no=" & ptNo, log)
    End Sub
End Class
