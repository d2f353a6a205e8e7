' Runs an OAuth authorization-code flow against a remote signing service, then saves the resulting
' credentials to the database. The embedded browser opens the authorize page, and the title-change
' handler captures the code from the redirect. A background task exchanges the code for an access
' token. The token then turns a TOTP id into a certificate alias. Finally the values are encrypted
' one by one and written to ConfigDoc under keys 001 to 008 in a single transaction. The steps
' share state through the token, alias and two flags, so they must run in the order open, token,
' authorize, register.
Imports System.Net
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient

Public Class frmMain
    Private sClienteID As String = "YOUR_CLIENT_ID"
    Private sHttp As String = "http://localhost/cyraren"
    ''' <summary>
    ''' Last URL seen by the title-change handler, so that repeated title events for the same page
    ''' do not capture the code again.
    ''' </summary>
    Private LastResult As String
    Private bResult As String = False
    Private m_AppName As String
    Private m_Mensagem As String
    ''' <summary>
    ''' Filled by PedirToken, then sent as the bearer credential to the certificate lookup and saved
    ''' as value 5 on registration.
    ''' </summary>
    Private m_Token As String
    Private m_certAlias As String
    ''' <summary>
    ''' Becomes True only after a certificate alias has been returned; it gates registration and the
    ''' prompt shown on closing.
    ''' </summary>
    Private m_podeRegistar As Boolean
    Private m_NifEmpresa As String
    Private m_AppDigital As String
    Private m_Teste As Boolean
    Private m_ConnectString As String
    Private m_RegistoFeito As Boolean

    ''' <summary>
    ''' These delegates let the background token task run UI updates on the form's thread through
    ''' Invoke.
    ''' </summary>
    Private Delegate Sub MensagemDelegate(ByVal Text As String)
    Private Delegate Sub PassarMsgDelegate(ByVal Text As String, ByVal b As Boolean)

    ''' <summary>
    ''' The flag picks the test or production signing host and adds a suffix to the window title;
    ''' the environment variable, when set, overrides either host.
    ''' </summary>
    Public Sub New(sAppName As String, sNifEmpresa As String, ByVal bAmbienteDev As Boolean, ByVal sconnectString As String)

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        m_AppName = sAppName & IIf(bAmbienteDev, " (Ambiente de Teste)", "")
        m_Teste = bAmbienteDev
        etxtURL.Text = ""

        If m_Teste Then
            m_AppDigital = "https://qscd-dev.digitalsign.pt"
        Else
            m_AppDigital = "https://qscd.digitalsign.pt"
        End If
        ' ELDARIX_QSCD_URL, when set, points the form at another signing host (such as a local one).
        If Environ("ELDARIX_QSCD_URL") <> "" Then m_AppDigital = Environ("ELDARIX_QSCD_URL")

        m_NifEmpresa = sNifEmpresa
        m_ConnectString = sconnectString
        m_RegistoFeito = False
        m_podeRegistar = False

    End Sub


    ''' <summary>
    ''' Fills the client secret for the selected environment; in production it also clears both TOTP
    ''' fields.
    ''' </summary>
    Private Sub FLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = m_AppName
        Label1.Text = m_ConnectString
        m_Token = ""
        If m_Teste = True Then
            txSecret.Text = "YOUR_TEST_CLIENT_SECRET"
        Else
            txSecret.Text = "YOUR_CLIENT_SECRET"
            TOTPID.Text = ""
            SECRET.Text = ""
        End If
    End Sub

    Private Sub Mensagem(s As String)
        Info.Text = s
    End Sub

    ''' <summary>
    ''' When bSucess is True, this shows and enables the authorization panel and disables the token
    ''' button so the same code is not exchanged twice; the registration panel is hidden in every
    ''' case.
    ''' </summary>
    Private Sub MostraToken(s As String, bSucess As Boolean)
        Info.Text = s
        pnAuth.Visible = bSucess
        pnAuth.Enabled = bSucess
        ecrToken.Text = m_Token
        btToken.Enabled = Not bSucess
        pnReg.Visible = False
    End Sub


    ''' <summary>
    ''' Resets every panel, flag, token and alias so each new authorization starts from a clean
    ''' state.
    ''' </summary>
    Private Sub Btopen_Click(sender As Object, e As EventArgs) Handles btopen.Click
        Dim _ClienteID As String = txClienteID.Text.Trim & "&"
        Dim _Http As String = txHttp.Text.Trim & "&"

        pnToken.Visible = False
        pnToken.Enabled = True

        pnAuth.Visible = False
        pnAuth.Enabled = True

        pnReg.Visible = False
        pnReg.Enabled = True

        m_podeRegistar = False
        m_RegistoFeito = False
        m_certAlias = ""
        m_Token = ""

        web1.Visible = True
        Dim _Url As String = m_AppDigital +
            "/oauth/authorize?response_type=code" +
            "&client_id=" & _ClienteID &
            "redirect_uri=" & _Http &
            "scope=totp"
        etxtURL.Text = _Url
        web1.Navigate(New Uri(_Url))

    End Sub

    Private Sub Web1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles web1.DocumentCompleted
    End Sub

    Private Sub Web1_DocumentTitleChanged(sender As Object, e As EventArgs) Handles web1.DocumentTitleChanged
        Dim _w As WebBrowser = sender
        Label1.Text = _w.Document.Url.AbsoluteUri
        Dim stringUrl As String = ""
        Dim stringValidation As String = txHttp.Text.Trim & "/?code="
        stringUrl = Label1.Text
        If LastResult <> stringUrl Then
            ' The length check keeps Substring from throwing on URLs shorter than the prefix.
            If stringUrl.Length >= stringValidation.Length AndAlso stringUrl.Substring(0, stringValidation.Length).ToUpper = stringValidation.ToUpper Then
                txCode.Text = stringUrl.Substring(stringValidation.Length)
                pnToken.Visible = True
                btToken.Enabled = True
                web1.Visible = False
            End If

        End If
        LastResult = stringUrl
    End Sub

    ' Método Que permite aceder aos dados de Autorização
    Private Sub BtToken_Click(sender As Object, e As EventArgs) Handles btToken.Click
        Try
            ' PedirToken runs on a thread-pool thread. Because it is an Async Sub, this Catch only
            ' sees failures to create or start the task; request errors are handled inside
            ' PedirToken.
            Dim wait As New System.Threading.Tasks.Task(AddressOf PedirToken)
            Info.Text = "..."
            wait.Start()
        Catch ex As Exception
            Info.Text = ex.Message
        End Try

    End Sub
    ''' <summary>
    ''' Posts an authorization_code grant with the client credentials and the captured code to
    ''' /authenticate, then keeps the access_token from the JSON reply.
    ''' </summary>
    Private Async Sub PedirToken()
        Try
            Dim Handler As HttpClientHandler = New HttpClientHandler
            Handler.UseCookies = False
            Using _Http_Client As HttpClient = New HttpClient(Handler)

                Dim _msg As HttpRequestMessage = New HttpRequestMessage

                Me.Invoke(New PassarMsgDelegate(AddressOf MostraToken), "Obter Token...", False)
                _msg.Method = HttpMethod.Post
                _msg.RequestUri = New Uri(m_AppDigital & "/authenticate")

                ' The text boxes are read through Invoke because this method is not running on the
                ' UI thread.
                _msg.Content = Me.Invoke(New Func(Of HttpContent)(Function() New FormUrlEncodedContent(New Dictionary(Of String, String) From {
                        {"client_id", txClienteID.Text.Trim},
                        {"client_secret", txSecret.Text.Trim},
                        {"grant_type", "authorization_code"},
                        {"code", txCode.Text.Trim},
                        {"redirect_uri", txHttp.Text.Trim}
                     })))
                Using _response As HttpResponseMessage = Await _Http_Client.SendAsync(_msg)
                    ' Any non-success status throws here, so the server's failure reaches the
                    ' Catch below as an exception message.
                    _response.EnsureSuccessStatusCode()
                    Dim _res As String = Await _response.Content.ReadAsStringAsync()
                    If _response.IsSuccessStatusCode Then
                        Dim _d = JsonConvert.DeserializeObject(_res)
                        ' The parsed reply is a late-bound JSON object; indexing it by name yields
                        ' the token value, which is converted to a string.
                        m_Token = _d("access_token")
                        Me.Invoke(New PassarMsgDelegate(AddressOf MostraToken), "Token obtido com sucesso", True)
                    Else
                        m_Token = ""
                        m_Mensagem = " Erro:" & vbCrLf & _res
                        Me.Invoke(New PassarMsgDelegate(AddressOf MostraToken), m_Mensagem, False)
                    End If
                End Using
            End Using
        Catch ex As Exception
            Me.Invoke(New PassarMsgDelegate(AddressOf MostraToken), ex.Message, False)
            MsgBox(ex.Message, vbCritical Or vbOKOnly, "Obter Token")
        End Try
    End Sub

    ''' <summary>
    ''' Blocks on .Result while it posts the TOTP id with the bearer token. On success it stores the
    ''' certificate alias, shows the registration panel and locks the authorization panel.
    ''' </summary>
    Private Sub BtAuth_Click(sender As Object, e As EventArgs) Handles btAuth.Click
        Dim _OBJ As Object = New JObject()
        _OBJ("totpID") = TOTPID.Text.Trim

        Try
            Using Handler As HttpClientHandler = New HttpClientHandler
                Using _Http_Client As HttpClient = New HttpClient(Handler)
                    _Http_Client.DefaultRequestHeaders.Clear()
                    _Http_Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
                    _Http_Client.DefaultRequestHeaders.TryAddWithoutValidation("Content-Type", "application/json")
                    _Http_Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", m_Token)
                    Dim _response As HttpResponseMessage = _Http_Client.PostAsync(New Uri(m_AppDigital & "/totp/getCertificateByTOTPID"),
                                                                                 New StringContent(_OBJ.ToString, Encoding.UTF8, "application/json")).Result

                    If _response.IsSuccessStatusCode Then
                        Dim _res = _response.Content.ReadAsStringAsync().Result
                        Dim _d = JsonConvert.DeserializeObject(_res)
                        m_certAlias = _d("certAlias")
                        ecrAlias.Text = m_certAlias

                        pnReg.Visible = True
                        pnAuth.Enabled = False
                        m_podeRegistar = True

                    Else
                        pnReg.Visible = False
                        Info.Text = "Falha ao validar autorizador..."
                        m_podeRegistar = False

                    End If

                End Using
            End Using
        Catch ex As Exception
            ' GetBaseException unwraps the exception that .Result wraps, so the underlying cause
            ' is displayed.
            Info.Text = "Falha ao validar autorizador..." & vbCrLf & ex.GetBaseException().Message
        End Try

    End Sub

    ''' <summary>
    ''' The user is asked only when an alias was obtained but not registered; choosing Cancel keeps
    ''' the form open.
    ''' </summary>
    Private Sub FClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If m_podeRegistar And (Not m_RegistoFeito) Then
            If MsgBox("Assinatura não está registada. Pretende abandonar o processo", vbOKCancel Or vbOKOnly, Me.m_AppName) = vbCancel Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub Btweb_Click(sender As Object, e As EventArgs) Handles btweb.Click
        ' Opens the authenticator management page for the current environment in the default
        ' browser.
        Process.Start(CStr(IIf(m_Teste, "https://gapi-dev.digitalsign.pt/#/authenticators", "https://gapi.digitalsign.pt/#/authenticators")))
    End Sub

    ''' <summary>
    ''' Saves eight values: status, client id, secret, redirect, token, TOTP id, TOTP secret and
    ''' alias. Each is stored encrypted, replacing any previous set.
    ''' </summary>
    Private Sub BtReg_Click(sender As Object, e As EventArgs) Handles btReg.Click
        If m_podeRegistar Then
            Dim connection As SqlConnection
            Dim iOk As Boolean = False
            Dim Comando As SqlCommand
            ' Indexes 1 to 8 match keys 001 to 008 in the loop below.
            Dim _valor(10) As String
            Dim sSQL As String = ""
            Dim _crypta As cls2004Criptar = New cls2004Criptar
            Dim sEnc As String = ""

            Try
                connection = New SqlConnection(m_ConnectString)
                connection.Open()          ' abre coneccao 
                Comando = New SqlCommand       ' inicializa o objecto comando 
                _valor(1) = "ATIVA"
                _valor(2) = txClienteID.Text()
                _valor(3) = txSecret.Text()
                _valor(4) = txHttp.Text()
                _valor(5) = m_Token
                _valor(6) = TOTPID.Text()
                _valor(7) = SECRET.Text()
                _valor(8) = m_certAlias

                ' The string range works because the keys are zero-padded to three digits, so
                ' "001" to "008" sort like numbers.
                sSQL = "DELETE FROM ConfigDoc" &
                            " WHERE Codkey >= '001' AND CodKey <= '008' "
                Comando.CommandType = CommandType.Text
                Comando.CommandText = sSQL
                Comando.Connection = connection
                ' One transaction for the delete and the inserts, so a failed insert keeps the old rows.
                Comando.Transaction = connection.BeginTransaction()
                Comando.ExecuteNonQuery()   'executa 
                ' Encriptar dados 
                For i = 1 To 8
                    ' Each plain value is prefixed with the current timestamp and a "|" before
                    ' being encrypted with the company NIF.
                    sEnc = Now.ToString("yyyy-MM-dd HH:mm:ss") & "|" & _valor(i)
                    _crypta.DoEncrypta(sEnc, m_NifEmpresa)
                    ' A value whose encryption is not valid is skipped, so its key stays absent
                    ' after the delete.
                    If _crypta.Valido Then
                        sSQL = "INSERT INTO ConfigDoc ( CodKey, InfoKey, Registo) " & _
                               " VALUES ( @CodKey, @InfoKey, CONVERT ( nvarchar(19), GetDate(), 120) ) "
                        Comando.CommandText = sSQL
                        Comando.Parameters.Clear()
                        ' The loop index becomes the key, so 1 becomes "001".
                        Comando.Parameters.AddWithValue("@CodKey", i.ToString("000"))
                        Comando.Parameters.AddWithValue("@InfoKey", _crypta.Texto)
                        Comando.ExecuteNonQuery()   'executa 
                    End If
                Next

                Comando.Transaction.Commit()
                connection.Close()
                ' This is set only after the commit succeeds, so a failed insert never reports
                ' success.
                iOk = True
            Catch ex As SqlException
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Registo da assinatura digital...")
            Finally
                ' Closing also rolls back a transaction that was not committed.
                If connection IsNot Nothing Then connection.Close()
            End Try

            ' Marking the registration as done stops the closing prompt before the form closes
            ' itself.
            If iOk Then
                m_RegistoFeito = True
                MsgBox("Registo da assinatura efectuado com sucesso...", MsgBoxStyle.OkOnly Or vbInformation, "Registo da assinatura digital")
                Me.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any change to the code, including one typed or pasted by hand, reveals the token step and
    ''' hides the browser.
    ''' </summary>
    Private Sub txCode_TextChanged(sender As Object, e As EventArgs) Handles txCode.TextChanged
        pnToken.Visible = True
        btToken.Enabled = True
        web1.Visible = False
    End Sub

End Class
