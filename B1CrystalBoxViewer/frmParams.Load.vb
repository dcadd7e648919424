Imports B1CrystalBox_Viewer.CrystalBox_Viewer

Partial Class frmParams

    ''' <summary>
    ''' Fills every control from the settings that bOk_Click saves (passwords decrypted with _K),
    ''' then applies the enable rules of the check boxes.
    ''' </summary>
    Private Sub frmParams_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim oParams As CrystalBox_Viewer.clsParams = CrystalBox_Viewer.clsParams.load

            'params connexion
            cReplaceLogin.Checked = oParams.SQL_REPLACECON
            tServer.Text = oParams.SQL_SERVER
            tBase.Text = oParams.SQL_DB
            tLogin.Text = oParams.SQL_LOGIN
            tPassword.Text = oParams.SQL_PASSWORD(_K)
            cAuthWin.Checked = oParams.SQL_AuthWin
            'mode par défaut
            cDefaultMode.SelectedIndex = cDefaultMode.FindStringExact(oParams.SQL_MODE_CNX)

            'params mail
            tServeurSMTP.Text = oParams.Mail_ServeurSMTP
            cUseSSL.Checked = oParams.Mail_UseSSL
            cSMTPAuth.Checked = oParams.Mail_AuthSMTP
            tLoginSMTP.Text = oParams.Mail_LoginSMTP
            tPasswordSMTP.Text = oParams.Mail_PasswordSMTP(_K)
            tExpediteur.Text = oParams.Mail_Expediteur
            cFormatMail.SelectedIndex = cFormatMail.FindStringExact(oParams.Mail_Format)

            ' The login fields follow cAuthWin only while cReplaceLogin allows them.
            cReplaceLogin_CheckedChanged(cReplaceLogin, EventArgs.Empty)
            If cReplaceLogin.Checked Then cAuthWin_CheckedChanged(cAuthWin, EventArgs.Empty)
        Catch ex As Exception
            MsgBox("Erreur lors du chargement des paramètres : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub

End Class
