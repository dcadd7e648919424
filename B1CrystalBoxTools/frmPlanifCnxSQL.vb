' Dialog for the planning SQL connection: server name, server type, and either the cbCnxSec option
' or a login and password. When LoadAndSaveParams is True, Load fills the controls from the
' "B1-CrystalBox/Planification" settings and FormClosed writes them back. The password is stored
' through StrCrypt with key B1CrystalBox_Tools.K and read back through StrDecrypt with the same
' key. When LoadAndSaveParams is False, the caller fills and reads the controls itself.
Imports IXVINOR_ClassLib.Objets
Imports LorriNo.SBOTools

Public Class frmPlanifCnxSQL

    ''' <summary>
    ''' When False, settings are neither read nor written, but window size and position are still
    ''' restored and saved.
    ''' </summary>
    Public LoadAndSaveParams As Boolean = True
    ''' <summary>
    ''' Set only by Button1, so closing the form any other way leaves it False.
    ''' </summary>
    Public CloseOK As Boolean = False

    Private Sub cbCnxSec_CheckedChanged(sender As Object, e As EventArgs) Handles cbCnxSec.CheckedChanged
        Try
            ' Checking only disables the login and password boxes; their text stays as it is.
            If cbCnxSec.Checked Then
                tbLog.Enabled = False
                tbPass.Enabled = False
            Else
                tbLog.Enabled = True
                tbPass.Enabled = True
            End If
        Catch ex As Exception
            Dim Msg As String = ex.Message & vbCrLf & ex.StackTrace
            MsgBox(Msg)
        End Try
    End Sub

    Private Sub frmPlanifCnx_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Runs before the LoadAndSaveParams check, so size and position are saved on every close.
        WinFormSaveSizePos(Me, "", False)
        If Not LoadAndSaveParams Then Return
        Try
            GlobalSaveSetting("B1-CrystalBox", "Planification", "SQLServer", tServerName.Text, Nothing)
            GlobalSaveSetting("B1-CrystalBox", "Planification", "ServerType", cbServerType.Text, Nothing)
            GlobalSaveSetting("B1-CrystalBox", "Planification", "SQLShared", cbCnxSec.Checked, Nothing)
            ' When cbCnxSec is checked, the login and password are not written, so the previously
            ' stored values stay in the settings.
            If Not cbCnxSec.Checked Then
                GlobalSaveSetting("B1-CrystalBox", "Planification", "SQLLogin", tbLog.Text, Nothing)
                GlobalSaveSetting("B1-CrystalBox", "Planification", "SQLPass", StrCrypt(tbPass.Text, B1CrystalBox_Tools.K), Nothing)
            End If
        Catch ex As Exception
            Dim Msg As String = "ClosedFormCnx : " & ex.Message & vbCrLf & ex.StackTrace
            MsgBox(Msg)
            ' A failed save marks the dialog result as Cancel.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

    Private Sub frmPlanifCnx_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            WinFormLoadSizePos(Me, "", False)
            ' The server type list is filled before the stored type is assigned to the combo's
            ' text.
            CBLoadServerType(Me.cbServerType, SupportedServerType.All)
            If Not LoadAndSaveParams Then Return
            ' Without stored settings, the defaults are localhost, MSSQL and cbCnxSec checked.
            tServerName.Text = GlobalGetSetting("B1-CrystalBox", "Planification", "SQLServer", "localhost", Nothing)
            cbServerType.Text = GlobalGetSetting("B1-CrystalBox", "Planification", "ServerType", "MSSQL", Nothing)
            cbCnxSec.Checked = GlobalGetSetting("B1-CrystalBox", "Planification", "SQLShared", True, Nothing)
            If Not cbCnxSec.Checked Then
                tbLog.Text = GlobalGetSetting("B1-CrystalBox", "Planification", "SQLLogin", "sa", Nothing)
                tbPass.Text = StrDecrypt(GlobalGetSetting("B1-CrystalBox", "Planification", "SQLPass", "PassSQLsa", Nothing), B1CrystalBox_Tools.K, False)
            End If
        Catch ex As Exception
            Dim Msg As String = "LoadFormCnx : " & ex.Message & vbCrLf & ex.StackTrace
            MsgBox(Msg)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' CloseOK is set before Close, so it is already True while FormClosed saves the settings
        ' and when the caller reads it.
        Me.CloseOK = True
        Me.Close()
    End Sub
End Class
