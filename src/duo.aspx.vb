Imports System.Web
Imports System.Web.UI
Imports System.Web.Configuration
Imports System.Security.Cryptography
Imports System.DirectoryServices

Partial Class passwords_auth_duo
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Configuration is copied into controls only on the first request; later postbacks read these
    ''' controls back in DuoCall, so they must still hold the values then.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If IsPostBack Then Return
        DuoIntegrationKey.Text = WebConfigurationManager.AppSettings("DuoIntegrationKey")
        DuoSecretKey.Text = WebConfigurationManager.AppSettings("DuoSecretKey")
        DuoAPIHostName.Text = WebConfigurationManager.AppSettings("DuoAPIHostName")
        TitleLabel.Text = "Two-Factor Sign In"
        DescriptionLabel.Text = "Type your username, then choose how to confirm that it is you."
    End Sub

    ' Signed call to the Duo Auth API; returns "response", or Nothing after showing a FAIL message.
    Private Function DuoCall(method As String, path As String, params As Dictionary(Of String, String)) As Object
        Dim host = DuoAPIHostName.Text
        ' Parameters are sorted by key with ordinal comparison and percent-encoded, so the same
        ' string serves as the GET query or POST body and as the signed text. For example,
        ' {username: "a b"} becomes "username=a%20b".
        Dim query = String.Join("&", params.OrderBy(Function(p) p.Key, StringComparer.Ordinal).Select(Function(p) Uri.EscapeDataString(p.Key) & "=" & Uri.EscapeDataString(p.Value)))
        Dim req = CType(WebRequest.Create("https://" & host & path & If(method = "GET", "?" & query, "")), HttpWebRequest)
        req.Method = method
        req.Date = DateTime.UtcNow
        ' The Date header is read back after setting req.Date, so the signed date text is exactly
        ' the one sent. Host is lowercased and lines are joined with line feeds.
        Dim canon = String.Join(vbLf, req.Headers("Date"), method, host.ToLower(), path, query)
        ' Lowercase hex HMAC-SHA1 of the canonical text, keyed with the secret key, becomes the
        ' password half of the Basic credentials.
        Dim sig = BitConverter.ToString(New HMACSHA1(Encoding.UTF8.GetBytes(DuoSecretKey.Text)).ComputeHash(Encoding.UTF8.GetBytes(canon))).Replace("-", "").ToLower()
        req.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(DuoIntegrationKey.Text & ":" & sig))
        If method = "POST" Then
            req.ContentType = "application/x-www-form-urlencoded"
            Using w As New StreamWriter(req.GetRequestStream())
                w.Write(query)
            End Using
        End If
        Dim resp As WebResponse
        ' Error statuses that carry a body are parsed like success, so the service's own message
        ' reaches StatusLabel. A failure with no response still throws.
        Try
            resp = req.GetResponse()
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = ex.Response
        End Try
        Dim json As Object
        Using r As New StreamReader(resp.GetResponseStream())
            json = New JavaScriptSerializer().DeserializeObject(r.ReadToEnd())
        End Using
        If json("stat") = "OK" Then Return json("response")
        StatusLabel.Text = "Status: " & json("message")
        Return Nothing
    End Function

    ''' <summary>
    ''' Pairs alternate key and value, so an even count is expected. For example, Params("txid",
    ''' "abc") gives {txid: "abc"}, and a repeated key keeps its last value.
    ''' </summary>
    Private Function Params(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    Private Sub ShowResult(res As Object)
        StatusLabel.Text = "Status: " & res("status_msg")
        ' A successful sign-in is recorded only here, as a session value, and only when the result
        ' is "allow".
        If res("result") = "allow" Then Session("DuoUsername") = Username.Text
    End Sub

    ' Preauth, list the devices, then send the factor; push and phone are polled by the timer.
    Private Sub SendFactor(factor As String, device As String, timer As Timer)
        Dim pre = DuoCall("POST", "/auth/v2/preauth", Params("username", Username.Text))
        If pre Is Nothing Then Return
        ' Any preauth result other than "auth" ends the attempt with its status message, and no
        ' factor is sent.
        If pre("result") <> "auth" Then
            ShowResult(pre)
            Return
        End If
        Dim html As New StringBuilder
        ' Each device gets one link per capability among push, sms and phone. Names and ids are
        ' JavaScript-encoded, then attribute-encoded, because they sit inside a quoted handler.
        For Each d In pre("devices")
            html.Append(HttpUtility.HtmlEncode(d("display_name")) & ":")
            For Each c In {"push", "sms", "phone"}
                If CType(d("capabilities"), IList).Contains(c) Then html.AppendFormat(" <a href=""#"" onclick=""setDeviceName('{0}', '{1}', '{2}'); document.getElementById('{3}').click(); return false;"">{2}</a>",
                    HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(d("display_name"))), HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(d("device"))), c, btnUseDevice.ClientID)
            Next
            html.Append("<br />")
        Next
        devicesList.InnerHtml = html.ToString()
        Dim p = Params("username", Username.Text, "factor", factor, "device", device)
        ' With a timer, the call is asynchronous and returns a txid at once. Timer_Tick polls that
        ' txid; without a timer, the final result comes back in this response.
        If timer IsNot Nothing Then p("async") = "1"
        Dim res = DuoCall("POST", "/auth/v2/auth", p)
        If res Is Nothing Then Return
        If timer Is Nothing Then
            ShowResult(res)
        Else
            txid.Text = res("txid")
            timer.Enabled = True
        End If
    End Sub

    Protected Sub SendPushButton_Click(sender As Object, e As EventArgs) Handles SendPushButton.Click, SendPushButton2.Click
        SendFactor("push", "auto", Timer1)
    End Sub

    Protected Sub SendSMSButton_Click(sender As Object, e As EventArgs) Handles SendSMSButton.Click
        SendFactor("sms", "auto", Nothing)
    End Sub

    Protected Sub SendPhoneCall_Click(sender As Object, e As EventArgs) Handles SendPhoneCall.Click
        SendFactor("phone", "auto", Timer2)
    End Sub

    Protected Sub btnUseDevice_Click(sender As Object, e As EventArgs) Handles btnUseDevice.Click
        ' At most one hidden field is expected to be filled, so concatenating them yields the
        ' chosen device id. For example, only hfDeviceIdPhone = "DX1" gives factor "phone", device
        ' "DX1" and Timer3.
        Dim factor = If(hfDeviceIdPush.Value <> "", "push", If(hfDeviceIdPhone.Value <> "", "phone", "sms"))
        Dim device = hfDeviceIdPush.Value & hfDeviceIdPhone.Value & hfDeviceIdSms.Value
        ' Clearing the fields keeps a later click from reusing this choice.
        hfDeviceIdPush.Value = ""
        hfDeviceIdPhone.Value = ""
        hfDeviceIdSms.Value = ""
        SendFactor(factor, device, If(factor = "sms", Nothing, Timer3))
    End Sub

    Protected Sub btnLoginAfterPasscode_Click(sender As Object, e As EventArgs) Handles btnLoginAfterPasscode.Click
        ' A passcode is checked synchronously, so no txid or timer is involved.
        Dim res = DuoCall("POST", "/auth/v2/auth", Params("username", Username.Text, "factor", "passcode", "passcode", txtPassCode.Text))
        If res IsNot Nothing Then ShowResult(res)
    End Sub

    ''' <summary>
    ''' One handler serves all three timers. While the status is "waiting", polling continues; any
    ''' other result, or a failed call, stops every timer.
    ''' </summary>
    Protected Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick, Timer2.Tick, Timer3.Tick
        Dim res = DuoCall("GET", "/auth/v2/auth_status", Params("txid", txid.Text))
        If res IsNot Nothing AndAlso res("result") = "waiting" Then
            ShowResult(res)
            Return
        End If
        Timer1.Enabled = False
        Timer2.Enabled = False
        Timer3.Enabled = False
        If res IsNot Nothing Then ShowResult(res)
    End Sub
End Class
