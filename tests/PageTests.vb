Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Drives duo.aspx as a browser does, against the page and the Duo stand-in that ./start runs.
Public Class PageTests
    ''' <summary>
    ''' The cookie container carries any cookie the page sets from one request to the next; xUnit
    ''' builds a new PageTests for each Fact, so each test starts with a fresh client and no
    ''' cookies.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri("http://localhost:8090/")}
    ''' <summary>
    ''' Holds the HTML of the last response; Post reads its form fields from here, so a test must
    ''' call Open before its first Post.
    ''' </summary>
    Private page As String

    Private Function Status() As String
        ' Takes the text up to the first tag inside the StatusLabel span; if the span is absent
        ' the failed match gives an empty string.
        Return Regex.Match(page, "<span id=""StatusLabel""[^>]*>([^<]*)<").Groups(1).Value
    End Function

    Private Async Function Open() As Task
        page = Await client.GetStringAsync("duo.aspx")
    End Function

    ' Posts the page's own fields back, with the event target and the fields given; returns the status.
    Private Async Function Post(target As String, ParamArray fields As String()) As Task(Of String)
        Dim form As New Dictionary(Of String, String)
        ' Only input tags are gathered, so select and textarea values are not posted back; a tag
        ' without a name or value contributes an empty key or value, and a repeated name keeps the
        ' last one.
        For Each tag As Match In Regex.Matches(page, "<input [^>]*>")
            ' Submit buttons are left out so that no button counts as clicked unless a test passes
            ' its name in fields.
            If tag.Value.Contains("type=""submit""") Then Continue For
            ' Attribute values are HTML-encoded in the markup, so they are decoded before being
            ' posted back as plain form data.
            form(Regex.Match(tag.Value, "name=""([^""]*)""").Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(tag.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        ' Mimics __doPostBack; an empty target makes the post a plain form submit.
        form("__EVENTTARGET") = target
        ' fields are name, value pairs that override what the page holds; an odd count throws when
        ' fields(i + 1) runs past the end.
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' The response replaces page, so the next Post sends this response's fields, such as the
        ' view state, which chains a test's posts.
        page = Await (Await client.PostAsync("duo.aspx", New FormUrlEncodedContent(form))).Content.ReadAsStringAsync()
        Return Status()
    End Function

    <Fact>
    Public Async Function OpensWithSettings() As Task
        Await Open()
        Assert.Equal("Status: Awaiting Login", Status())
        Assert.Matches("value=""localhost:8443"" name=""DuoAPIHostName""", page)
        Assert.Contains("Passcode Login", page)
    End Function

    <Fact>
    Public Async Function PushIsPolledByTimer1() As Task
        Await Open()
        Await Post("SendPushButton", "Username", "alice")
        ' The apostrophe is matched in its escaped form, as it appears in the page source.
        Assert.Contains("setDeviceName('Alice\u0027s phone (XXX-XXX-1234)', 'DPALICE00000000PHONE1', 'push')", page)
        Assert.Contains("{""enabled"":true,""interval"":1000", page)
        Assert.Equal("Status: Waiting for the answer on the phone...", Await Post("Timer1"))
        Assert.Equal("Status: Success. Logging you in...", Await Post("Timer1"))
        Assert.Contains("{""enabled"":false,""interval"":1000", page)
    End Function

    <Fact>
    Public Async Function SmsPasscodeLogsIn() As Task
        Await Open()
        Assert.Equal("Status: New SMS passcodes sent", Await Post("SendSMSButton", "Username", "alice"))
        Dim code = Regex.Matches(File.ReadAllText("../../../../logs/duo.log"), "SMS to alice .*passcode (\d+)").Last().Groups(1).Value
        Assert.Equal("Status: Success. Logging you in...", Await Post("btnLoginAfterPasscode", "txtPassCode", code))
    End Function

    <Fact>
    Public Async Function CallIsPolledByTimer2() As Task
        Await Open()
        Await Post("SendPhoneCall", "Username", "alice")
        Assert.Equal("Status: Waiting for the answer on the phone...", Await Post("Timer2"))
        Assert.Equal("Status: Success. Logging you in...", Await Post("Timer2"))
    End Function

    <Fact>
    Public Async Function PasscodeRightAndWrong() As Task
        Await Open()
        Assert.Equal("Status: Incorrect passcode. Please try again.", Await Post("btnLoginAfterPasscode", "Username", "alice", "txtPassCode", "000000"))
        ' Username is not passed again because the previous response carries it in its own input
        ' field.
        Assert.Equal("Status: Success. Logging you in...", Await Post("btnLoginAfterPasscode", "txtPassCode", "314159"))
    End Function

    <Fact>
    Public Async Function ChosenDeviceIsPolledByTimer3() As Task
        Await Open()
        Await Post("SendSMSButton", "Username", "alice")
        Assert.Contains("'DPALICE00000000PHONE2', 'phone')", page)
        ' An empty target plus the button's name as a field makes the server treat the post as a
        ' click on btnUseDevice.
        Await Post("", "btnUseDevice", "Send", "hfDeviceIdPhone", "DPALICE00000000PHONE2")
        Assert.DoesNotContain("value=""DPALICE00000000PHONE2""", page) ' the choice is cleared
        Assert.Equal("Status: Waiting for the answer on the phone...", Await Post("Timer3"))
        Assert.Equal("Status: Success. Logging you in...", Await Post("Timer3"))
    End Function

    <Fact>
    Public Async Function MistakesShowDuoMessages() As Task
        Await Open()
        Assert.Equal("Status: Missing required request parameters", Await Post("SendPushButton2"))
        ' An unknown user gets the enroll outcome from preauth.
        Assert.Equal("Status: Enroll an authentication device to proceed", Await Post("SendPushButton2", "Username", "nobody"))
        Await Post("SendPushButton2", "Username", "bob")
        Await Post("Timer1")
        ' The first poll after bob's push only answers waiting; the second carries his configured
        ' deny.
        Assert.Equal("Status: Login request denied.", Await Post("Timer1"))
    End Function
End Class
