Imports B1CrystalBox_Viewer
Imports IXVINOR_ClassLib.Objets

Public Class frmMenuPrincipal
    ''' <summary>
    ''' This instance is held WithEvents only so that Preview_Ended can be handled here.
    ''' </summary>
    Private WithEvents modmasterForEvent As New CrystalBox_Viewer
    ''' <summary>
    ''' Under Mono each change of ShowInTaskbar recreates the window and raises Load again; the start
    ''' below runs once, so the menu keeps the taskbar state the init gave it.
    ''' </summary>
    Private bLoaded As Boolean = False

    Private Sub bPlanifier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlanifier.Click
        Dim frmplanif As New frmPlanif
        frmplanif.ShowDialog()
    End Sub

    Private Sub bParametres_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bParametres.Click
        Dim AdoRs As ADODB.Recordset
        Dim strSQL As String
        Dim oParams As CrystalBox_Viewer.clsParams

        'Récupération des paramétres
        oParams = B1CrystalBox_Viewer.frmParams.ShowFrmParams

        'Connexion à la base de params
        Dim adocnParams As ADODB.Connection = Nothing
        Try
            adocnParams = B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams
        Catch ex As Exception
            MsgBox("La sauvegarde n'a pas pu se faire dans la base de données IXVINOR_CrystalParams car elle n'existe pas !" & vbCrLf & _
            "Veuillez ouvrir l'outil de planification afin de créer la base de données.", MsgBoxStyle.Information)
            Exit Sub
        End Try

        'Sauvegarde des paramétres SMTP
        Try
            AdoRs = New ADODB.Recordset
            ' The count is aliased "Code" because that is the field name read just below.
            AdoRs.Open("SELECT COUNT( ""Code"") AS ""Code"" FROM ""ParamsSMTP""", adocnParams, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            strSQL = ""

            ' ParamsSMTP holds one settings row. If any row exists, the row with Code = 1 is
            ' updated, otherwise a new row is inserted.
            If AdoRs.Fields("Code").Value >= 1 Then
                strSQL = "UPDATE ""ParamsSMTP"" SET "
                strSQL &= """Server"" = '" & StrClean(oParams.Mail_ServeurSMTP, False) & "', "
                ' The booleans are stored as 1 or 0.
                strSQL &= """UseSSL"" = " & IIf(oParams.Mail_UseSSL = True, "1", "0") & ", "
                strSQL &= """Auth"" = " & IIf(oParams.Mail_AuthSMTP = True, "1", "0") & ", "
                strSQL &= """Login"" = '" & StrClean(oParams.Mail_LoginSMTP, False) & "', "
                ' The password goes through StrCrypt and then StrClean, the same as in the INSERT
                ' branch, so both paths store it alike.
                strSQL &= """Password"" = '" & StrClean(StrCrypt(oParams.Mail_PasswordSMTP(B1_CrystalBox_Tools.B1CrystalBox_Tools.K), B1_CrystalBox_Tools.B1CrystalBox_Tools.K), False) & "', "
                strSQL &= """Sender"" = '" & StrClean(oParams.Mail_Expediteur, False) & "'"
                strSQL &= " WHERE ""Code"" = 1"
            Else
                strSQL = "INSERT INTO ""ParamsSMTP""(""Server"", ""UseSSL"", ""Auth"", ""Login"", ""Password"", ""Sender"") VALUES(" & _
                    "'" & StrClean(oParams.Mail_ServeurSMTP, False) & "', " & _
                    "" & IIf(oParams.Mail_UseSSL = True, "1", "0") & ", " & _
                    "" & IIf(oParams.Mail_AuthSMTP = True, "1", "0") & ", " & _
                    "'" & StrClean(oParams.Mail_LoginSMTP, False) & "', " & _
                    "'" & StrClean(StrCrypt(oParams.Mail_PasswordSMTP(B1_CrystalBox_Tools.B1CrystalBox_Tools.K), B1_CrystalBox_Tools.B1CrystalBox_Tools.K), False) & "', " & _
                    "'" & StrClean(oParams.Mail_Expediteur, False) & "')"
            End If

            ' The same recordset is closed and reopened to run the UPDATE or INSERT built above.
            AdoRs.Close()
            AdoRs.Open(strSQL, adocnParams, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub bOuvrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOuvrir.Click
        OpenFileDialog1.Filter = "Rapports (*.rpt)|*.rpt|Tous (*.*)|*.*"
        ' The last folder and file are restored from saved settings, with an empty default on
        ' first use.
        OpenFileDialog1.InitialDirectory = GlobalGetSetting("B1-CrystalBox", "Last", "InitialDirectory", "", Nothing)
        OpenFileDialog1.FileName = GlobalGetSetting("B1-CrystalBox", "Last", "FileName", "", Nothing)

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog1.FileName <> "" Then
                ' These are saved only after OK with a file name, so Cancel keeps the previous
                ' values.
                GlobalSaveSetting("B1-CrystalBox", "Last", "InitialDirectory", IO.Path.GetDirectoryName(OpenFileDialog1.FileName), Nothing)
                GlobalSaveSetting("B1-CrystalBox", "Last", "FileName", OpenFileDialog1.FileName, Nothing)

                'Ouverture d'un nouveau CRV singleton
                CrystalBox_Viewer.Init(CrystalBox_Viewer.enRunMode.ModeApplication, False)
                ' The viewer is set to standalone mode before each preview, and only a FAILED
                ' result shows LastErrorString.
                If CrystalBox_Viewer.DoPreview(OpenFileDialog1.FileName, "") = CrystalBox_Viewer.enExportStatut.FAILED Then
                    MsgBox(CrystalBox_Viewer.LastErrorString)
                End If
            End If
        End If
    End Sub

    Private Sub bAPropos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAPropos.Click
        Dim frmAPropos As New frmAPropos
        frmAPropos.ShowDialog()
    End Sub

    Private Sub bGuide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bGuide.Click
        Dim frmGuide As New B1CrystalBox_Viewer.frmGuide
        frmGuide.ShowDialog()
    End Sub

    Private Sub frmMenuPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim adocnB1CBParams As ADODB.Connection
        If bLoaded Then Exit Sub
        bLoaded = True

        'Paramétre la classe de licence :
        LorriNo.LicenseLib.AppName = "B1-CrystalBox"

        'On dissimule d'abord le formulaire pour eviter
        'de voir l'icône du menu vu que code appelé après.
        Me.Visible = False
        'Et on cache de suite l'icône de la barre de tâche 
        'pour tester à nouveau en fin de traitement.
        ShowIcon = False
        ' The form stays hidden until the init below succeeds, and the Preview_Ended handler reads
        ' ShowInTaskbar to tell whether the menu was ever shown.
        ShowInTaskbar = False

        'Inscritpion : 
        B1_CrystalBox_Tools.B1CrystalBox_Tools.Init()

        'Connexion à la base de paramétrage (IXVINOR_Crystal_Params)
        adocnB1CBParams = B1_CrystalBox_Tools.B1CrystalBox_Tools.ConnectDBParams()
        If adocnB1CBParams Is Nothing Then 'Problème, quitter l’appli.
            Me.Close()
            Exit Sub
        End If

        'Init de la "dll master" (B1-CrystalBox_Tools)
        If Not B1_CrystalBox_Tools.modMaster.Initialized Then
            ' Only NeedFrmMaster reveals the menu. DontNeedFrmMaster leaves it hidden, and NeedToStopApp stops the process
            ' at once with End, so no Close or FormClosing runs.
            Select Case B1_CrystalBox_Tools.modMaster.main("", CrystalBox_Viewer.enRunMode.ModeAuto)
                Case B1_CrystalBox_Tools.modMaster.enRetourMain.NeedFrmMaster 'Initialisation OK
                    'on réaffiche l'icône dans la barre de tâche.
                    Me.Visible = True
                    ShowIcon = True
                    ShowInTaskbar = True
                Case B1_CrystalBox_Tools.modMaster.enRetourMain.DontNeedFrmMaster 'Initialisation OK mais pb param comptables
                Case B1_CrystalBox_Tools.modMaster.enRetourMain.NeedToStopApp 'Problème d'init
                    End 'Quitter définitivement l’applicaiton.
            End Select
        End If
    End Sub


    Private Sub bFermer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bFermer.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' ShowInTaskbar stays False unless the init returned NeedFrmMaster, so the menu was never shown and the
    ''' preview was the only thing running; the process then ends when that preview closes.
    ''' </summary>
    Private Sub modmasterForEvent_Preview_Ended() Handles modmasterForEvent.Preview_Ended
        If Me.ShowInTaskbar = False Then
            End
        End If
    End Sub
End Class
