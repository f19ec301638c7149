' Uses the page served by ./start as a browser does: a click posts the form's hidden fields back.
Public Class PageTests

    ''' <summary>
    ''' The path climbs from the test output folder to the site's App_Data, so tests write the same
    ''' Discovery.xml that OpenStore reads.
    ''' </summary>
    Private ReadOnly Store As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/Discovery.xml")
    ''' <summary>
    ''' One cookie container per test keeps the session cookie, so the sign-in made in Open applies
    ''' to later requests.
    ''' </summary>
    Private ReadOnly Cookies As New CookieContainer
    ''' <summary>
    ''' Html holds the last response's body and Location its Location header. Every Send overwrites
    ''' both, and Location is Nothing when there was no redirect.
    ''' </summary>
    Private Html, Location As String

    ' Job n is named "Job n", runs at site n and has the nth type.
    Private Sub WriteJobs(ParamArray jobTypes() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Store))
        ' The index i starts at 0, so IDs start at 1. WriteJobs("Hosts", "Windows Accounts")
        ' stores Job 1 of type Hosts at site 1 and Job 2 of type Windows Accounts at site 2. The
        ' file is replaced whole, which drops any queue, audit or grid-settings rows.
        File.WriteAllText(Store, "<Discovery>" & String.Concat(jobTypes.Select(Function(jobType, i) String.Format("<DiscoveryJobs><DiscoveryJobID>{0}</DiscoveryJobID><JobName>Job {0}</JobName><Status>Enabled</Status><SiteID>{0}</SiteID><JobType>{1}</JobType></DiscoveryJobs>", i + 1, jobType))) & "</Discovery>")
    End Sub

    Private Function Stored() As String
        Return File.ReadAllText(Store)
    End Function

    Private Sub Send(url As String, Optional form As String = Nothing)
        Dim request As HttpWebRequest = WebRequest.Create("http://127.0.0.1:8080/" & url)
        request.CookieContainer = Cookies
        ' Redirects are not followed, so a test can check where the site tried to send the
        ' browser.
        request.AllowAutoRedirect = False
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(form)
            End Using
        End If
        ' GetResponse throws WebException on an error status, which fails the test.
        Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Location = response.Headers("Location")
            Html = reader.ReadToEnd()
        End Using
    End Sub

    Private Sub Open(Optional passiveNode As Boolean = False)
        ' The Boolean concatenates as "True" or "False", the text Logon compares against.
        ' Default.aspx is then requested explicitly because the sign-in's redirect is not
        ' followed.
        Send("logon.aspx?UserID=tester&PassiveNode=" & passiveNode)
        Send("default.aspx")
    End Sub

    Private Sub PostBack(target As String, Optional argument As String = "", Optional fields As String = "")
        ' The regex copies the view-state and event-validation hidden inputs from the last page,
        ' as a browser would. It expects name, id and value in that order. Only those values are
        ' escaped; target, argument and the extra fields are sent as given.
        For Each field As Match In Regex.Matches(Html, "name=""(__VIEWSTATE\w*|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            fields &= "&" & field.Groups(1).Value & "=" & Uri.EscapeDataString(field.Groups(2).Value)
        Next
        Send("default.aspx", "__EVENTTARGET=" & target & "&__EVENTARGUMENT=" & argument & fields)
    End Sub

    <Fact>
    Public Sub OpeningThePageAsksForSignInThenListsTheJobs()
        WriteJobs("Hosts", "Windows Accounts")
        Send("default.aspx")
        ' UrlEncode writes the slash as lowercase "%2f".
        Assert.Equal("/logon.aspx?ReturnUrl=%2fdefault.aspx", Location)
        Open()
        Assert.Contains(">Job 2<", Html)
    End Sub

    <Fact>
    Public Sub AddingAJobOpensTheAddPageOfItsType()
        WriteJobs("Hosts")
        Open()
        PostBack("DiscoveryJobsComboBox", fields:="&DiscoveryJobsComboBox=Hosts")
        Assert.Equal("/addhostsjob.aspx", Location)
        Open()
        PostBack("DiscoveryJobsComboBox", fields:="&DiscoveryJobsComboBox=Windows")
        Assert.Equal("/addaccountjob.aspx?JobType=Windows", Location)
    End Sub

    <Fact>
    Public Sub EditingAJobOpensTheEditPageOfItsType()
        WriteJobs("Hosts", "Active Directory Accounts")
        Open()
        ' The ctl02 and ctl03 row prefixes address the first and second data rows, here Job 1 and
        ' Job 2.
        PostBack("RadGrid1$ctl02$EditLink")
        Assert.Equal("/edithostsjob.aspx?DiscoveryJobID=1", Location)
        Open()
        PostBack("RadGrid1$ctl03$EditLink")
        Assert.Equal("/editaddiscoveryjob.aspx?DiscoveryJobID=2", Location)
    End Sub

    ' The menu's items by index: 0 run now, 1 toggle, 2 permissions, 3 history, 4 delete.
    <Fact>
    Public Sub TheRowMenuRunsTogglesOpensAndDeletesTheJob()
        WriteJobs("Windows Accounts")
        Open()
        PostBack("RadGrid1$ctl02$RadMenu1", "0")
        ' The \s* parts allow for the indentation WriteXml puts between elements.
        Assert.Matches("<DiscoveryJobQueue>\s*<DiscoveryJobID>1</DiscoveryJobID>\s*<SiteID>1<", Stored)
        PostBack("RadGrid1$ctl02$RadMenu1", "1")
        Assert.Contains("<td>Disabled</td>", Html)
        Assert.Contains("Job 'Job 1' was Disabled.", Stored)
        ' Run and toggle return the page itself, so the next postback can use its fields. Steps
        ' that redirect are followed by Open to get a fresh page.
        PostBack("RadGrid1$ctl02$RadMenu1", "2")
        Assert.Equal("/permissions.aspx?DiscoveryJobID=1&JobName=Job+1", Location)
        Open()
        PostBack("RadGrid1$ctl02$RadMenu1", "3")
        Assert.Equal("/viewhistory.aspx?DiscoveryJobID=1&JobName=Job+1&JobType=Accounts", Location)
        Open()
        PostBack("RadGrid1$ctl02$RadMenu1", "4")
        Assert.DoesNotContain(">Job 1<", Html)
        Assert.Contains("Job 'Job 1' was deleted.", Stored)
    End Sub

    <Fact>
    Public Sub GridLayoutChoicesAreStoredAndAppliedOnTheNextOpen()
        WriteJobs(Enumerable.Repeat("Hosts", 12).ToArray())
        Open()
        ' The grid shows 10 rows per page by default, so Job 11 is not on the first page.
        Assert.DoesNotContain(">Job 11<", Html)
        PostBack("GridActionsComboBox", fields:="&GridActionsComboBox=0")
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", Html)
        ' A page size of 0 turns paging off on later loads, which is why Job 12 appears after
        ' reopening.
        Assert.Contains("<PageSize>0</PageSize>", Stored)
        Open()
        Assert.Contains(">Job 12<", Html)
        PostBack("GridActionsComboBox", fields:="&GridActionsComboBox=25")
        Assert.Contains("<PageSize>25</PageSize>", Stored)
        ' Saving the same grid and resolution again replaces the row instead of adding a second
        ' one.
        Assert.Single(Regex.Matches(Stored, "<GridSettings>"))
    End Sub

    <Fact>
    Public Sub APassiveNodeCannotAddEditOrChangeTheLayout()
        WriteJobs("Hosts")
        Open(passiveNode:=True)
        ' Exactly two disabled selects are expected, the add-job and grid-layout combo boxes.
        Assert.Equal(2, Regex.Matches(Html, "<select [^>]*disabled=""disabled""").Count)
        Assert.Contains("class=""stLink_Disabled""", Html)
        Assert.DoesNotContain("$EditLink", Html)
    End Sub

    <Fact>
    Public Sub TheTimerShowsAJobAddedSinceTheFirstLoad()
        WriteJobs("Hosts")
        Open()
        ' The store is rewritten behind the open page, and the timer's postback must rebind from
        ' it to show Job 2.
        WriteJobs("Hosts", "Hosts")
        PostBack("Timer1")
        Assert.Contains(">Job 2<", Html)
    End Sub

    <Fact>
    Public Sub ThePagerShowsTheNextPage()
        WriteJobs(Enumerable.Repeat("Hosts", 12).ToArray())
        Open()
        ' "Page$2" is the pager's argument for the second page, counted from 1, which starts at
        ' Job 11.
        PostBack("RadGrid1", "Page$2")
        Assert.Contains(">Job 11<", Html)
    End Sub

End Class
