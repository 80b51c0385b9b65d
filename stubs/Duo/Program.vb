' Stand-in for Duo Security's Auth API v2 (a sign-in service that cannot be had here): checks each
' request's signature and answers preauth, auth and auth_status for the users in appsettings.json.
' An SMS passcode is printed on the console; a push or call is answered by the user's Answer.
Imports System.Collections.Concurrent
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Http
Imports Microsoft.Extensions.Configuration

''' <summary>
''' The first poll of a txid always answers waiting and every later poll gives the user's configured
''' Answer, whereas the real service reports whatever the user actually did on the phone.
''' </summary>
Module Program
    Dim cfg As IConfiguration
    ReadOnly txids As New ConcurrentDictionary(Of String, String) ' txid -> username
    ReadOnly polled As New ConcurrentDictionary(Of String, Boolean)
    ReadOnly smsCodes As New ConcurrentDictionary(Of String, String)

    Sub Main(args As String())
        Dim app = WebApplication.Create(args)
        cfg = app.Configuration
        app.Run(AddressOf Answer)
        app.Run()
    End Sub

    Function Send(ctx As HttpContext, code As Integer, body As Object) As Task
        ctx.Response.StatusCode = code
        Return ctx.Response.WriteAsJsonAsync(body)
    End Function

    Function Ok(ctx As HttpContext, response As Object) As Task
        Return Send(ctx, 200, New With {.stat = "OK", response})
    End Function

    Function Fail(ctx As HttpContext, status As Integer, code As Integer, message As String, Optional detail As String = Nothing) As Task
        Return Send(ctx, status, New With {.stat = "FAIL", code, message, .message_detail = detail})
    End Function

    Function Outcome(result As String, status As String, status_msg As String) As Object
        Return New With {result, status, status_msg}
    End Function

    Async Function Answer(ctx As HttpContext) As Task
        Dim req = ctx.Request
        Dim pairs = If(req.HasFormContentType, (Await req.ReadFormAsync()).ToList(), req.Query.ToList())
        Dim p = pairs.ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value.ToString())
        Dim canon = String.Join(vbLf, req.Headers("Date").ToString(), req.Method, req.Host.Value.ToLower(), req.Path.Value,
            String.Join("&", p.OrderBy(Function(kv) kv.Key, StringComparer.Ordinal).Select(Function(kv) Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value))))
        Dim sig = Convert.ToHexString(HMACSHA1.HashData(Encoding.UTF8.GetBytes(cfg("SecretKey")), Encoding.UTF8.GetBytes(canon))).ToLower()
        Dim basic = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(cfg("IntegrationKey") & ":" & sig))
        If req.Headers.Authorization.ToString() <> basic Then
            Await Fail(ctx, 401, 40103, "Invalid signature in request credentials")
            Return
        End If
        Dim name = p.GetValueOrDefault("username", "")
        Dim user = cfg.GetSection("Users:" & name)
        If req.Path.Value = "/auth/v2/auth_status" Then
            Dim txid = p.GetValueOrDefault("txid", "")
            If Not txids.TryGetValue(txid, name) Then
                Await Fail(ctx, 400, 40002, "Invalid request parameters", "txid")
            ElseIf polled.TryAdd(txid, True) Then
                Await Ok(ctx, Outcome("waiting", "pushed", "Waiting for the answer on the phone..."))
            ElseIf cfg($"Users:{name}:Answer") = "allow" Then
                Await Ok(ctx, Outcome("allow", "allow", "Success. Logging you in..."))
            Else
                Await Ok(ctx, Outcome("deny", "deny", "Login request denied."))
            End If
        ElseIf name = "" Then
            Await Fail(ctx, 400, 40002, "Missing required request parameters", "username")
        ElseIf req.Path.Value = "/auth/v2/preauth" Then
            If Not user.Exists() Then
                Await Ok(ctx, Outcome("enroll", Nothing, "Enroll an authentication device to proceed"))
            Else
                Await Ok(ctx, New With {.result = "auth", .status_msg = "Account is active",
                    .devices = user.GetSection("Devices").GetChildren().Select(Function(d) New With {.device = d("device"), .display_name = d("display_name"),
                        .capabilities = d.GetSection("capabilities").GetChildren().Select(Function(c) c.Value)})})
            End If
        ElseIf req.Path.Value <> "/auth/v2/auth" Then
            Await Fail(ctx, 404, 40401, "Resource not found")
        ElseIf Not p.ContainsKey("factor") Then
            Await Fail(ctx, 400, 40002, "Missing required request parameters", "factor")
        ElseIf p("factor") = "passcode" Then
            Dim code = p.GetValueOrDefault("passcode", "")
            If code <> "" AndAlso (code = user("Passcode") OrElse code = smsCodes.GetValueOrDefault(name)) Then
                Await Ok(ctx, Outcome("allow", "allow", "Success. Logging you in..."))
            Else
                Await Ok(ctx, Outcome("deny", "deny", "Incorrect passcode. Please try again."))
            End If
        ElseIf p("factor") = "sms" Then
            smsCodes(name) = Random.Shared.Next(1000000).ToString("D6")
            Console.WriteLine($"SMS to {name} ({p.GetValueOrDefault("device")}): passcode {smsCodes(name)}")
            Await Ok(ctx, Outcome("deny", "sms_sent", "New SMS passcodes sent"))
        Else
            ' Push, phone and any other factor always get a txid here, even without async=1, where
            ' the real service holds the request until the user answers and returns the result
            ' itself.
            Dim txid = Guid.NewGuid().ToString()
            txids(txid) = name
            Await Ok(ctx, New With {txid})
        End If
    End Function
End Module
