' Lets the user edit and store the viewer's connection settings, default mode and mail settings,
' and send a test mail. ShowFrmParams opens the form modally and calls clsParams.load only after
' it closes, so anything bOk_Click saved is already stored by then. The checkbox handlers enable
' or disable the related fields. bTestMail_Click builds its message from the values currently on
' screen, not from the saved settings, so a user can try a setup before confirming it.
Imports IXVINOR_ClassLib.Objets
Imports B1CrystalBox_Viewer.CrystalBox_Viewer

Public Class frmParams

    Public Sub New()
        InitializeComponent()
        AddHandler Load, AddressOf frmParams_Load
    End Sub

    Public Shared Function ShowFrmParams() As CrystalBox_Viewer.clsParams

        Dim frmNew As frmParams

        frmNew = New frmParams
        ' ShowDialog blocks until the form closes, whether by OK or by any other way out.
        frmNew.ShowDialog()

        Return CrystalBox_Viewer.clsParams.load

    End Function

    ''' <summary>
    ''' Each value is written under the "Params" section for AppName. Both passwords pass through
    ''' StrCrypt with _K before they are saved. This is the only place the form closes itself, so
    ''' leaving any other way saves nothing.
    ''' </summary>
    Private Sub bOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOk.Click

        'params connexion
        GlobalSaveSetting(AppName, "Params", "cReplaceLogin", cReplaceLogin.Checked, Nothing)
        GlobalSaveSetting(AppName, "Params", "tServer", tServer.Text, Nothing)
        GlobalSaveSetting(AppName, "Params", "tBase", tBase.Text, Nothing)
        GlobalSaveSetting(AppName, "Params", "tLogin", tLogin.Text, Nothing)
        GlobalSaveSetting(AppName, "Params", "tPassword", StrCrypt(Me.tPassword.Text, _K), Nothing)
        GlobalSaveSetting(AppName, "Params", "cAuthWin", Me.cAuthWin.Checked, Nothing)
        'mode par défaut
        GlobalSaveSetting(AppName, "Params", "cDefaultMode", Me.cDefaultMode.Text, Nothing)

        'params mail
        GlobalSaveSetting(AppName, "Params", "tServeurSMTP", Me.tServeurSMTP.Text, Nothing)
        GlobalSaveSetting(AppName, "Params", "cUseSSL", Me.cUseSSL.Checked, Nothing)
        GlobalSaveSetting(AppName, "Params", "cSMTPAuth", Me.cSMTPAuth.Checked, Nothing)
        GlobalSaveSetting(AppName, "Params", "tLoginSMTP", Me.tLoginSMTP.Text, Nothing)
        GlobalSaveSetting(AppName, "Params", "tPasswordSMTP", StrCrypt(Me.tPasswordSMTP.Text, _K), Nothing)
        GlobalSaveSetting(AppName, "Params", "tExpediteur", Me.tExpediteur.Text, Nothing)
        GlobalSaveSetting(AppName, "Params", "cFormatMail", Me.cFormatMail.Text, Nothing)

        Me.Close()

    End Sub

    ''' <summary>
    ''' When the override is unchecked, all five connection fields are locked together.
    ''' </summary>
    Private Sub cReplaceLogin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cReplaceLogin.CheckedChanged

        If cReplaceLogin.Checked Then
            tServer.Enabled = True
            tLogin.Enabled = True
            tPassword.Enabled = True
            tBase.Enabled = True
            cAuthWin.Enabled = True
        Else
            tServer.Enabled = False
            tLogin.Enabled = False
            tPassword.Enabled = False
            tBase.Enabled = False
            cAuthWin.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Windows authentication needs no login or password, so only those two fields change. This
    ''' handler and cReplaceLogin_CheckedChanged both set these fields, and whichever runs last
    ''' decides their state.
    ''' </summary>
    Private Sub cAuthWin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cAuthWin.CheckedChanged

        If cAuthWin.Checked Then
            tLogin.Enabled = False
            tPassword.Enabled = False
        Else
            tLogin.Enabled = True
            tPassword.Enabled = True
        End If

    End Sub

    Private Sub bTestMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTestMail.Click

        Try
            ' A missing SMTP server stops the test before the support address is asked for.
            If Not TestSMTPFields() Then
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Erreur lors du contrôle des champs SMTP : " & ex.Message)
            Exit Sub
        End Try

        Try
            ' mail du support
            Dim sSupportMail As String = IXVINOR_ClassLib.Objets.InputBox("Adresse email du support : ", "Test d'envoi d'email", "", False)

            If Not IsStrEmailValid(sSupportMail) Then
                MsgBox("Le mail de support n'est pas une adresse email valide !", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' The password is taken straight from the text box, not through StrCrypt.
            Dim oEmail As New MG2S_Mail.MailTools(tExpediteur.Text, sSupportMail, "[" & AppName & "] Test d'envoi d'email", "Ceci est un message de test.", tServeurSMTP.Text, tLoginSMTP.Text, tPasswordSMTP.Text, False, Nothing, cUseSSL.Checked)

            Try
                If oEmail.Send(False) Then
                    oEmail.Release()
                    MsgBox("Message de test correctement envoyé à l'adresse de support", MsgBoxStyle.Information, Me.Text)
                Else
                    ' A failed send is turned into an exception carrying LastErrorString, so it
                    ' takes the same path as a thrown error.
                    Throw New Exception(oEmail.LastErrorString)
                End If
            Catch ex As Exception
                ' Release runs on failure as well as on success, and rethrowing lets the outer
                ' handler show the message.
                oEmail.Release()
                Throw
            End Try
        Catch ex As Exception
            MsgBox("Message de test non envoyé : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub

    ''' <summary>
    ''' Only the server field is checked. If it is empty, focus moves back to it so the user can
    ''' correct it.
    ''' </summary>
    Private Function TestSMTPFields() As Boolean

        Dim bResult As Boolean = True

        ' test host mail
        If Me.tServeurSMTP.Text = "" Then
            MsgBox("Veuillez saisir un serveur SMTP !", MsgBoxStyle.Exclamation)
            Me.tServeurSMTP.Focus()
            bResult = False
        End If

        Return bResult

    End Function

End Class
