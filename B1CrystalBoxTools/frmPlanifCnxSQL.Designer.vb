<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlanifCnxSQL
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbLog = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbPass = New System.Windows.Forms.TextBox()
        Me.cbCnxSec = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbServerType = New System.Windows.Forms.ComboBox()
        Me.tServerName = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Serveur SQL"
        '
        'tbLog
        '
        Me.tbLog.Location = New System.Drawing.Point(27, 122)
        Me.tbLog.Name = "tbLog"
        Me.tbLog.Size = New System.Drawing.Size(187, 20)
        Me.tbLog.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 106)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Login"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 145)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Mot de passe"
        '
        'tbPass
        '
        Me.tbPass.Location = New System.Drawing.Point(27, 161)
        Me.tbPass.Name = "tbPass"
        Me.tbPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbPass.Size = New System.Drawing.Size(187, 20)
        Me.tbPass.TabIndex = 4
        '
        'cbCnxSec
        '
        Me.cbCnxSec.AutoSize = True
        Me.cbCnxSec.Location = New System.Drawing.Point(15, 86)
        Me.cbCnxSec.Name = "cbCnxSec"
        Me.cbCnxSec.Size = New System.Drawing.Size(146, 17)
        Me.cbCnxSec.TabIndex = 6
        Me.cbCnxSec.Text = "Authentification Windows"
        Me.cbCnxSec.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(11, 188)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(203, 23)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Connexion"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Type"
        '
        'cbServerType
        '
        Me.cbServerType.FormattingEnabled = True
        Me.cbServerType.Location = New System.Drawing.Point(15, 59)
        Me.cbServerType.Name = "cbServerType"
        Me.cbServerType.Size = New System.Drawing.Size(199, 21)
        Me.cbServerType.TabIndex = 8
        '
        'tServerName
        '
        Me.tServerName.Location = New System.Drawing.Point(15, 19)
        Me.tServerName.Name = "tServerName"
        Me.tServerName.Size = New System.Drawing.Size(199, 20)
        Me.tServerName.TabIndex = 10
        '
        'frmPlanifCnxSQL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(227, 226)
        Me.Controls.Add(Me.tServerName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cbServerType)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.cbCnxSec)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbPass)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbLog)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmPlanifCnxSQL"
        Me.Text = "Connexion au serveur SQL"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents tbLog As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents tbPass As TextBox
    Friend WithEvents cbCnxSec As CheckBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents cbServerType As ComboBox
    Friend WithEvents tServerName As TextBox

End Class
