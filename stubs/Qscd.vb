' Stand-in for the signing service (QSCD) that frmMain calls, for tries and tests on this machine;
' it is not the real service. It issues random OAuth codes and tokens and answers the certificate
' alias of the authenticators listed in a text file (stubs/authenticators.txt by default).
' Started with: port (8765), SQL Server stand-in port (14330), authenticators file.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' Runs a small OAuth flow over HTTP on one listener thread, answering one request at a time.
''' /oauth/authorize issues a code bound to client_id and redirect_uri. /authenticate takes that
''' code only once, checks it against the same pair and returns a bearer token. Certificate lookups
''' need a token that was issued this way, and they read the authenticators file again on every
''' call.
''' </summary>
Public Module Qscd
    Private ReadOnly Codigos As New Dictionary(Of String, String)
    Private ReadOnly Tokens As New HashSet(Of String)
    Private Autenticadores As String = "stubs/authenticators.txt"

    Sub Main(args As String())
        If args.Length > 2 Then Autenticadores = args(2)
        SqlServer.Iniciar(If(args.Length > 1, CInt(args(1)), 14330))
        Servir(If(args.Length > 0, CInt(args(0)), 8765))
    End Sub

    Private Sub Servir(porta As Integer)
        Dim _listener As New HttpListener
        _listener.Prefixes.Add("http://127.0.0.1:" & porta & "/")
        _listener.Start()
        Console.WriteLine("Signing-service stand-in on http://127.0.0.1:" & porta)
        Do
            Dim _c = _listener.GetContext()
            Try
                Responder(_c)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                _c.Response.StatusCode = 500
                _c.Response.Close()
            End Try
        Loop
    End Sub

    Private Function NovoValor() As String
        Return Guid.NewGuid().ToString("N")
    End Function

    Private Sub Responder(c As HttpListenerContext)
        Dim _q = c.Request.QueryString
        Dim _estado As Integer = 200
        Dim _corpo As New JObject
        Dim _pedido As String = New StreamReader(c.Request.InputStream).ReadToEnd()
        Select Case c.Request.HttpMethod & " " & c.Request.Url.AbsolutePath
            Case "GET /oauth/authorize"
                Dim _code = NovoValor()
                Codigos(_code) = _q("client_id") & " " & _q("redirect_uri")
                c.Response.RedirectLocation = _q("redirect_uri") & "/?code=" & _code
                _corpo("code") = _code
                _estado = 302
            Case "POST /authenticate"
                Dim _f As New Dictionary(Of String, String)
                For Each _par In _pedido.Split("&"c)
                    Dim _kv = _par.Split("="c)
                    _f(WebUtility.UrlDecode(_kv(0))) = WebUtility.UrlDecode(_kv.Last())
                Next
                Dim _dono As String = Nothing
                If _f.ContainsKey("code") AndAlso Codigos.TryGetValue(_f("code"), _dono) Then Codigos.Remove(_f("code"))
                If _dono IsNot Nothing AndAlso _dono = _f("client_id") & " " & _f("redirect_uri") AndAlso
                   _f("grant_type") = "authorization_code" AndAlso _f("client_secret") <> "" Then
                    Dim _token = NovoValor()
                    Tokens.Add(_token)
                    _corpo("access_token") = _token
                    _corpo("token_type") = "Bearer"
                Else
                    _estado = 400
                    _corpo("error") = "invalid_grant"
                End If
            Case "POST /totp/getCertificateByTOTPID"
                Dim _auth As String = If(c.Request.Headers("Authorization"), "")
                Dim _totp As String = JObject.Parse(_pedido)("totpID")
                Dim _linha = File.ReadAllLines(Autenticadores).Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).
                    FirstOrDefault(Function(p) p.Length = 2 AndAlso p(0) = _totp)
                If Not _auth.StartsWith("Bearer ") OrElse Not Tokens.Contains(_auth.Substring(7)) Then
                    _estado = 401
                    _corpo("error") = "invalid_token"
                ElseIf _linha Is Nothing Then
                    _estado = 404
                    _corpo("error") = "unknown totpID"
                Else
                    _corpo("certAlias") = _linha(1)
                End If
            Case Else
                _estado = 404
                _corpo("error") = "not found"
        End Select
        Console.WriteLine(c.Request.HttpMethod & " " & c.Request.RawUrl & " -> " & _estado & " " & _corpo.ToString(Newtonsoft.Json.Formatting.None))
        Dim _bytes = Encoding.UTF8.GetBytes(_corpo.ToString())
        c.Response.StatusCode = _estado
        c.Response.ContentType = "application/json"
        c.Response.OutputStream.Write(_bytes, 0, _bytes.Length)
        c.Response.Close()
    End Sub

End Module
