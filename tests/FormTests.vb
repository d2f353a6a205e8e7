Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports EldaRix.Stubs
Imports Xunit

' Drives frmMain as the invoicing system starts it, against the stand-ins of stubs/ run in this process.
Public Class FormTests
    ''' <summary>
    ''' This value is passed to frmMain as the company and used by Decifrar as the key, so the
    ''' stored settings are expected to decrypt with the company NIF.
    ''' </summary>
    Private Const Nif As String = "500000000"
    Private Const BaseDados As String = "Server=127.0.0.1,14331;Database=Faturacao;User Id=sa;Password=x"

    Shared Sub New()
        Dim _auth = Path.GetTempFileName()
        File.WriteAllText(_auth, "# TOTP ID and alias" & vbLf & "TOTP-TESTE CERT-TESTE" & vbLf)
        ' The authorize address expected by the start-button test begins with this value.
        Environment.SetEnvironmentVariable("ELDARIX_QSCD_URL", "http://127.0.0.1:18765")
        ' Qscd.Main never returns, because Servir loops forever, so it runs on a background
        ' thread. Only the signing port is awaited: SqlServer.Iniciar starts its listener before
        ' Servir is reached, so port 14331 is already open once 18765 is.
        Dim _t As New Threading.Thread(Sub() Qscd.Main({"18765", "14331", _auth})) With {.IsBackground = True}
        _t.Start()
        Esperar(Function() Aberta(18765))
    End Sub

    ''' <summary>
    ''' A refused connection throws SocketException and gives False. Any other exception escapes to
    ''' the caller.
    ''' </summary>
    Private Shared Function Aberta(porta As Integer) As Boolean
        Try
            Using _c As New Net.Sockets.TcpClient("127.0.0.1", porta)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Polls every 20 ms for up to 20 seconds. It pumps the message loop with DoEvents so that form
    ''' events and timers keep running on this thread. After the deadline the condition is checked
    ''' once more, so a timeout fails the test instead of passing silently.
    ''' </summary>
    Private Shared Sub Esperar(condicao As Func(Of Boolean))
        Dim _fim = Now.AddSeconds(20)
        While Not condicao() AndAlso Now < _fim
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(condicao())
    End Sub

    Private Shared Function Abrir(teste As Boolean, Optional ligacao As String = BaseDados) As frmMain
        Dim _f As New frmMain("Faturacao", Nif, teste, ligacao)
        _f.Show()
        Return _f
    End Function

    ' Runs acao and answers each message box it shows with resposta; returns their texts.
    Private Shared Function ComMensagens(acao As Action, resposta As DialogResult, Optional esperadas As Integer = 1) As List(Of String)
        ' Message boxes are found by the type name MessageBoxForm, and their text is read from the
        ' non-public field msgbox_text. This ties the helper to that Windows Forms implementation.
        Dim _textos As New List(Of String)
        Dim _timer As New Timer With {.Interval = 100}
        AddHandler _timer.Tick, Sub()
                                    For Each _m In Application.OpenForms.OfType(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                        _textos.Add(_m.Text & ": " & _m.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(_m))
                                        ' Setting DialogResult closes the modal box, and
                                        ' MessageBox.Show then returns resposta.
                                        _m.Invoke(Sub() _m.DialogResult = resposta)
                                    Next
                                End Sub
        _timer.Start()
        ' A box shown inside acao runs its own modal loop, where this timer still ticks, so the
        ' box is answered before acao returns. Esperar covers boxes that appear later. With
        ' esperadas = 0 nothing is awaited, and the list holds only what appeared during acao.
        acao()
        Esperar(Function() _textos.Count >= esperadas)
        _timer.Stop()
        Return _textos
    End Function

    ' What the user does in a browser: opens the address shown under button 1 and reads the code of its redirect.
    Private Shared Sub CodigoDoServico(f As frmMain)
        ' The click fills etxtURL with the authorize address, as the start-button test checks.
        f.btopen.PerformClick()
        Using _h As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
            ' Redirects are not followed, so the 302 from /oauth/authorize can be read here rather
            ' than followed to localhost, where nothing answers.
            Dim _r = _h.GetAsync(f.etxtURL.Text).Result
            Assert.Equal(302, CInt(_r.StatusCode))
            f.txCode.Text = _r.Headers.Location.ToString().Split({"/?code="}, StringSplitOptions.None)(1)
        End Using
    End Sub

    ''' <summary>
    ''' The test waits for pnAuth instead of asserting it at once, so it also passes if the token
    ''' arrives after the click returns.
    ''' </summary>
    Private Shared Function ComToken(teste As Boolean, Optional ligacao As String = BaseDados) As frmMain
        Dim _f = Abrir(teste, ligacao)
        CodigoDoServico(_f)
        _f.btToken.PerformClick()
        Esperar(Function() _f.pnAuth.Visible)
        Return _f
    End Function

    Private Shared Function Validado(Optional ligacao As String = BaseDados) As frmMain
        Dim _f = ComToken(True, ligacao)
        _f.TOTPID.Text = "TOTP-TESTE"
        _f.btAuth.PerformClick()
        Assert.True(_f.pnReg.Visible)
        Return _f
    End Function

    ''' <summary>
    ''' Undoes cls2004Criptar. The key is SHA-256 of the UTF-8 NIF, the first 16 bytes are the IV,
    ''' and the rest is decrypted with the CBC and PKCS7 defaults of Aes.Create.
    ''' </summary>
    Private Shared Function Decifrar(texto As String, nif As String) As String
        Dim _b = Convert.FromBase64String(texto)
        Using _aes = Aes.Create(), _sha = SHA256.Create()
            _aes.Key = _sha.ComputeHash(Encoding.UTF8.GetBytes(nif))
            _aes.IV = _b.Take(16).ToArray()
            Return Encoding.UTF8.GetString(_aes.CreateDecryptor().TransformFinalBlock(_b, 16, _b.Length - 16))
        End Using
    End Function

    <Fact>
    Public Sub OpensWithTheTitleAndSecretsOfEachEnvironment()
        Using _f = Abrir(True)
            Assert.Equal("Faturacao (Ambiente de Teste)", _f.Text)
            Assert.Equal(BaseDados, _f.Label1.Text)
            Assert.Equal("YOUR_TEST_CLIENT_SECRET", _f.txSecret.Text)
            Assert.Equal("YOUR_TOTP_ID", _f.TOTPID.Text)
        End Using
        Using _f = Abrir(False)
            Assert.Equal("Faturacao", _f.Text)
            Assert.Equal("YOUR_CLIENT_SECRET", _f.txSecret.Text)
            Assert.Equal("", _f.TOTPID.Text & _f.SECRET.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartButtonBuildsTheAuthorizeUrlAndTypingACodeShowsTheTokenStep()
        Using _f = Abrir(True)
            _f.txClienteID.Text = " CLI "
            _f.btopen.PerformClick()
            ' The client ID is trimmed, so " CLI " becomes CLI, while redirect_uri and scope are
            ' fixed.
            Assert.Equal("http://127.0.0.1:18765/oauth/authorize?response_type=code&client_id=CLI&redirect_uri=http://localhost/cyraren&scope=totp", _f.etxtURL.Text)
            Assert.False(_f.pnToken.Visible)
            _f.txCode.Text = "abc"
            Assert.True(_f.pnToken.Visible And _f.btToken.Enabled And Not _f.web1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EncryptedTextDecryptsOnlyWithTheSameNif()
        Dim _c As New cls2004Criptar
        ' The text has the same "date|state" shape as the stored settings that the register test
        ' decrypts.
        _c.DoEncrypta("2026-12-16 10:00:00|ATIVA", Nif)
        Assert.True(_c.Valido)
        Assert.Equal("2026-12-16 10:00:00|ATIVA", Decifrar(_c.Texto, Nif))
        Dim _outro As String = ""
        Try
            ' A wrong key usually fails the padding check and throws, which leaves _outro empty.
            ' Otherwise it gives other text, and either outcome passes the check below.
            _outro = Decifrar(_c.Texto, "500000001")
        Catch ex As CryptographicException
        End Try
        Assert.NotEqual("2026-12-16 10:00:00|ATIVA", _outro)
        ' Encoding.UTF8.GetBytes throws on Nothing, DoEncrypta catches the exception, and Valido
        ' stays False.
        _c.DoEncrypta("x", Nothing)
        Assert.False(_c.Valido)
    End Sub

    <Fact>
    Public Sub TokenStepAcceptsTheServiceCodeAndRejectsAWrongOne()
        Using _f = ComToken(True)
            Assert.Equal("Token obtido com sucesso", _f.Info.Text)
            Assert.NotEqual("", _f.ecrToken.Text)
            Assert.False(_f.btToken.Enabled)
        End Using
        Using _f = Abrir(True)
            ' This code was never issued, so /authenticate answers 400 invalid_grant, and that
            ' status appears in the box and in Info.
            _f.txCode.Text = "errado"
            Dim _m = ComMensagens(Sub() _f.btToken.PerformClick(), DialogResult.OK)
            Assert.Contains("400", _m.Single())
            Assert.StartsWith("Obter Token: ", _m.Single())
            Esperar(Function() _f.Info.Text.Contains("400"))
            Assert.False(_f.pnAuth.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AuthenticatorStepFindsTheCertificateAliasOfAKnownTotpId()
        Using _f = Validado()
            Assert.Equal("CERT-TESTE", _f.ecrAlias.Text)
            Assert.False(_f.pnAuth.Enabled)
        End Using
        Using _f = ComToken(True)
            ' This ID is absent from the authenticators file, so the lookup answers 404.
            _f.TOTPID.Text = "TOTP-DESCONHECIDO"
            _f.btAuth.PerformClick()
            Assert.Equal("Falha ao validar autorizador...", _f.Info.Text)
            Assert.False(_f.pnReg.Visible)
        End Using
        ' With the service out of reach, the failure shows in the box and does not escape the click.
        Using _f = ComToken(True)
            ' The signing address is replaced by loopback port 1, where nothing listens, so the
            ' request fails at connect.
            GetType(frmMain).GetField("m_AppDigital", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(_f, "http://127.0.0.1:1")
            _f.btAuth.PerformClick()
            Assert.StartsWith("Falha ao validar autorizador..." & vbCrLf, _f.Info.Text)
            Assert.False(_f.pnReg.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub HelpButtonOpensTheAuthenticatorsPageOfTheEnvironment()
        ' Puts a fake xdg-open script first on PATH. The Process stub hands the address to
        ' xdg-open on Unix, and the script appends its first argument to _saida. Both chmod and
        ' the ':' separator in PATH assume a Unix system.
        Dim _pasta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim _saida = Path.Combine(_pasta, "url")
        File.WriteAllText(Path.Combine(_pasta, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & _saida & vbLf)
        ' This call names System.Diagnostics.Process, so it bypasses the stub.
        System.Diagnostics.Process.Start("chmod", "+x " & Path.Combine(_pasta, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", _pasta & ":" & Environment.GetEnvironmentVariable("PATH"))
        For Each _teste In {True, False}
            Using _f = ComToken(_teste)
                _f.btweb.PerformClick()
            End Using
        Next
        ' The script runs in a separate process, so the file is awaited. There is one line per
        ' environment: the test environment first, then production.
        Esperar(Function() File.Exists(_saida) AndAlso File.ReadAllLines(_saida).Length = 2)
        Assert.Equal({"https://gapi-dev.digitalsign.pt/#/authenticators", "https://gapi.digitalsign.pt/#/authenticators"}, File.ReadAllLines(_saida))
    End Sub

    <Fact>
    Public Sub RegisterStoresTheEightEncryptedSettingsAndCloses()
        ' ConfigDoc is shared by every test in the run, and this lock is the one the SQL sessions
        ' take. The old "005" row must be gone afterwards, because exactly eight distinct keys are
        ' expected.
        SyncLock SqlServer.ConfigDoc
            SqlServer.ConfigDoc.Add({"005", "antigo", "2020-01-01 00:00:00"})
        End SyncLock
        Dim _f = Validado()
        ' The values are listed in CodKey order, so key "003" gives CInt - 1 = 2, which is
        ' txSecret.
        Dim _esperado = {"ATIVA", _f.txClienteID.Text, _f.txSecret.Text, _f.txHttp.Text, _f.ecrToken.Text, _f.TOTPID.Text, _f.SECRET.Text, "CERT-TESTE"}
        Dim _m = ComMensagens(Sub() _f.btReg.PerformClick(), DialogResult.OK)
        Assert.Equal({"Registo da assinatura digital: Registo da assinatura efectuado com sucesso..."}, _m)
        ' A successful register closes and disposes the form, so no Using is needed.
        Assert.True(_f.IsDisposed)
        SyncLock SqlServer.ConfigDoc
            Assert.Equal({"001", "002", "003", "004", "005", "006", "007", "008"}, SqlServer.ConfigDoc.Select(Function(r) r(0)).OrderBy(Function(k) k))
            For Each _r In SqlServer.ConfigDoc
                Dim _v = Decifrar(_r(1), Nif)
                Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\|", _v)
                ' A Registo-format date has 19 characters, plus "|", so the stored value starts at
                ' index 20.
                Assert.Equal(_esperado(CInt(_r(0)) - 1), _v.Substring(20))
                Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", _r(2))
            Next
        End SyncLock
    End Sub

    <Fact>
    Public Sub WithNoServerTheErrorShowsAndClosingAsksToAbandon()
        ' Nothing listens on port 1, and Connect Timeout=3 keeps the failing connection attempt
        ' short.
        Dim _f = Validado("Server=127.0.0.1,1;Database=Faturacao;User Id=sa;Password=x;Connect Timeout=3")
        Dim _m = ComMensagens(Sub() _f.btReg.PerformClick(), DialogResult.OK)
        Assert.StartsWith("Registo da assinatura digital...: ", _m.Single())
        Assert.True(_f.Visible)
        ' Answering Cancel to the abandon question keeps the form open.
        _m = ComMensagens(Sub() _f.Close(), DialogResult.Cancel)
        Assert.Equal({"Faturacao (Ambiente de Teste): Assinatura não está registada. Pretende abandonar o processo"}, _m)
        Assert.True(_f.Visible)
        ' The start button starts over, so closing no longer asks.
        _f.btopen.PerformClick()
        ' With esperadas = 0 the list holds only the boxes shown during Close, so an empty list
        ' means no question was asked.
        Assert.Empty(ComMensagens(Sub() _f.Close(), DialogResult.Cancel, 0))
        Assert.True(_f.IsDisposed)
    End Sub

End Class
