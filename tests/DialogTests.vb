' Drives the dialog through the start page as a browser does, on the site "./start test" serves.
Public Class DialogTests
    ''' <summary>
    ''' The default handler keeps cookies, so the session cookie carries across every Open and Post
    ''' within one test.
    ''' </summary>
    Private ReadOnly Client As New HttpClient
    Private Page As String
    ''' <summary>
    ''' Signs in u1 on list 2 with an empty user culture, and ends with "&amp;" so that further
    ''' pairs can be appended.
    ''' </summary>
    Private Const List2 As String = "UserID=u1&UserCultureInfo=&PasswordListID=2&"
    ''' <summary>
    ''' Holds the URL reached after any redirects, and Post sends its form back to that URL.
    ''' </summary>
    Private PageUrl As Uri

    Public Sub New()
        ' The paths are relative to the working directory, and every test starts from the seeded
        ' data.
        Sql(IO.File.ReadAllText("../../../data.sql"))
    End Sub

    Private Shared Function Sql(statements As String) As String
        ' The sqlite3 shell prints the columns of a row joined by "|", and this code then joins
        ' the rows with spaces, e.g. "2|2027-03-05 14:07:00 3|".
        Dim sqlite = New ProcessStartInfo("sqlite3", {"../../../../src/App_Data/app.db", statements}) With {.RedirectStandardOutput = True}
        Return Process.Start(sqlite).StandardOutput.ReadToEnd().Trim().Replace(vbLf, " ")
    End Function

    Private Sub Send(response As HttpResponseMessage)
        PageUrl = response.RequestMessage.RequestUri
        Page = response.Content.ReadAsStringAsync().Result
    End Sub

    Private Sub Open(query As String)
        Send(Client.GetAsync("http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/default.aspx?CultureInfo=en-US&" & query).Result)
    End Sub

    ' Posts the enabled inputs and the checked radio, then the changes (name, value, ...).
    Private Sub Post(target As String, ParamArray changes() As String)
        ' Disabled inputs and unchecked radios are left out, as a browser leaves them out. The
        ' checks look for the words anywhere in the tag, and a duplicate name makes ToDictionary
        ' throw.
        Dim fields = Regex.Matches(Page, "<input[^>]*>").Where(Function(i) Not i.Value.Contains("disabled") AndAlso (i.Value.Contains("checked") OrElse Not i.Value.Contains("radio"))).
            ToDictionary(Function(i) Attribute(i.Value, "name"), Function(i) Attribute(i.Value, "value"))
        ' WebForms reads __EVENTTARGET to find out which control raised the postback.
        fields("__EVENTTARGET") = target
        ' The changes come in name/value pairs, so an odd count throws when the loop reads
        ' changes(i + 1).
        For i = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Send(Client.PostAsync(PageUrl, New FormUrlEncodedContent(fields)).Result)
    End Sub

    Private Shared Function Attribute(tag As String, name As String) As String
        ' Reads up to the next double quote without decoding entities, and returns "" when the
        ' attribute is missing.
        Return Regex.Match(tag, name & "=""([^""]*)").Groups(1).Value
    End Function

    ' The text boxes (days, hours, minutes, date, time), each as +value, or -value when disabled.
    Private Function Boxes() As String
        Return String.Join(" ", Regex.Matches(Page, "<input type=""text""[^>]*>").Select(Function(i) If(i.Value.Contains("disabled"), "-", "+") & Attribute(i.Value, "value")))
    End Function

    ''' <summary>
    ''' Opens list 2 for the member, selects the option with a postback, posts the boxes with the
    ''' save, and treats the CloseAndRebind call as success.
    ''' </summary>
    Private Sub Save(query As String, [option] As String, ParamArray boxes() As String)
        Open(List2 & "PasswordList=Desktops&" & query)
        Post("TimeBasedRadioList", "TimeBasedRadioList", [option])
        Post("SaveButton", boxes)
        Assert.Contains("CloseAndRebind();", Page)
    End Sub

    <Fact>
    Public Sub OpenShowsTheExpiryInTheUserCultureElseTheSiteCulture()
        Open("UserID=u1&UserCultureInfo=de-DE&PasswordListID=1&AccessExpiresAt=2027-03-04 05:06")
        Assert.Matches("Never""[^>]*disabled", Page)
        ' The de-DE short date and time formats give "04.03.2027" and "05:06".
        Assert.EndsWith("+04.03.2027 +05:06", Boxes())
        Open(List2 & "AccessExpiresAt=2027-03-04 05:06")
        Assert.DoesNotMatch("Never""[^>]*disabled", Page)
        ' With an empty user culture, the CultureInfo=en-US passed by Open applies and gives
        ' "3/4/2027 5:06 AM".
        Assert.EndsWith("+3/4/2027 +5:06 AM", Boxes())
    End Sub

    <Fact>
    Public Sub MissingListOrSessionRedirectsToTheErrorPages()
        Open("UserID=u1&UserCultureInfo=&PasswordListID=99")
        Assert.Equal("/error/recordnotfound.aspx", PageUrl.AbsolutePath)
        Assert.Contains("Page = /edittbapasswordlist.aspx, Method = SetPasswordListOptions", Page)
        ' Opening with no values clears the session and leaves no UserID.
        Open("")
        Assert.Equal("/error/sessiontimeout.aspx", PageUrl.AbsolutePath)
    End Sub

    <Fact>
    Public Sub PickingAnOptionEnablesOnlyItsBoxesAndResetsTheOthers()
        Open(List2 & "AccessExpiresAt=2027-03-04")
        Post("TimeBasedRadioList", "TimeBasedRadioList", "Expires_In")
        Assert.Equal("+0 +0 +0 - -", Boxes())
        ' The 5 posted for days does not survive, because choosing Never resets the boxes to 0.
        Post("TimeBasedRadioList", "TimeBasedRadioList", "Expires_Never", "TBA_Expires_In_Days", "5")
        Assert.Equal("-0 -0 -0 - -", Boxes())
        Post("TimeBasedRadioList", "TimeBasedRadioList", "Expires_At")
        Assert.Equal("-0 -0 -0 + +", Boxes())
    End Sub

    <Fact>
    Public Sub SaveSetsTheExpiryOfTheMembersEntryAndAuditsIt()
        Save("MemberType=User Account&ForUserID=u2", "Expires_In", "TBA_Expires_In_Days", "1", "TBA_Expires_In_Hours", "2", "TBA_Expires_In_Minutes", "3")
        ' The expected time is taken after the save, so the stored expiry must fall within the
        ' minute before it.
        Dim expected = Now.AddDays(1).AddHours(2).AddMinutes(3)
        Assert.InRange(Date.Parse(Sql("SELECT ExpiryDate FROM PasswordListsACL WHERE ID = 4")), expected.AddMinutes(-1), expected)
        ' The 45 seconds are dropped, and the expiry is stored as 14:07:00.
        Save("MemberType=Local Security Group&SecurityGroupID=7", "Expires_At", "TBA_Expires_At_Date", "3/5/2027", "TBA_Expires_At_Time", "2:07:45 PM")
        Save("MemberType=Active Directory Security Group&SecurityGroupID=9", "Expires_Never")
        Save("MemberType=Other&SecurityGroupID=7", "Expires_Never")
        ' Entry 2 keeps the date set by the Local Security Group save, because the "Other" save
        ' matches no entry. Entry 3 is cleared to never.
        Assert.Equal("2|2027-03-05 14:07:00 3|", Sql("SELECT ID, ExpiryDate FROM PasswordListsACL WHERE ID IN (2, 3)"))
        Assert.Equal("3", Sql("SELECT count(*) FROM Auditing WHERE UserID = 'u1'"))
    End Sub

    <Fact>
    Public Sub DeltaReportRecordsTheChangedEntryOnlyWhenAsked()
        Save("MemberType=User Account&ForUserID=u2", "Expires_Never")
        Save("Delta Permissions Report=True&MemberType=Active Directory Security Group&SecurityGroupID=9", "Expires_Never")
        ' The first save does not request the report, so only one delta row exists: entry 3, whose
        ' 2027 expiry is cleared to empty.
        Assert.Matches("^Desktops: Entry 3 \(Active Directory Security Group\): [^;]*2027[^;]* -> ;$", Sql("SELECT Description FROM Auditing WHERE Activity LIKE 'Delta%'"))
    End Sub
End Class
