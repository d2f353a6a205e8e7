<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btopen = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.web1 = New System.Windows.Forms.WebBrowser()
        Me.txCode = New System.Windows.Forms.TextBox()
        Me.pnToken = New System.Windows.Forms.Panel()
        Me.pnReg = New System.Windows.Forms.Panel()
        Me.btReg = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.pnAuth = New System.Windows.Forms.Panel()
        Me.btweb = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btAuth = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SECRET = New System.Windows.Forms.TextBox()
        Me.TOTPID = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Info = New System.Windows.Forms.TextBox()
        Me.btToken = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ecrAlias = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ecrToken = New System.Windows.Forms.TextBox()
        Me.txSecret = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txHttp = New System.Windows.Forms.TextBox()
        Me.txClienteID = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.label4 = New System.Windows.Forms.Label()
        Me.etxtURL = New System.Windows.Forms.TextBox()
        Me.pnToken.SuspendLayout()
        Me.pnReg.SuspendLayout()
        Me.pnAuth.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btopen
        '
        Me.btopen.Location = New System.Drawing.Point(3, 8)
        Me.btopen.Name = "btopen"
        Me.btopen.Size = New System.Drawing.Size(379, 29)
        Me.btopen.TabIndex = 4
        Me.btopen.Text = "1 - INICIAR PROCESSO DE REGISTO DA ASSINATURA DIGITAL"
        Me.btopen.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(13, 77)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(515, 34)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "???"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'web1
        '
        Me.web1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.web1.Location = New System.Drawing.Point(12, 117)
        Me.web1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.web1.Name = "web1"
        Me.web1.ScriptErrorsSuppressed = True
        Me.web1.Size = New System.Drawing.Size(516, 393)
        Me.web1.TabIndex = 3
        '
        'txCode
        '
        Me.txCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txCode.Location = New System.Drawing.Point(388, 8)
        Me.txCode.Name = "txCode"
        Me.txCode.Size = New System.Drawing.Size(123, 26)
        Me.txCode.TabIndex = 5
        '
        'pnToken
        '
        Me.pnToken.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnToken.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnToken.Controls.Add(Me.pnReg)
        Me.pnToken.Controls.Add(Me.pnAuth)
        Me.pnToken.Controls.Add(Me.Info)
        Me.pnToken.Controls.Add(Me.btToken)
        Me.pnToken.Location = New System.Drawing.Point(534, 9)
        Me.pnToken.Name = "pnToken"
        Me.pnToken.Size = New System.Drawing.Size(364, 501)
        Me.pnToken.TabIndex = 1
        Me.pnToken.Visible = False
        '
        'pnReg
        '
        Me.pnReg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnReg.Controls.Add(Me.btReg)
        Me.pnReg.Controls.Add(Me.Label8)
        Me.pnReg.Location = New System.Drawing.Point(12, 205)
        Me.pnReg.Name = "pnReg"
        Me.pnReg.Size = New System.Drawing.Size(338, 107)
        Me.pnReg.TabIndex = 14
        Me.pnReg.Visible = False
        '
        'btReg
        '
        Me.btReg.Location = New System.Drawing.Point(6, 49)
        Me.btReg.Name = "btReg"
        Me.btReg.Size = New System.Drawing.Size(327, 41)
        Me.btReg.TabIndex = 14
        Me.btReg.Text = "4 - Registar assinatura"
        Me.btReg.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(-6, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(343, 34)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "AUTORIZADOR VÁLIDO"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnAuth
        '
        Me.pnAuth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnAuth.Controls.Add(Me.btweb)
        Me.pnAuth.Controls.Add(Me.Label7)
        Me.pnAuth.Controls.Add(Me.btAuth)
        Me.pnAuth.Controls.Add(Me.Label6)
        Me.pnAuth.Controls.Add(Me.SECRET)
        Me.pnAuth.Controls.Add(Me.TOTPID)
        Me.pnAuth.Controls.Add(Me.Label5)
        Me.pnAuth.Location = New System.Drawing.Point(12, 66)
        Me.pnAuth.Name = "pnAuth"
        Me.pnAuth.Size = New System.Drawing.Size(338, 133)
        Me.pnAuth.TabIndex = 13
        Me.pnAuth.Visible = False
        '
        'btweb
        '
        Me.btweb.Location = New System.Drawing.Point(266, 7)
        Me.btweb.Name = "btweb"
        Me.btweb.Size = New System.Drawing.Size(27, 20)
        Me.btweb.TabIndex = 13
        Me.btweb.Text = "?"
        Me.btweb.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(-5, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(342, 34)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "AUTORIZADOR"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btAuth
        '
        Me.btAuth.Location = New System.Drawing.Point(6, 90)
        Me.btAuth.Name = "btAuth"
        Me.btAuth.Size = New System.Drawing.Size(327, 38)
        Me.btAuth.TabIndex = 6
        Me.btAuth.Text = " 3 - Validar autorizador"
        Me.btAuth.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "ID :"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SECRET
        '
        Me.SECRET.Location = New System.Drawing.Point(53, 62)
        Me.SECRET.Name = "SECRET"
        Me.SECRET.Size = New System.Drawing.Size(280, 20)
        Me.SECRET.TabIndex = 11
        Me.SECRET.Text = "YOUR_TOTP_SECRET"
        '
        'TOTPID
        '
        Me.TOTPID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TOTPID.Location = New System.Drawing.Point(53, 37)
        Me.TOTPID.Name = "TOTPID"
        Me.TOTPID.Size = New System.Drawing.Size(280, 21)
        Me.TOTPID.TabIndex = 9
        Me.TOTPID.Text = "YOUR_TOTP_ID"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(3, 65)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Secret :"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Info
        '
        Me.Info.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Info.Location = New System.Drawing.Point(14, 318)
        Me.Info.Multiline = True
        Me.Info.Name = "Info"
        Me.Info.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Info.Size = New System.Drawing.Size(336, 168)
        Me.Info.TabIndex = 5
        '
        'btToken
        '
        Me.btToken.Location = New System.Drawing.Point(12, 8)
        Me.btToken.Name = "btToken"
        Me.btToken.Size = New System.Drawing.Size(338, 45)
        Me.btToken.TabIndex = 0
        Me.btToken.Text = "2 - Obter Autorização / Inserir dados do Autorizador"
        Me.btToken.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.etxtURL)
        Me.Panel1.Controls.Add(Me.txCode)
        Me.Panel1.Controls.Add(Me.btopen)
        Me.Panel1.Location = New System.Drawing.Point(12, 9)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(516, 65)
        Me.Panel1.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.ecrAlias)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.ecrToken)
        Me.Panel2.Controls.Add(Me.txSecret)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.txHttp)
        Me.Panel2.Controls.Add(Me.txClienteID)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.label4)
        Me.Panel2.Location = New System.Drawing.Point(16, 341)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(412, 169)
        Me.Panel2.TabIndex = 4
        Me.Panel2.Visible = False
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(3, 127)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(67, 20)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "CERTALIAS"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ecrAlias
        '
        Me.ecrAlias.Location = New System.Drawing.Point(76, 127)
        Me.ecrAlias.Name = "ecrAlias"
        Me.ecrAlias.Size = New System.Drawing.Size(326, 20)
        Me.ecrAlias.TabIndex = 16
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(3, 105)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 20)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "TOKEN"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ecrToken
        '
        Me.ecrToken.Location = New System.Drawing.Point(76, 105)
        Me.ecrToken.Name = "ecrToken"
        Me.ecrToken.Size = New System.Drawing.Size(326, 20)
        Me.ecrToken.TabIndex = 14
        '
        'txSecret
        '
        Me.txSecret.Location = New System.Drawing.Point(76, 56)
        Me.txSecret.Name = "txSecret"
        Me.txSecret.Size = New System.Drawing.Size(178, 20)
        Me.txSecret.TabIndex = 13
        Me.txSecret.Text = "YOUR_TEST_CLIENT_SECRET"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(13, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Secret :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txHttp
        '
        Me.txHttp.Location = New System.Drawing.Point(76, 79)
        Me.txHttp.Name = "txHttp"
        Me.txHttp.Size = New System.Drawing.Size(178, 20)
        Me.txHttp.TabIndex = 11
        Me.txHttp.Text = "http://localhost/cyraren"
        '
        'txClienteID
        '
        Me.txClienteID.Location = New System.Drawing.Point(76, 31)
        Me.txClienteID.Name = "txClienteID"
        Me.txClienteID.Size = New System.Drawing.Size(178, 20)
        Me.txClienteID.TabIndex = 9
        Me.txClienteID.Text = "YOUR_CLIENT_ID"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(13, 31)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Clente ID :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(13, 79)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(57, 13)
        Me.label4.TabIndex = 10
        Me.label4.Text = "Http :"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'etxtURL
        '
        Me.etxtURL.Location = New System.Drawing.Point(8, 38)
        Me.etxtURL.Name = "etxtURL"
        Me.etxtURL.Size = New System.Drawing.Size(502, 20)
        Me.etxtURL.TabIndex = 6
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(910, 524)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnToken)
        Me.Controls.Add(Me.web1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmMain"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ativar Assinatura Eletrónica na Faturação"
        Me.pnToken.ResumeLayout(False)
        Me.pnToken.PerformLayout()
        Me.pnReg.ResumeLayout(False)
        Me.pnAuth.ResumeLayout(False)
        Me.pnAuth.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btopen As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents web1 As System.Windows.Forms.WebBrowser
    Friend WithEvents txCode As System.Windows.Forms.TextBox
    Friend WithEvents pnToken As System.Windows.Forms.Panel
    Friend WithEvents btToken As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Info As System.Windows.Forms.TextBox
    Friend WithEvents btAuth As System.Windows.Forms.Button
    Friend WithEvents SECRET As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TOTPID As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pnAuth As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents pnReg As System.Windows.Forms.Panel
    Friend WithEvents btReg As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btweb As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txSecret As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txHttp As System.Windows.Forms.TextBox
    Friend WithEvents txClienteID As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ecrAlias As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ecrToken As System.Windows.Forms.TextBox
    Friend WithEvents etxtURL As System.Windows.Forms.TextBox

End Class
