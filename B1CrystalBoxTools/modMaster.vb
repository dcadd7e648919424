' Runs one command through CrystalBox_Viewer: an export or mailing, a print, or a preview. Errors
' go to a message box or to the Windows event log. main stores RunMode in shared state, and
' DoPreview, DoExport and DoPrint each pass it to CrystalBox_Viewer.Init before their viewer call.
' RunMode should therefore be set, normally by main, before these are called directly. main's
' return value tells the caller whether to show the master form, carry on without it, or stop the
' application.
Imports B1CrystalBox_Viewer
Imports IXVINOR_ClassLib.Objets

Public Class modMaster
    ''' <summary>
    ''' Only main sets this to True.
    ''' </summary>
    Public Shared Initialized As Boolean = False
    Public Shared RunMode As CrystalBox_Viewer.enRunMode
    ''' <summary>
    ''' AddLog keeps an entry only when its level is at most this value; with 3, levels 1 to 3 are
    ''' written and level 4 is dropped.
    ''' </summary>
    Public Shared LogNiveauDetail As Integer = 3

    Public Shared Sub AddLog(pStr As String, Optional pNiveauDetail As Integer = 1)
        If pNiveauDetail <= LogNiveauDetail Then
            Const pLogName As String = "LogB1-CrystalBox"
            Const pSource As String = "B1-CrystalBox"
            ' The event source is created on the first logged entry, under the log
            ' "LogB1-CrystalBox".
            If Not EventLog.SourceExists(pSource) Then
                EventLog.CreateEventSource(pSource, pLogName)
            End If
            EventLog.WriteEntry(pSource, pStr)
        End If
    End Sub

    ''' <summary>
    ''' Tells the caller of main what to do after the command runs.
    ''' </summary>
    Public Enum enRetourMain
        NeedFrmMaster = 0
        DontNeedFrmMaster = 1
        NeedToStopApp = 2
    End Enum

    Public Shared Function main(Optional pCommand As String = "", Optional pRunMode As CrystalBox_Viewer.enRunMode = CrystalBox_Viewer.enRunMode.UnknowMode) As enRetourMain
        Initialized = True
        ' An empty pCommand is replaced by the process command line. When both are empty, RunMode
        ' becomes ModeAuto.
        If pCommand = "" Then pCommand = Microsoft.VisualBasic.Command()
        If pRunMode = CrystalBox_Viewer.enRunMode.UnknowMode Then
            ' A caller that passes the exact process command line is also treated as ModeAuto; any
            ' other text means ModeDLL.
            If pCommand = Microsoft.VisualBasic.Command() Then
                RunMode = CrystalBox_Viewer.enRunMode.ModeAuto
            Else
                RunMode = CrystalBox_Viewer.enRunMode.ModeDLL
            End If
        Else
            RunMode = pRunMode
        End If

        ' A blank or whitespace-only command runs nothing and asks for the master form.
        If pCommand.Trim = "" Then
            Return enRetourMain.NeedFrmMaster
        Else
            Dim ErrorExport As CrystalBox_Viewer.enExportStatut = CrystalBox_Viewer.enExportStatut.FAILED
            Dim NeedStopApp As Boolean = False
            ' Export and mail are tested first, so a command holding both "/exportto:" and
            ' "/printto:" is exported and not printed.
            If pCommand.Contains("/mailto:") OrElse pCommand.Contains("/exportto:") Then
                ' Mise en place de l'export
                ErrorExport = DoExport(pCommand)
                NeedStopApp = True
            ElseIf pCommand.Contains("/printto:") Then
                ' Mise en place de l'impression
                ErrorExport = DoPrint(pCommand)
                NeedStopApp = True
            Else
                ' Any other non-empty command is a preview. Its status is forced to OK, so a
                ' failure is only logged by DoPreview and never shown in a message box.
                DoPreview("", pCommand)
                ErrorExport = CrystalBox_Viewer.enExportStatut.OK
            End If
            ' On failure the message box appears even in ModeAuto.
            If ErrorExport = CrystalBox_Viewer.enExportStatut.FAILED Then
                MsgBox(CrystalBox_Viewer.LastErrorString)
                Return enRetourMain.NeedFrmMaster
            Else
                ' Successful exports and prints ask the caller to stop the application; a preview
                ' only says the master form is not needed.
                If NeedStopApp Then
                    Return enRetourMain.NeedToStopApp
                Else
                    Return enRetourMain.DontNeedFrmMaster
                End If
            End If
        End If
    End Function

    Public Shared Sub DoPreview(Optional pFileName As String = "", Optional pCommand As String = "")
        ' A failed preview is written to the event log at level 1, which is always within
        ' LogNiveauDetail's default.
        CrystalBox_Viewer.Init(RunMode, False)
        If CrystalBox_Viewer.DoPreview(pFileName, pCommand) = CrystalBox_Viewer.enExportStatut.FAILED Then
            AddLog(CrystalBox_Viewer.LastErrorString)
        End If
    End Sub

    Public Shared Function DoExport(Optional pCommand As String = "",
                      Optional pCloseAppOnEnd As Boolean = True,
                      Optional ByRef pReport As GarreVik.ICrystalDefinition.ICrystalReport = Nothing,
                      Optional ByRef pCnxParams As ADODB.Connection = Nothing) _
                      As CrystalBox_Viewer.enExportStatut
        CrystalBox_Viewer.Init(RunMode, False)
        Dim Rs As New ADODB.Recordset
        Try
            ' SMTP settings come from the row with Code 1 and are loaded before every export, even
            ' one without mailing. A missing row or any read error returns the error status, with
            ' its reason in LastErrorString, without trying the export.
            Rs.Open("SELECT * FROM ""ParamsSMTP"" WHERE ""Code"" = 1", B1CrystalBox_Tools.AdocnParams, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs.EOF Then
                Throw New Exception("Les paramètres SMTP ne sont pas renseignés !")
            Else
                ' These fields come from the "ParamsSMTP" row and are copied into the viewer's
                ' parameters before the export runs.
                CrystalBox_Viewer.Params.Mail_Expediteur = Rs.Fields("Sender").Value.ToString
                CrystalBox_Viewer.Params.Mail_UseSSL = CType(Rs.Fields("UseSSL").Value, Boolean)
                CrystalBox_Viewer.Params.Mail_ServeurSMTP = Rs.Fields("Server").Value.ToString
                CrystalBox_Viewer.Params.Mail_AuthSMTP = CType(Rs.Fields("Auth").Value, Boolean)
                CrystalBox_Viewer.Params.Mail_LoginSMTP = Rs.Fields("Login").Value.ToString
                ' The stored password is decrypted with key K, then set through the indexed
                ' property with the same key.
                CrystalBox_Viewer.Params.Mail_PasswordSMTP(B1CrystalBox_Tools.K) = StrDecrypt(Rs.Fields("Password").Value.ToString, B1CrystalBox_Tools.K, False)
                Rs.Close()
            End If
        Catch ex As Exception
            ' The recordset is closed only when open, because the error may come from Open itself
            ' or after the read.
            If Rs.State = ADODB.ObjectStateEnum.adStateOpen Then Rs.Close()
            CrystalBox_Viewer.LastErrorString = "DoExport : " & ex.Message
            Return CrystalBox_Viewer.enExportStatut.FAILED
        End Try
        ' The viewer export runs only after the SMTP settings have loaded, and pReport is passed
        ' on as given.
        Return CrystalBox_Viewer.DoExport(pCommand, pCloseAppOnEnd, pReport)
    End Function

    ''' <summary>
    ''' Unlike DoExport, DoPrint reads no SMTP settings before calling the viewer.
    ''' </summary>
    Public Shared Function DoPrint(Optional pCommand As String = "", Optional pCloseAppOnEnd As Boolean = True) As CrystalBox_Viewer.enExportStatut
        CrystalBox_Viewer.Init(RunMode, False)
        Return CrystalBox_Viewer.DoPrint(pCommand, pCloseAppOnEnd)
    End Function
End Class
