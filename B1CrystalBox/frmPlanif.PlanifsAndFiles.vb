' Edits schedules and report-file entries through the task tree, and reconnects the DI API when
' the company database changes. Selecting a schedule node loads its "Planifications" row and its
' "Sequences" rows into the controls. The "new" handlers first call bEnr_Click, then move the
' selection up to the task node and show an empty group box. Node names are a prefix letter ("T",
' "P", "F") plus a numeric code, and at level 1 ImageIndex 1 marks a schedule and 2 a file.
' Queries run on the shared AdocnParams connection, and errors are caught and shown in a message
' box.
Imports sapbobsCOM

Imports B1_CrystalBox_Tools.B1CrystalBox_Tools

Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form

#Region "Variables globales"

#End Region

#Region "Fonctions APP"


    ''' <summary>
    ''' Loads the schedule panel only when a level-1 schedule node is selected. Its code comes from
    ''' the node name without "P", so "P12" reads Code 12. Any other selection resets the panel to
    ''' empty interval mode. If SelectedNode is Nothing, reading Level throws, and the catch shows
    ''' the message box.
    ''' </summary>
    Private Sub selectedPlanif()
        Dim rs As ADODB.Recordset
        Dim sql As String
        Try
            If tvTache.SelectedNode.Level = 1 And tvTache.SelectedNode.ImageIndex = 1 Then
                rs = New ADODB.RecordsetClass
                sql = "SELECT * FROM ""Planifications"" WHERE ""Code"" = " & CLng(Val(tvTache.SelectedNode.Name.Replace("P", "")))
                rs.Open(sql, AdocnParams, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' ExecMode "1" is interval mode (Value1 plus unit) and "2" is calendar mode. Any
                ' other value opens no branch and leaves the controls as they were, but the
                ' sequences below still load.
                Select Case rs.Fields("ExecMode").Value
                    Case "1" ' Specifique
                        mtbValue1.Enabled = True
                        cbUnitValue1.Enabled = True
                        cbEachMode.Enabled = False
                        cbValue2.Enabled = False
                        dtpOneShot.Enabled = False
                        mtbHour2.Enabled = False
                        ' The DropDown handlers are called directly with Nothing for sender and e,
                        ' so they must not depend on either argument.
                        cbUnitValue1_DropDown(Nothing, Nothing)
                        rbInterval.Checked = True
                        mtbValue1.Text = rs.Fields("Value1").Value.ToString
                        cbUnitValue1.Text = rs.Fields("UnitValue1").Value.ToString()
                        cbEachMode.Text = ""
                        dtpOneShot.Value = Now
                        cbValue2.Text = ""
                        mtbHour2.Text = ""
                    Case "2" ' En chaine
                        mtbValue1.Enabled = False
                        cbUnitValue1.Enabled = False
                        cbEachMode.Enabled = True
                        cbValue2.Enabled = True
                        dtpOneShot.Enabled = True
                        mtbHour2.Enabled = True
                        rbPlanif.Checked = True
                        cbEachMode_DropDown(Nothing, Nothing)
                        ' EachMode is used as the list index, so the item order in cbEachMode must
                        ' match the stored codes 0 to 3.
                        cbEachMode.SelectedIndex = CInt(rs.Fields("EachMode").Value)
                        mtbHour2.Text = Format(CDate(rs.Fields("Hour2").Value), "HH:mm")
                        ' EachMode 0 reads a single date from Value2, 2 reads the seven weekday
                        ' flags, and 3 picks Value2 in cbValue2. Mode 1 loads nothing beyond the
                        ' hour set above.
                        Select Case rs.Fields("EachMode").Value
                            Case "0"
                                dtpOneShot.Value = CDate(rs.Fields("Value2").Value)
                            Case "1"

                            Case "2"
                                cbLundi.Checked = CBool(rs.Fields("Monday").Value)
                                cbMardi.Checked = CBool(rs.Fields("Tuesday").Value)
                                cbMercredi.Checked = CBool(rs.Fields("Wednesday").Value)
                                cbJeudi.Checked = CBool(rs.Fields("Thursday").Value)
                                cbVendredi.Checked = CBool(rs.Fields("Friday").Value)
                                cbSamedi.Checked = CBool(rs.Fields("Saturday").Value)
                                cbDimanche.Checked = CBool(rs.Fields("Sunday").Value)
                            Case "3"
                                cbValue2_DropDown(Nothing, Nothing)
                                cbValue2.SelectedItem = rs.Fields("Value2").Value
                        End Select
                        mtbValue1.Text = ""
                        cbUnitValue1.Text = ""
                End Select
                rs.Close()
                'Chargement des separations
                dgvSeq.Rows.Clear()
                ' The PlanifCode filter sits in the first join's ON clause, and with an inner join
                ' it restricts rows the same way a WHERE would. The joins bring in the file code
                ' and names for each sequence.
                rs.Open("SELECT s.*, e.""CRFileCode"", e.""Name"" AS ""NameExport"", f.""Name"" AS ""NameFile"" FROM ""Sequences"" s" & _
                " INNER JOIN ""CRExports"" e ON e.""Code"" = s.""CRExportCode"" AND s.""PlanifCode"" = " & _
                CLng(Val(tvTache.SelectedNode.Name.Replace("P", ""))) & _
                " INNER JOIN ""CRFiles"" f ON f.""Code"" = e.""CRFileCode""", AdocnParams, ADODB.CursorTypeEnum.adOpenDynamic)
                ' At least one sequence row ticks cbSeq. LoadFichiersPlanif runs before any row is
                ' added to the grid.
                If rs.EOF = False Then
                    cbSeq.Checked = True
                    LoadFichiersPlanif()
                    While rs.EOF = False
                        ' Each row holds file code, an empty export cell and the delay. The export
                        ' code is written only after initExportDgvSeq has run for that row.
                        Dim ligneA As Object() = New Object(2) {rs.Fields("CRFileCode").Value, "", rs.Fields("Delays").Value}
                        dgvSeq.Rows.Add(ligneA)
                        ' Count - 2 addresses the row just added because the grid's blank new-row
                        ' line stays last. After the first Add, Count is 2, so the new row is
                        ' index 0.
                        initExportDgvSeq(dgvSeq.Rows.Count - 2, 0)
                        dgvSeq.Rows.Item(dgvSeq.Rows.Count - 2).Cells(1).Value = rs.Fields("CRExportCode").Value
                        rs.MoveNext()
                    End While
                Else
                    cbSeq.Checked = False
                    dgvSeq.Rows.Clear()
                End If
                rs.Close()
                rs = Nothing
            Else
                ' Nothing or a non-schedule node is selected, so the panel returns to interval
                ' mode with every field and the sequence grid cleared.
                mtbValue1.Enabled = True
                cbUnitValue1.Enabled = True
                cbEachMode.Enabled = False
                cbValue2.Enabled = False
                dtpOneShot.Enabled = False
                mtbHour2.Enabled = False
                cbUnitValue1_DropDown(Nothing, Nothing)
                rbInterval.Checked = True
                mtbValue1.Text = ""
                cbUnitValue1.Text = ""
                cbEachMode.Text = ""
                dtpOneShot.Value = Now
                cbValue2.Text = ""
                mtbHour2.Text = ""
                cbSeq.Checked = False
                dgvSeq.Rows.Clear()
            End If
        Catch ex As Exception
            MsgBox("selectedPlanif : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the child just before the first file node (ImageIndex 2), which is the last schedule
    ''' when schedules are listed ahead of files. Children P1, P2, F5 give P2, and with no file
    ''' child the last child is returned. A first child that is a file, an empty task or an unknown
    ''' task code raises an error, so the catch returns Nothing.
    ''' </summary>
    Private Function getLastPlanifNode(ByVal CodeTache As String) As TreeNode
        Try
            Dim strCodeTache As String = "T" & CodeTache
            For i As Integer = 0 To tvTache.Nodes(strCodeTache).Nodes.Count - 1
                If tvTache.Nodes(strCodeTache).Nodes(i).ImageIndex = 2 Then
                    Return tvTache.Nodes(strCodeTache).Nodes(i - 1)
                End If
            Next
            Return tvTache.Nodes(strCodeTache).Nodes(tvTache.Nodes(strCodeTache).Nodes.Count - 1)
        Catch ex As Exception
            MsgBox("getLastPlanifNode : " & ex.Message, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    Private Sub bNewPlanif_Click(sender As System.Object, e As EventArgs) Handles bNewPlanif.Click
        Try
            ' jetonEnCours is raised for the whole operation and lowered on both the success and
            ' the error path.
            jetonEnCours = True
            bEnr_Click(New Object, Nothing)
            If tvTache.SelectedNode IsNot Nothing Then
                Select Case tvTache.SelectedNode.Level
                    ' Levels 1 and 2 climb to the task node so the new schedule belongs to that
                    ' task. Any other level throws into the catch.
                    Case 2, 1, 0
                        Select Case tvTache.SelectedNode.Level
                            Case 1
                                tvTache.SelectedNode = tvTache.SelectedNode.Parent
                            Case 2
                                tvTache.SelectedNode = tvTache.SelectedNode.Parent.Parent
                        End Select
                        gbTache.Visible = False
                        gbPlanif.Top = MenuStrip1.Height
                        gbPlanif.Height = Me.Height - 100
                        gbPlanif.Visible = True
                        gbFile.Visible = False
                        gbExport.Visible = False
                        initPlannif()
                        bNewTache.Enabled = True
                        bNewPlanif.Enabled = True
                        bNewFichier.Enabled = True
                        bNewExport.Enabled = False
                        bSup.Enabled = False
                        bDup.Enabled = False
                        bExe.Enabled = False
                    Case Else
                        Throw New Exception
                End Select
            Else
                ' With no selection, a schedule can only be started while the task panel is shown;
                ' otherwise the code throws.
                If gbTache.Visible = True Then
                    gbTache.Visible = False
                    gbPlanif.Top = MenuStrip1.Height
                    gbPlanif.Height = Me.Height - 100
                    gbPlanif.Visible = True
                    gbFile.Visible = False
                    gbExport.Visible = False
                    bNewTache.Enabled = True
                    bNewPlanif.Enabled = True
                    bNewFichier.Enabled = True
                    bNewExport.Enabled = False
                    bSup.Enabled = False
                    bDup.Enabled = False
                    bExe.Enabled = False
                    initPlannif()
                Else
                    Throw New Exception
                End If
            End If
            bEnr.Text = "<-- Ajouter"
            jetonEnCours = False
        Catch ex As Exception
            jetonEnCours = False
            ' Every exception in this handler, whatever its cause, ends with the same message
            ' about needing a task.
            MsgBox("bNewPlanif_Click : " & vbCrLf & "ERREUR : Vous ne pouvez pas créer de plannification sans être sur une tâche!", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the schedule controls to an empty interval schedule without sequences.
    ''' </summary>
    Private Sub initPlannif()
        Try
            rbInterval.Checked = True
            mtbValue1.Text = ""
            cbUnitValue1.Text = ""
            dgvSeq.Rows.Clear()
            cbSeq.Checked = False
        Catch ex As Exception
            MsgBox("initPlannif : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the report path of the file owning the selected node. For "F7" under "T3" the query
    ''' matches file 7 of task 3, and a level-2 node uses its parent and grandparent. A level-1
    ''' schedule node leaves tbCRFile unchanged, and a query with no row throws when Name is read.
    ''' </summary>
    Private Sub selectedCRFile()
        Try
            Dim rs As ADODB.Recordset = New ADODB.RecordsetClass
            Select Case tvTache.SelectedNode.Level
                Case 0
                    tbCRFile.Text = ""
                Case 1
                    If tvTache.SelectedNode.ImageIndex = 2 Then
                        rs.Open("SELECT f.* FROM ""CRFiles"" f" & _
                                " INNER JOIN ""Tasks"" t ON t.""Code"" = f.""TaskCode""" & _
                                " AND f.""Code"" = " & CLng(Val(tvTache.SelectedNode.Name.Replace("F", ""))) & _
                                " AND t.""Code"" = " & CLng(Val(tvTache.SelectedNode.Parent.Name.Replace("T", ""))), _
                                AdocnParams, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        tbCRFile.Text = rs.Fields("Name").Value
                        rs.Close()
                    End If
                Case 2
                    rs.Open("SELECT f.* FROM ""CRFiles"" f" & _
                             " INNER JOIN ""Tasks"" t ON t.""Code"" = f.""TaskCode""" & _
                             " AND f.""Code""= " & CLng(Val(tvTache.SelectedNode.Parent.Name.Replace("F", ""))) & _
                             " AND t.""Code"" = " & CLng(Val(tvTache.SelectedNode.Parent.Parent.Name.Replace("T", ""))), _
                             AdocnParams, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    tbCRFile.Text = rs.Fields("Name").Value
                    rs.Close()
            End Select
            rs = Nothing
        Catch ex As Exception
            MsgBox("selectedCRFile : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub bParRPT_Click(sender As System.Object, e As EventArgs) Handles bParRPT.Click
        Dim CheminRPT As String

        ' The current path, if any, becomes both the starting folder and the preselected file;
        ' otherwise the dialog starts on the computer's own share root.
        If tbCRFile.Text <> "" Then
            OFD_RPT.InitialDirectory = tbCRFile.Text
            OFD_RPT.FileName = tbCRFile.Text
        Else
            OFD_RPT.InitialDirectory = "\\" & My.Computer.Name
            OFD_RPT.FileName = "ExempleFichierRPT.rpt"
        End If
        OFD_RPT.Filter = "Etats Crystal Reports (*.rpt)|*.rpt|Tous (*.*)|*.*"
        OFD_RPT.Title = "Sélectionnez le modèle d'édition à utiliser ..."
        If OFD_RPT.ShowDialog() = DialogResult.OK Then
            If OFD_RPT.FileName = "" Then Exit Sub
            CheminRPT = OFD_RPT.FileName
            ' Only UNC paths beginning with "\\" are kept. A local or mapped path is refused and
            ' clears the field.
            If CheminRPT.StartsWith("\\") Then
                tbCRFile.Text = CheminRPT
            Else
                MsgBox("Le chemin spécifié n'est pas un chemin vers un dossier réseau !!!" & vbCrLf & "Le chemin doit commencer par '\\' (Ex:'\\SERVSAP\CRB1-CrystalBox').", MsgBoxStyle.Critical)
                tbCRFile.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the task node's last child. A task with no children or an unknown code raises an
    ''' error, so the catch returns Nothing.
    ''' </summary>
    Private Function getLastCRFileNode(ByVal CodeTache As String) As TreeNode
        Try
            Dim strCodeTache As String = "T" & CodeTache
            Return tvTache.Nodes(strCodeTache).Nodes(tvTache.Nodes(strCodeTache).Nodes.Count - 1)
        Catch ex As Exception
            MsgBox("getLastCRFile : " & ex.Message, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same sequence as bNewPlanif_Click but shows the file panel and enables
    ''' bNewExport. jetonEnCours is left untouched here.
    ''' </summary>
    Private Sub bNewFichier_Click(sender As System.Object, e As EventArgs) Handles bNewFichier.Click
        Try
            bEnr_Click(New Object, Nothing)
            If tvTache.SelectedNode Is Nothing Then
                If gbTache.Visible = True Then
                    gbTache.Visible = False
                    gbPlanif.Visible = False
                    gbFile.Top = MenuStrip1.Height
                    gbFile.Height = Me.Height - 100
                    gbFile.Visible = True
                    gbExport.Visible = False
                    bNewTache.Enabled = True
                    bNewPlanif.Enabled = True
                    bNewFichier.Enabled = True
                    bNewExport.Enabled = True
                    bSup.Enabled = False
                    bDup.Enabled = False
                    bExe.Enabled = False
                    initFichier()
                Else
                    Throw New Exception
                End If
            Else
                Select Case tvTache.SelectedNode.Level
                    Case 0
                        gbTache.Visible = False
                        gbPlanif.Visible = False
                        gbFile.Top = MenuStrip1.Height
                        gbFile.Height = Me.Height - 100
                        gbFile.Visible = True
                        gbExport.Visible = False
                        bNewTache.Enabled = True
                        bNewPlanif.Enabled = True
                        bNewFichier.Enabled = True
                        bNewExport.Enabled = True
                        bSup.Enabled = False
                        bDup.Enabled = False
                        bExe.Enabled = False
                        initFichier()
                    ' A schedule or file node at level 1, or an export node at level 2, is
                    ' replaced by its task node before the panel opens.
                    Case 1, 2
                        If tvTache.SelectedNode.Level = 1 Then
                            tvTache.SelectedNode = tvTache.SelectedNode.Parent
                        Else
                            tvTache.SelectedNode = tvTache.SelectedNode.Parent.Parent
                        End If
                        gbTache.Visible = False
                        gbPlanif.Visible = False
                        gbFile.Top = MenuStrip1.Height
                        gbFile.Height = Me.Height - 100
                        gbFile.Visible = True
                        gbExport.Visible = False
                        bNewTache.Enabled = True
                        bNewPlanif.Enabled = True
                        bNewFichier.Enabled = True
                        bNewExport.Enabled = True
                        bSup.Enabled = False
                        bDup.Enabled = False
                        bExe.Enabled = False
                        initFichier()
                    Case Else
                        Throw New Exception
                End Select
            End If
            bEnr.Text = "<-- Ajouter"
        Catch ex As Exception
            MsgBox("bNewFichier_Click : " & vbCrLf & "ERREUR : Vous ne pouvez pas créer de fichier sans être sur une tâche!", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub initFichier()
        Try
            tbCRFile.Text = ""
        Catch ex As Exception
            MsgBox("initFichier : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' loadExport stays True while the settings row is checked and the DI API reconnects, and it is
    ''' reset in the catch as well.
    ''' </summary>
    Private Sub cbDatabase_SelectedIndexChanged(sender As System.Object, e As EventArgs) Handles cbDatabase.SelectedIndexChanged
        Try
            Dim rs As ADODB.Recordset = New ADODB.RecordsetClass

            loadExport = True
            rs.Open("SELECT ""GeneralSettings"" " & _
                    "FROM ""Cnx"" " & _
                    "WHERE ""Code"" = 1", _
                    AdocnParams, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' The reconnection happens only when the "Cnx" row with Code 1 exists; otherwise the
            ' change of database does nothing more.
            If rs.EOF = False Then
                Dim waitScreen As New IXVINOR_Waiter.clsWaiter
                waitScreen.Show("Connexion DI API en cours...", "CC")
                Application.DoEvents()
                ' The waiter is closed before the error is rethrown so it does not stay on screen.
                ' The outer catch then reports the error.
                Try : ConnectSBO(cbDatabase.Text)
                Catch ex As Exception
                    waitScreen.Close()
                    Throw ex
                End Try
                waitScreen.Close()

                ' The SAP user list is refreshed only after a successful connection to the chosen
                ' database.
                initListUsersSAP()
            End If
            loadExport = False

            rs.Close()
            rs = Nothing
        Catch ex As Exception
            loadExport = False
            MsgBox("cbDatabase_SelectedIndexChanged : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region
End Class
