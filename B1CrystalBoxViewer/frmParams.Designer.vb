<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParams
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmParams))
        Me.bOk = New System.Windows.Forms.Button()
        Me.bAnnuler = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.cDefaultMode = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cAuthWin = New System.Windows.Forms.CheckBox()
        Me.tBase = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tServer = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tPassword = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tLogin = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cReplaceLogin = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cUseSSL = New System.Windows.Forms.CheckBox()
        Me.tExpediteur = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cFormatMail = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tPasswordSMTP = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tLoginSMTP = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cSMTPAuth = New System.Windows.Forms.CheckBox()
        Me.tServeurSMTP = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.bTestMail = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'bOk
        '
        Me.bOk.Location = New System.Drawing.Point(160, 313)
        Me.bOk.Name = "bOk"
        Me.bOk.Size = New System.Drawing.Size(105, 29)
        Me.bOk.TabIndex = 9
        Me.bOk.Text = "&OK"
        Me.bOk.UseVisualStyleBackColor = True
        '
        'bAnnuler
        '
        Me.bAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bAnnuler.Location = New System.Drawing.Point(288, 313)
        Me.bAnnuler.Name = "bAnnuler"
        Me.bAnnuler.Size = New System.Drawing.Size(105, 29)
        Me.bAnnuler.TabIndex = 10
        Me.bAnnuler.Text = "&Annuler"
        Me.bAnnuler.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(385, 291)
        Me.TabControl1.TabIndex = 11
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cDefaultMode)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.cAuthWin)
        Me.TabPage1.Controls.Add(Me.tBase)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.tServer)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.tPassword)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.tLogin)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.cReplaceLogin)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(377, 265)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Connexion base de données"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'cDefaultMode
        '
        Me.cDefaultMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cDefaultMode.FormattingEnabled = True
        Me.cDefaultMode.Items.AddRange(New Object() {"MSSQL", "B1A", "B1H"})
        Me.cDefaultMode.Location = New System.Drawing.Point(145, 12)
        Me.cDefaultMode.Name = "cDefaultMode"
        Me.cDefaultMode.Size = New System.Drawing.Size(142, 21)
        Me.cDefaultMode.TabIndex = 32
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(29, 15)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(91, 13)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "Mode par défaut :"
        '
        'cAuthWin
        '
        Me.cAuthWin.AutoSize = True
        Me.cAuthWin.Location = New System.Drawing.Point(144, 116)
        Me.cAuthWin.Name = "cAuthWin"
        Me.cAuthWin.Size = New System.Drawing.Size(143, 17)
        Me.cAuthWin.TabIndex = 23
        Me.cAuthWin.Text = "Authentification windows"
        Me.cAuthWin.UseVisualStyleBackColor = True
        '
        'tBase
        '
        Me.tBase.Location = New System.Drawing.Point(144, 209)
        Me.tBase.Name = "tBase"
        Me.tBase.Size = New System.Drawing.Size(143, 20)
        Me.tBase.TabIndex = 22
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(102, 212)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(37, 13)
        Me.Label10.TabIndex = 21
        Me.Label10.Text = "Base :"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(80, 161)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 13)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Optionnel :"
        '
        'tServer
        '
        Me.tServer.Location = New System.Drawing.Point(144, 183)
        Me.tServer.Name = "tServer"
        Me.tServer.Size = New System.Drawing.Size(143, 20)
        Me.tServer.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(96, 186)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Serveur :"
        '
        'tPassword
        '
        Me.tPassword.Location = New System.Drawing.Point(145, 90)
        Me.tPassword.Name = "tPassword"
        Me.tPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tPassword.Size = New System.Drawing.Size(142, 20)
        Me.tPassword.TabIndex = 17
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(80, 90)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Password :"
        '
        'tLogin
        '
        Me.tLogin.Location = New System.Drawing.Point(145, 64)
        Me.tLogin.Name = "tLogin"
        Me.tLogin.Size = New System.Drawing.Size(142, 20)
        Me.tLogin.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(100, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Login :"
        '
        'cReplaceLogin
        '
        Me.cReplaceLogin.AutoSize = True
        Me.cReplaceLogin.Location = New System.Drawing.Point(32, 42)
        Me.cReplaceLogin.Name = "cReplaceLogin"
        Me.cReplaceLogin.Size = New System.Drawing.Size(292, 17)
        Me.cReplaceLogin.TabIndex = 13
        Me.cReplaceLogin.Text = "Remplacer les informations de connexion des états par..."
        Me.cReplaceLogin.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.bTestMail)
        Me.TabPage2.Controls.Add(Me.cUseSSL)
        Me.TabPage2.Controls.Add(Me.tExpediteur)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.cFormatMail)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.tPasswordSMTP)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.tLoginSMTP)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.cSMTPAuth)
        Me.TabPage2.Controls.Add(Me.tServeurSMTP)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(377, 265)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Envoi d'email"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cUseSSL
        '
        Me.cUseSSL.AutoSize = True
        Me.cUseSSL.Location = New System.Drawing.Point(103, 42)
        Me.cUseSSL.Name = "cUseSSL"
        Me.cUseSSL.Size = New System.Drawing.Size(105, 17)
        Me.cUseSSL.TabIndex = 33
        Me.cUseSSL.Text = "Utiliser SSL/TLS"
        Me.cUseSSL.UseVisualStyleBackColor = True
        '
        'tExpediteur
        '
        Me.tExpediteur.Location = New System.Drawing.Point(103, 138)
        Me.tExpediteur.Name = "tExpediteur"
        Me.tExpediteur.Size = New System.Drawing.Size(219, 20)
        Me.tExpediteur.TabIndex = 32
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(30, 139)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(63, 13)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "Expéditeur :"
        '
        'cFormatMail
        '
        Me.cFormatMail.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cFormatMail.FormattingEnabled = True
        Me.cFormatMail.Items.AddRange(New Object() {"HTML 4.0", "HTML 3.2", "PDF", "Word", "Excel", "RTF"})
        Me.cFormatMail.Location = New System.Drawing.Point(178, 174)
        Me.cFormatMail.Name = "cFormatMail"
        Me.cFormatMail.Size = New System.Drawing.Size(144, 21)
        Me.cFormatMail.TabIndex = 30
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(22, 176)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(150, 13)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "Envoyer par défaut au format :"
        '
        'tPasswordSMTP
        '
        Me.tPasswordSMTP.Location = New System.Drawing.Point(139, 112)
        Me.tPasswordSMTP.Name = "tPasswordSMTP"
        Me.tPasswordSMTP.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tPasswordSMTP.Size = New System.Drawing.Size(142, 20)
        Me.tPasswordSMTP.TabIndex = 28
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(74, 112)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 13)
        Me.Label5.TabIndex = 27
        Me.Label5.Text = "Password :"
        '
        'tLoginSMTP
        '
        Me.tLoginSMTP.Location = New System.Drawing.Point(139, 86)
        Me.tLoginSMTP.Name = "tLoginSMTP"
        Me.tLoginSMTP.Size = New System.Drawing.Size(142, 20)
        Me.tLoginSMTP.TabIndex = 26
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(94, 89)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Login :"
        '
        'cSMTPAuth
        '
        Me.cSMTPAuth.AutoSize = True
        Me.cSMTPAuth.Location = New System.Drawing.Point(71, 65)
        Me.cSMTPAuth.Name = "cSMTPAuth"
        Me.cSMTPAuth.Size = New System.Drawing.Size(210, 17)
        Me.cSMTPAuth.TabIndex = 24
        Me.cSMTPAuth.Text = "ce serveur requiert une authentification"
        Me.cSMTPAuth.UseVisualStyleBackColor = True
        '
        'tServeurSMTP
        '
        Me.tServeurSMTP.Location = New System.Drawing.Point(103, 16)
        Me.tServeurSMTP.Name = "tServeurSMTP"
        Me.tServeurSMTP.Size = New System.Drawing.Size(219, 20)
        Me.tServeurSMTP.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 13)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Serveur SMTP :"
        '
        'bTestMail
        '
        Me.bTestMail.Location = New System.Drawing.Point(217, 201)
        Me.bTestMail.Name = "bTestMail"
        Me.bTestMail.Size = New System.Drawing.Size(105, 29)
        Me.bTestMail.TabIndex = 34
        Me.bTestMail.Text = "&Tester"
        Me.bTestMail.UseVisualStyleBackColor = True
        '
        'frmParams
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bAnnuler
        Me.ClientSize = New System.Drawing.Size(409, 353)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.bAnnuler)
        Me.Controls.Add(Me.bOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmParams"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Paramètres"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bOk As System.Windows.Forms.Button
    Friend WithEvents bAnnuler As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tServer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tLogin As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cReplaceLogin As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents cFormatMail As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tPasswordSMTP As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tLoginSMTP As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cSMTPAuth As System.Windows.Forms.CheckBox
    Friend WithEvents tServeurSMTP As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tExpediteur As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tBase As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cAuthWin As System.Windows.Forms.CheckBox
    Friend WithEvents cUseSSL As System.Windows.Forms.CheckBox
    Friend WithEvents cDefaultMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents bTestMail As System.Windows.Forms.Button
End Class
