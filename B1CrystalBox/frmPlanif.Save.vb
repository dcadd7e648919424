' Copies SMTP settings from stored settings into the ParamsSMTP table, fills the planning form's
' controls, and saves the task tree: tasks, schedules, report files and exports. bEnr_Click sets
' the shared jetonEnCours flag so one save runs at a time. It picks the object to save from the
' selected node's level and from which edit group box is visible, then rebuilds the tree and
' reselects a node. Tree node names are a letter (T, P, F or E) followed by the saved code.
' LoadInPlanif validates the schedule fields before any schedule is saved, and bEnr_Click stops
' without saving when it reports an error.
Imports System.IO
Imports Microsoft.Win32
Imports IXVINOR_ClassLib
Imports IXVINOR_ClassLib.Objets
Imports IXVINOR_GeneralServiceSettings
Imports B1_CrystalBox_Tools
Imports B1_CrystalBox_Tools.B1CrystalBox_Tools
Imports System.Threading
Imports System.ServiceProcess

Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decides between UPDATE and INSERT by counting ParamsSMTP rows, then runs the chosen
    ''' statement with six positional parameters read from the stored settings, using the given
    ''' defaults when a setting is absent.
    ''' </summary>
    Private Sub SaveParamsSMTPRegToBDD()
        Dim lRecParamsSMTP As New ADODB.Recordset
        Try
            ' The count is returned under the alias "Code", so the Fields("Code") read below holds
            ' a row count, not a code.
            lRecParamsSMTP.Open("SELECT COUNT(""Code"") AS Code FROM ""ParamsSMTP""", AdocnParams, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim lReq As String = ""
            ' A count of 0 inserts a new row. A count of 1 or more updates only the row whose Code
            ' is 1.
            If lRecParamsSMTP.Fields("Code").Value > 0 Then
                lReq = "UPDATE ""ParamsSMTP"" SET "
                lReq += """Server"" = ?, "
                lReq += """UseSSL"" = ?, "
                lReq += """Auth"" = ?, "
                lReq += """Login"" = ?, "
                lReq += """Password"" = ?, "
                lReq += """Sender"" = ?"
                lReq += " WHERE ""Code"" = 1"
            Else
                lReq = "INSERT INTO ""ParamsSMTP""(""Server"", ""UseSSL"", ""Auth"", ""Login"", ""Password"", ""Sender"") VALUES(?, ?, ?, ?, ?, ?)"
            End If

            ' The array order must match the placeholder order in both statements: Server, UseSSL,
            ' Auth, Login, Password, Sender. The two boolean settings become integers 1 or 0, so
            ' True stores 1.
            Dim lValues() As Object = {CStr(GlobalGetSetting("B1-CrystalBox", "Params", "tServeurSMTP", "smtp.mail.example")),
                                       CInt(IIf(CBool(GlobalGetSetting("B1-CrystalBox", "Params", "cUseSSL", False)), 1, 0)),
                                       CInt(IIf(CBool(GlobalGetSetting("B1-CrystalBox", "Params", "cSMTPAuth", False)), 1, 0)),
                                       CStr(GlobalGetSetting("B1-CrystalBox", "Params", "tLoginSMTP", "")),
                                       CStr(GlobalGetSetting("B1-CrystalBox", "Params", "tPasswordSMTP", StrCrypt("", K))),
                                       CStr(GlobalGetSetting("B1-CrystalBox", "Params", "tExpediteur", "CrystalBox@mail.example"))}

            ' The counting recordset is closed before the command runs, so its cursor is not left
            ' open while the table is written.
            lRecParamsSMTP.Close()
            Dim lCmd As New ADODB.Command
            lCmd.ActiveConnection = AdocnParams
            lCmd.CommandText = lReq
            ' Parameters are unnamed and bound by position in array order. Strings become
            ' adVarWChar with a size of at least 1, so an empty login gets size 1 and "abc" gets
            ' size 3. Integers become adInteger of size 4.
            For Each lValue As Object In lValues
                If TypeOf lValue Is String Then
                    lCmd.Parameters.Append(lCmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, CStr(lValue).Length), lValue))
                Else
                    lCmd.Parameters.Append(lCmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, lValue))
                End If
            Next
            lCmd.Execute()
        Catch ex As Exception
            ' On failure the recordset is closed if still open and the message is shown. Nothing
            ' is rethrown, so the caller carries on as if the save had run.
            If lRecParamsSMTP.State = ADODB.ObjectStateEnum.adStateOpen Then lRecParamsSMTP.Close()
            MsgBox("SaveParamsSMTPRegToBDD : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the load steps in order: licence-based enabling of the connection-type controls,
    ''' printers, database names, external emails (code -1), the task tree, the service option and
    ''' the group box height. Any exception skips the remaining steps, shows a critical message and
    ''' returns False.
    ''' </summary>
    Private Function LoadParams() As Boolean
        Try
            If LicForReadingCnx Then
                lCnxType.Enabled = True
                cbCnxType.Enabled = True
            Else
                lCnxType.Enabled = False
                cbCnxType.Enabled = False
            End If
            cbCnxType.Text = "Principale"
            loadPrinter()
            loadCnx()
            'Chargement des emails externes
            LoadExternalEmail(-1, dgvemail, AdocnParams, enFormManager.Win)
            refreshTree()
            cbService_ExeInThread.Checked = IsExeInThread()
            ' Stretches the task group box to the form height, less the menu strip and a 35-pixel
            ' margin.
            gbTache.Height = Me.Height - MenuStrip1.Height - 35
            Return True
        Catch ex As Exception
            MsgBox("LoadParams : " + ex.Message + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the database combo from the general setting's DB list, keeping the previous
    ''' selection by name. If reading the setting fails, that error is ignored, the list may stay
    ''' empty, and restoring the selection is still attempted.
    ''' </summary>
    Private Sub loadCnx()
        Try
            Dim lCnxSelect As String = ""
            ' The selection is read before Clear, because clearing the items drops it.
            If cbDatabase.SelectedItem IsNot Nothing Then
                lCnxSelect = cbDatabase.SelectedItem
            End If
            cbDatabase.Items.Clear()
            Dim lGetSetting As clsGeneralSetting
            Try
                lGetSetting = GetGeneralSetting()
                For i As Integer = 0 To lGetSetting.DBCount - 1
                    cbDatabase.Items.Add(lGetSetting.DBItem(i).name)
                Next
            Catch ex1 As Exception

            End Try
            If lCnxSelect <> "" Then
                cbDatabase.SelectedItem = lCnxSelect
            End If
        Catch ex As Exception
            MsgBox("loadCnx : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the printer list by reusing the cbPrinter_DropDown handler in Win mode.
    ''' </summary>
    Private Sub loadPrinter()
        Try
            cbPrinter_DropDown(cbPrinter, enFormManager.Win)

        Catch ex As Exception
            MsgBox("LoadPrinter : " + ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Saves two grids through SaveExternalEmail: dgvemail under code -1 and dgvUsersSAP under code
    ''' 0. A failure on the first grid is shown but does not stop the second save. The confirmation
    ''' can therefore appear even when the first save failed.
    ''' </summary>
    Private Sub saveEtatDestinataireEmail()
        Try
            'Enregistrement des emails externes
            SaveExternalEmail(-1, dgvemail, AdocnParams, enFormManager.Win)
        Catch ex As Exception
            MsgBox("AddEmail : " + ex.Message + vbCrLf + ex.StackTrace)
        End Try

        'Enregistrement des utilisateurs SAP
        Try
            ' A failed save of the SAP users is shown and ends here, without the confirmation below.
            SaveExternalEmail(0, dgvUsersSAP, AdocnParams, enFormManager.Win)
        Catch ex As Exception
            MsgBox("saveEtatDestinataireEmail : " + ex.Message + vbCrLf + ex.StackTrace)
            Exit Sub
        End Try

        MsgBox("Enregistrement effectuer")
    End Sub

    ''' <summary>
    ''' jetonEnCours blocks re-entry: while it is True, a click does nothing. Node level 0 is a
    ''' task, level 1 is a schedule or report file under a task, and level 2 is an export under a
    ''' file. When sender is Nothing, each branch saves and then uses Exit Select to skip the tree
    ''' refresh and reselection.
    ''' </summary>
    Private Sub bEnr_Click(sender As System.Object, e As System.EventArgs) Handles bEnr.Click
        Try
            Dim lNodeKey As String = ""
            If Not jetonEnCours Then
                jetonEnCours = True
                Dim lColorDefault As Color
                ' With no node selected, a new task is created only when the task panel is visible
                ' and a name is typed. If Save returns 12, the key becomes "T12" and that node is
                ' selected after the refresh.
                If tvTache.SelectedNode Is Nothing Then
                    If gbTache.Visible AndAlso tbTasksName.Text <> "" Then
                        Dim lTask As New clsTask("", AdocnParams, enExecMode.Write)
                        lTask.Name = tbTasksName.Text
                        Try
                            ' A timeout that CInt cannot convert only shows a notice giving the
                            ' TimeOut the object keeps, and the save goes on.
                            lTask.TimeOut = CInt(mtbTimeOut.Text)
                        Catch ex As Exception
                            MsgBox("Le TimeOut de la tâche n'est pas valide et sera de " + lTask.TimeOut.ToString + ".", MsgBoxStyle.Information)
                        End Try
                        lNodeKey = "T" + lTask.Save().ToString()
                        refreshTree()
                        tvTache.SelectedNode = tvTache.Nodes(lNodeKey)
                    End If
                Else
                    ' The node's position is kept so the same index can be reselected after
                    ' refreshTree rebuilds the nodes. This assumes the order of sibling nodes is
                    ' unchanged.
                    Dim lSelIndex As Integer = tvTache.SelectedNode.Index
                    Select Case tvTache.SelectedNode.Level
                        Case 0
                            'SAVE de tache
                            Dim lTaskCode As String = tvTache.SelectedNode.Name.Replace("T", "")
                            ' The visible panel decides what is saved: the task itself, a new
                            ' schedule under it, or a new report file under it.
                            If gbTache.Visible Then
                                Dim lTask As New clsTask(lTaskCode, AdocnParams, enExecMode.Write)
                                lTask.Name = tbTasksName.Text
                                Try
                                    lTask.TimeOut = CInt(mtbTimeOut.Text)
                                Catch ex As Exception
                                    MsgBox("Le TimeOut de la tâche n'est pas valide et sera de " + lTask.TimeOut.ToString + ".", MsgBoxStyle.Information)
                                End Try
                                lNodeKey = "T" + lTask.Save().ToString()
                                If sender Is Nothing Then Exit Select
                                refreshTree()
                                tvTache.SelectedNode = tvTache.Nodes(lSelIndex)
                            ElseIf gbPlanif.Visible Then
                                ' The new schedule has an empty code and is linked to the task. If
                                ' LoadInPlanif reports a check error, the flag is cleared and the
                                ' method returns before anything is saved.
                                Dim lPlanif As New clsPlanif("", AdocnParams, enExecMode.Write)
                                lPlanif.TaskCode = lTaskCode
                                If LoadInPlanif(lPlanif) = enRet.checkError Then
                                    jetonEnCours = False
                                    Exit Sub
                                Else
                                    lNodeKey = "P" + lPlanif.Save().ToString
                                    If sender Is Nothing Then Exit Select
                                    refreshTree()
                                    tvTache.SelectedNode = getLastPlanifNode(lTaskCode)
                                End If
                            ElseIf gbFile.Visible Then
                                Dim lFile As New clsFileRPT("", AdocnParams, enExecMode.Write)
                                lFile.TaskCode = lTaskCode
                                lFile.Path = tbCRFile.Text
                                ' The report path must exist on disk. Otherwise the box turns red,
                                ' the flag is cleared and nothing is saved.
                                If Not IO.File.Exists(lFile.Path) Then
                                    MsgBox("Veuillez renseigner un chemin de fichier valide.", MsgBoxStyle.Critical)
                                    tbCRFile.BackColor = Color.Red
                                    jetonEnCours = False
                                    Exit Sub
                                Else
                                    tbCRFile.BackColor = lColorDefault
                                End If
                                lNodeKey = "F" + lFile.Save().ToString
                                If sender Is Nothing Then Exit Select
                                refreshTree()
                                tvTache.SelectedNode = getLastCRFileNode(lTaskCode)
                            Else
                                Throw New Exception("ERREUR d'accessibilité sur le level 0")
                            End If
                        Case 1
                            ' At level 1 the parent node is the task, so the task code comes from
                            ' the parent's name.
                            Dim lTaskCode As String = tvTache.SelectedNode.Parent.Name.Replace("T", "")
                            ' With the export panel visible, the selected level-1 node is treated
                            ' as a file node, and a new export is created under it.
                            If gbExport.Visible Then
                                Dim lExport As New clsExport("", AdocnParams, enExecMode.Write)
                                lExport.FileCode = tvTache.SelectedNode.Name.Replace("F", "")
                                If LoadInExport(lExport) = enRet.checkError Then
                                    jetonEnCours = False
                                    Exit Sub
                                Else
                                    lNodeKey = "E" + lExport.Save().ToString
                                    If sender Is Nothing Then Exit Select
                                    ' The file code is read before refreshTree, because the
                                    ' refresh replaces the selected node.
                                    Dim lFileCode As String = tvTache.SelectedNode.Name.Replace("F", "")
                                    refreshTree()
                                    tvTache.SelectedNode = getLastExportNode(lTaskCode, lFileCode)
                                End If
                            ElseIf gbPlanif.Visible Then
                                ' The stored schedule is loaded first, so values the form does not
                                ' set are kept, and then the form's values overwrite the rest.
                                Dim lPlanif As New clsPlanif(tvTache.SelectedNode.Name.Replace("P", ""), AdocnParams, enExecMode.Write)
                                lPlanif.Load()
                                If LoadInPlanif(lPlanif) = enRet.checkError Then
                                    jetonEnCours = False
                                    Exit Sub
                                Else
                                    lNodeKey = "P" + lPlanif.Save().ToString
                                    If sender Is Nothing Then Exit Select
                                    refreshTree()
                                    tvTache.SelectedNode = tvTache.Nodes("T" + lTaskCode).Nodes(lSelIndex)
                                End If
                            ElseIf gbFile.Visible Then
                                Dim lFile As New clsFileRPT(tvTache.SelectedNode.Name.Replace("F", ""), AdocnParams, enExecMode.Write)
                                lFile.Load()
                                lFile.Path = tbCRFile.Text
                                If Not IO.File.Exists(lFile.Path) Then
                                    MsgBox("Veuillez renseigner un chemin de fichier valide.", MsgBoxStyle.Critical)
                                    tbCRFile.BackColor = Color.Red
                                    jetonEnCours = False
                                    Exit Sub
                                Else
                                    tbCRFile.BackColor = lColorDefault
                                End If
                                lNodeKey = "F" + lFile.Save().ToString
                                If sender Is Nothing Then Exit Select
                                refreshTree()
                                tvTache.SelectedNode = tvTache.Nodes("T" + lTaskCode).Nodes(lSelIndex)
                            Else
                                Throw New Exception("ERREUR d'accessibilité sur le level 1")
                            End If

                        Case 2
                            ' The task and file keys are captured before the refresh so the same
                            ' export can be found again by key path and index.
                            Dim lTaskKey As String = tvTache.SelectedNode.Parent.Parent.Name
                            Dim lFileKey As String = tvTache.SelectedNode.Parent.Name
                            Dim lExport As New clsExport(tvTache.SelectedNode.Name.Replace("E", ""), AdocnParams, enExecMode.Write)
                            lExport.Load()
                            If LoadInExport(lExport) = enRet.checkError Then
                                jetonEnCours = False
                                Exit Sub
                            Else
                                lNodeKey = "E" + lExport.Save().ToString
                                If sender Is Nothing Then Exit Select
                                refreshTree()
                                tvTache.SelectedNode = tvTache.Nodes(lTaskKey).Nodes(lFileKey).Nodes(lSelIndex)
                            End If
                    End Select
                End If
                ' Reached on every normal path, including the Exit Select branches, so the next
                ' click is accepted.
                jetonEnCours = False
            End If
        Catch ex As Exception
            ' Clearing the flag in the catch lets a failed save be retried.
            jetonEnCours = False
            MsgBox("bEnr_Click : " + ex.Message + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the form's schedule fields into pPlanif. It returns checkError after a message and a
    ''' red highlight on the first invalid field, and ok otherwise. Unexpected exceptions are
    ''' rethrown with the method name as a prefix, and bEnr_Click's catch displays them.
    ''' </summary>
    Private Function LoadInPlanif(ByRef pPlanif As clsPlanif) As enRet
        ' Never assigned, so it holds Color's default value, which is used to clear the red
        ' highlights.
        Dim lColorDefault As Color
        Try
            ' ExecMode is 1 when the interval option is checked and 2 otherwise.
            pPlanif.ExecMode = IIf(rbInterval.Checked, 1, 2)
            Select Case pPlanif.ExecMode
                Case 1
                    ' Empty text maps to -1 so it fails the positive test: "" gives an error, "15"
                    ' is accepted, and non-numeric text makes CInt throw.
                    If CInt(IIf(mtbValue1.Text = "", "-1", mtbValue1.Text)) > 0 Then
                        pPlanif.Value1 = CInt(IIf(mtbValue1.Text = "", "-1", mtbValue1.Text))
                        mtbValue1.BackColor = lColorDefault
                    Else
                        MsgBox("Veuillez saisir un nombre dans l'intervalle régulier.", MsgBoxStyle.Critical)
                        mtbValue1.BackColor = Color.Red
                        Return enRet.checkError
                    End If

                    If cbUnitValue1.Text <> "" Then
                        pPlanif.UnitValue1 = cbUnitValue1.Text
                        cbUnitValue1.BackColor = lColorDefault
                    Else
                        MsgBox("Veuillez saisir une unité d'intervalle régulier.", MsgBoxStyle.Critical)
                        cbUnitValue1.BackColor = Color.Red
                        Return enRet.checkError
                    End If

                Case 2
                    ' In fixed-time mode the interval value is set to -1.
                    pPlanif.Value1 = -1
                    Select Case cbEachMode.SelectedItem
                        Case "Une fois"
                            pPlanif.EachMode = clsPlanif.enPlanifEachMode.OneShot
                            ' The one-shot date is stored as text with a two-digit day, then
                            ' month, then a four-digit year.
                            pPlanif.Value2 = dtpOneShot.Value.ToString("dd/MM/yyyy")
                        Case "Chaque jour"
                            pPlanif.EachMode = clsPlanif.enPlanifEachMode.Day
                        Case "Chaque semaine"
                            pPlanif.EachMode = clsPlanif.enPlanifEachMode.Week
                            ' At least one day must be ticked. All seven flags are then copied,
                            ' including the unticked ones.
                            If cbLundi.Checked Or cbMardi.Checked Or cbMercredi.Checked Or cbJeudi.Checked Or cbVendredi.Checked Or cbSamedi.Checked Or cbDimanche.Checked Then
                                pPlanif.Monday = cbLundi.Checked
                                pPlanif.Tuesday = cbMardi.Checked
                                pPlanif.Wednesday = cbMercredi.Checked
                                pPlanif.Thursday = cbJeudi.Checked
                                pPlanif.Friday = cbVendredi.Checked
                                pPlanif.Saturday = cbSamedi.Checked
                                pPlanif.Sunday = cbDimanche.Checked
                                gbJours.BackColor = lColorDefault
                            Else
                                MsgBox("Veuillez cocher au moins un jours dans la semaine.", MsgBoxStyle.Critical)
                                gbJours.BackColor = Color.Red
                                Return enRet.checkError
                            End If
                        Case "Chaque mois"
                            pPlanif.EachMode = clsPlanif.enPlanifEachMode.Month
                            If cbValue2.Text <> "" Then
                                pPlanif.Value2 = cbValue2.Text
                                cbValue2.BackColor = lColorDefault
                            Else
                                MsgBox("Veuillez saisir le numéro du jour du mois.", MsgBoxStyle.Critical)
                                cbValue2.BackColor = Color.Red
                                Return enRet.checkError
                            End If
                        Case Else
                            MsgBox("Veuillez sélectionner la méthode de planification.", MsgBoxStyle.Critical)
                            cbEachMode.BackColor = Color.Red
                            Return enRet.checkError
                    End Select

                    ' Reached only with a valid mode, so any earlier red highlight on the mode
                    ' list is cleared.
                    cbEachMode.BackColor = lColorDefault

                    'Heure de la planif
                    Dim lHour As String = mtbHour2.Text
                    ' The hour text is split on ":". For "08:30" this gives today's date at
                    ' 08:30:00. An empty minute part is reported as an error, and text without a
                    ' colon throws at the index.
                    If Not lHour.Split(":"c)(1) = "" Then
                        Dim lDateTimeHour As DateTime = New DateTime(Now.Year, Now.Month, Now.Day, CInt(lHour.Split(":"c)(0)), CInt(lHour.Split(":"c)(1)), 0)
                        pPlanif.Hour2 = lDateTimeHour
                        mtbHour2.BackColor = lColorDefault
                    Else
                        MsgBox("Veuillez saisir une heure pour la méthode de planification.", MsgBoxStyle.Critical)
                        mtbHour2.BackColor = Color.Red
                        Return enRet.checkError
                    End If

            End Select

            'Gestion de la séquence
            If pPlanif.Seq Is Nothing Then
                ' The sequence table is created only when missing, with one string column named
                ' after each dgvSeq column.
                pPlanif.Seq = New DataTable
                For Each c As DataGridViewColumn In dgvSeq.Columns
                    pPlanif.Seq.Columns.Add(c.Name, GetType(String))
                Next
            End If
            ' Rows are cleared on every call, so an unchecked sequence option saves an empty
            ' sequence.
            pPlanif.Seq.Rows.Clear()
            If cbSeq.Checked Then
                For Each r As DataGridViewRow In dgvSeq.Rows
                    ' Rows with an empty first cell are skipped. Only the first three cells are
                    ' copied, so the table needs at least three columns.
                    If r.Cells(0).Value IsNot Nothing Then
                        pPlanif.Seq.Rows.Add(r.Cells(0).Value, r.Cells(1).Value, r.Cells(2).Value)
                    End If
                Next
            End If
            Return enRet.ok
        Catch ex As Exception
            ' The rethrown message carries this method's name in front of the original message.
            Throw New Exception("LoadInPlanif : " + ex.Message)
        End Try
    End Function

End Class
