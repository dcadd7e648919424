' Copies and validates the export editor into an export object, and handles the buttons that
' delete, duplicate, run and create entries of the tvTache tree, plus the enabling and layout of
' the planification controls. The tree drives every action: the node level, and at level 1 the
' image index, pick a task, a planification, an RPT file or an export, and the record code is the
' node name with its letter prefix removed. Deleting and duplicating share the form flag
' jetonEnCours to ignore re-entrant clicks, then rebuild the tree with refreshTree and reselect a
' node. Every record object is built on the shared connection AdocnParams in manual execution
' mode.
Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form

#Region " GESTION DES TACHES "

  ''' <summary>
  ''' Writes the editor fields into pExport in place and returns enRet.ok, or enRet.checkError after
  ''' a message box and a red highlight on the first failing field among connection, folder and file
  ''' name. The checks are interleaved with the assignments, so on checkError every field set before
  ''' the failing check is already written on pExport. The parameter, receiver and attachment
  ''' collections are built from pExport.Code, so they take whatever code pExport already holds.
  ''' </summary>
  Private Function LoadInExport(ByRef pExport As B1_CrystalBox_Tools.clsExport) As enRet
    Dim ParamsRPT As B1_CrystalBox_Tools.clsParamsRPT
    Dim Receivers As B1_CrystalBox_Tools.clsReceivers
    Dim Attachments As B1_CrystalBox_Tools.clsAttachments

    pExport.Name = Me.tbExportName.Text

    pExport.CnxName = Me.cbDatabase.Text
    If pExport.CnxName = "" Then
      MsgBox("Veuillez saisir la connexion de l'export.", MsgBoxStyle.Critical)
      Me.cbDatabase.BackColor = Color.Red
      Return enRet.checkError
    End If
    ' Resetting the colour removes a red highlight left by an earlier failed check once the field
    ' passes.
    Me.cbDatabase.BackColor = Nothing

    ' Combo positions are zero-based while the stored type is one-based: the first item gives 1,
    ' and with no selection SelectedIndex is -1 so the stored type is 0.
    pExport.CnxType = cbCnxType.SelectedIndex + 1

    pExport.IfRow = cbIfRow.Checked

    ' Gestion des parametres
    ParamsRPT = New B1_CrystalBox_Tools.clsParamsRPT(pExport.Code, B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams)
    ' The helper reads the rows of dgvParams into ParamsRPT; the parameter SQL text is stored
    ' separately next to it.
    B1_CrystalBox_Tools.B1CrystalBox_Tools.ParamsRPTToClsParams(Me.dgvParams, ParamsRPT, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
    pExport.ParamsRPT = ParamsRPT
    pExport.ParamsRPTSQL = Me.tbParamsSQL.Text

    ' Gestion des destinataires SAP
    Receivers = New B1_CrystalBox_Tools.clsReceivers(pExport.Code, B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams)
    ' SAP users and external e-mail addresses end up in the same Receivers collection, filled by
    ' two helpers one after the other.
    B1_CrystalBox_Tools.B1CrystalBox_Tools.UsersSAPToClsReceivers(Me.dgvUsersSAP, Receivers, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
    B1_CrystalBox_Tools.B1CrystalBox_Tools.ExternalEmailsToClsReceivers(Me.dgvemail, Receivers, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
    pExport.Receivers = Receivers
    pExport.EmailSQL = Me.tbEmailsSQL.Text
    pExport.Emailer = Me.tbMailExp.Text

    pExport.MailSubject = Me.tbMailSubject.Text
    pExport.MailBody = Me.tbMailBody.Text
    pExport.MailBodyForceHTML = Me.cbForceBodyHTML.Checked
    pExport.MailBodyEncodingHTML = Me.cbBodyEncodingHTML.Checked

    ' The radio buttons are tested in order and HTML is the fallback, so when none of the first
    ' four is checked the format is HTML.
    If (rbPDF.Checked) Then
      pExport.ExportFormatType = B1_CrystalBox_Tools.clsExport.enExportFormat.PDF
    ElseIf (rbWord.Checked) Then
      pExport.ExportFormatType = B1_CrystalBox_Tools.clsExport.enExportFormat.Word
    ElseIf (rbExcel.Checked) Then
      pExport.ExportFormatType = B1_CrystalBox_Tools.clsExport.enExportFormat.Excel
    ElseIf (rbRTF.Checked) Then
      pExport.ExportFormatType = B1_CrystalBox_Tools.clsExport.enExportFormat.RTF
    Else
      pExport.ExportFormatType = B1_CrystalBox_Tools.clsExport.enExportFormat.HTML
    End If

    pExport.ExportFilePath = Me.tbFicPath.Text
    ' The folder must already exist; a missing folder or a path naming a file is rejected, and the
    ' file name is checked separately below.
    If Not IO.Directory.Exists(pExport.ExportFilePath) Then
      MsgBox("Veuillez saisir un chemin de dossier valide pour l'export.", MsgBoxStyle.Critical)
      Me.tbFicPath.BackColor = Color.Red
      Return enRet.checkError
    End If
    Me.tbFicPath.BackColor = Nothing

    pExport.ExportFileName = Me.tbFicName.Text
    ' The name only needs a dot somewhere: "report" is rejected while "report.pdf" and "a.b" pass;
    ' the extension is not compared with the chosen format.
    If Not pExport.ExportFileName.Contains(".") Then
      MsgBox("Veuillez saisir un nom de fichier valide pour l'export.", MsgBoxStyle.Critical)
      Me.tbFicName.BackColor = Color.Red
      Return enRet.checkError
    End If
    Me.tbFicName.BackColor = Nothing

    ' Refresh settings are written only for HTML; for any other format pExport keeps the refresh
    ' values it already had.
    If (pExport.ExportFormatType = B1_CrystalBox_Tools.clsExport.enExportFormat.HTML) Then
      ' An empty box gives 60 and "15" gives 15; a non-numeric entry makes CInt throw, and the
      ' exception leaves this function because it has no handler.
      pExport.ExportHTMLRefresh = CInt(IIf(Me.mtbRefreshHTML.Text = "", "60", Me.mtbRefreshHTML.Text))
      pExport.ExportHTMLRefreshURL = Me.tbHTML_URL.Text
    End If

    pExport.Printer = Me.cbPrinter.Text
    ' Without a printer the copy count is left as it was; with a printer and an empty box it
    ' becomes 1.
    If pExport.Printer <> "" Then
      pExport.NumOfPrint = CInt(IIf(Me.mtbNbPrint.Text = "", "1", Me.mtbNbPrint.Text))
    End If

    ' Gestion des pieces jointes
    Attachments = New B1_CrystalBox_Tools.clsAttachments(pExport.Code, B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams)
    ' The attachment list view is read into a collection keyed on the export code, in the same way
    ' as parameters and receivers.
    B1_CrystalBox_Tools.B1CrystalBox_Tools.AttachmentsToClsAttachments(Me.lvExpAttachment, Attachments, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
    pExport.Attachments = Attachments
    pExport.AttachmentsSQL = Me.tbAttachmentsSQL.Text

    pExport.ScriptAfterSuccess = Me.tbScriptOnSuccess.Text
    pExport.ScriptAfterError = Me.tbScriptOnError.Text

    Return enRet.ok
  End Function

  ''' <summary>
  ''' Deletes the record behind the selected node, chosen by level and, at level 1, by ImageIndex 1
  ''' for a planification versus any other image for an RPT file. Afterwards the tree is rebuilt and
  ''' the form is reset to a blank new task through bNewTache_Click. A click while jetonEnCours is
  ''' set does nothing; with no selected node the exception is shown and the flag cleared.
  ''' </summary>
  Private Sub bSup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bSup.Click
    Dim task As B1_CrystalBox_Tools.clsTask
    Dim Planif As B1_CrystalBox_Tools.clsPlanif
    Dim filerpt As B1_CrystalBox_Tools.clsFileRPT
    Dim exportItem As B1_CrystalBox_Tools.clsExport

    Try
      If Not jetonEnCours Then
        jetonEnCours = True

        Select Case Me.tvTache.SelectedNode.Level
          Case 0
            ' SUPPRESSION D'UNE TACHE
            task = New B1_CrystalBox_Tools.clsTask(Me.tvTache.SelectedNode.Name.Replace("T", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
            task.Remove()
            ' Only the task name box is cleared here; the full blank-task reset comes after the
            ' tree refresh.
            Me.tbTasksName.Text = ""

          Case 1
            ' SUPPRESSION D'UNE PLANIFICATION
            If (Me.tvTache.SelectedNode.ImageIndex = 1) Then
              ' C'est une planification de la tache
              Planif = New B1_CrystalBox_Tools.clsPlanif(Me.tvTache.SelectedNode.Name.Replace("P", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
              Planif.Remove()

              Me.initPlannif()
            Else
              ' C'est un fichier RPT
              filerpt = New B1_CrystalBox_Tools.clsFileRPT(Me.tvTache.SelectedNode.Name.Replace("F", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
              filerpt.Remove()

              Me.initFichier()
            End If

          Case 2
            ' SUPPRESSION D'UN EXPORT
            exportItem = New B1_CrystalBox_Tools.clsExport(Me.tvTache.SelectedNode.Name.Replace("E", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
            exportItem.Remove()

            Me.initExport()
        End Select

        Me.refreshTree()
        ' bNewTache_Click sets and clears jetonEnCours itself, so the flag is already false when
        ' it returns and stays false below.
        Me.bNewTache_Click(Nothing, Nothing)
        jetonEnCours = False
      End If
    Catch ex As Exception
      jetonEnCours = False
      MsgBox("DeleteTasks : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Copies the record behind the selected node through the matching Duplication helper, which
  ''' returns the new code, then rebuilds the tree and selects the copy. A task copy is found by
  ''' key, "T" plus the new code among the root nodes; copies of planifications, RPT files and
  ''' exports are taken as the last child of their parent through the getLast helpers, so the
  ''' returned Code is not used for them.
  ''' </summary>
  Private Sub bDup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDup.Click
    Dim Code As String = ""
    Dim task As B1_CrystalBox_Tools.clsTask
    Dim CodeParent As String
    Dim Planif As B1_CrystalBox_Tools.clsPlanif
    Dim CRFile As B1_CrystalBox_Tools.clsFileRPT
    Dim Export As B1_CrystalBox_Tools.clsExport
    Dim NoFile, NoTache As String

    Try
      If Not jetonEnCours Then
        jetonEnCours = True

        Select Case Me.tvTache.SelectedNode.Level
          Case 0
            ' DUPLICATA D'UNE TACHE
            task = New B1_CrystalBox_Tools.clsTask(Me.tvTache.SelectedNode.Name.Replace("T", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
            Code = "T" & B1_CrystalBox_Tools.B1CrystalBox_Tools.DuplicationTask(task, B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams).ToString
            Me.refreshTree()
            ' The string indexer returns Nothing when no root node has that name, which leaves the
            ' tree with no selection.
            Me.tvTache.SelectedNode = Me.tvTache.Nodes.Item(Code)

          Case 1
            ' The parent task code is read before refreshTree runs; a parent named "T12" gives
            ' "12".
            CodeParent = Me.tvTache.SelectedNode.Parent.Name.Replace("T", "")
            ' DUPLICATA D'UNE PLANIFICATION
            If (Me.tvTache.SelectedNode.ImageIndex = 1) Then
              ' C'est une planification de la tache
              Planif = New B1_CrystalBox_Tools.clsPlanif(Me.tvTache.SelectedNode.Name.Replace("P", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
              Code = "P" & B1_CrystalBox_Tools.B1CrystalBox_Tools.DuplicationPlanification(Planif, B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, "").ToString
              Me.refreshTree()
              Me.tvTache.SelectedNode = getLastPlanifNode(CodeParent)
            Else
              ' C'est un fichier RPT
              CRFile = New B1_CrystalBox_Tools.clsFileRPT(Me.tvTache.SelectedNode.Name.Replace("F", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
              Code = "F" & B1_CrystalBox_Tools.B1CrystalBox_Tools.DuplicationFileRPT(CRFile, B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, "").ToString
              Me.refreshTree()
              Me.tvTache.SelectedNode = getLastCRFileNode(CodeParent)
            End If

          Case 2
            ' DUPLICATA D'UN EXPORT
            Export = New B1_CrystalBox_Tools.clsExport(Me.tvTache.SelectedNode.Name.Replace("E", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
            Code = "E" & B1_CrystalBox_Tools.B1CrystalBox_Tools.DuplicationExport(Export, B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, "").ToString

            ' The tree path is task, then RPT file, then export, so the grandparent holds the task
            ' code and the parent the file code; both are read before refreshTree runs.
            NoTache = Me.tvTache.SelectedNode.Parent.Parent.Name.Replace("T", "")
            NoFile = Me.tvTache.SelectedNode.Parent.Name.Replace("F", "")

            Me.refreshTree()

            Me.tvTache.SelectedNode = getLastExportNode(NoTache, NoFile)
        End Select

        jetonEnCours = False
      End If

    Catch ex As Exception
      jetonEnCours = False
      MsgBox("bDup_Click : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub bExe_AutoSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bExe.AutoSizeChanged

  End Sub

  ''' <summary>
  ''' Loads the selected record and runs it on the UI thread, then confirms with a message box;
  ''' unlike delete and duplicate it neither checks nor sets jetonEnCours. Every branch calls Load
  ''' before Execute, and an exception from either is shown with its stack trace.
  ''' </summary>
  Private Sub bExe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExe.Click
    Dim Task As B1_CrystalBox_Tools.clsTask
    Dim Planif As B1_CrystalBox_Tools.clsPlanif
    Dim CrFile As B1_CrystalBox_Tools.clsFileRPT
    Dim Export As B1_CrystalBox_Tools.clsExport

    Try
      GC.Collect()
      Select Case tvTache.SelectedNode.Level
        Case 0
          ' EXECUTION D'UNE TACHE
          Task = New B1_CrystalBox_Tools.clsTask(Me.tvTache.SelectedNode.Name.Replace("T", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
          Task.Load()

          Task.Execute()
          MsgBox("Exécution terminée", MsgBoxStyle.OkOnly, "Export CrystalBox")

        Case 1
          ' EXECUTION D'UNE PLANIFICATION
          If (Me.tvTache.SelectedNode.ImageIndex = 1) Then
            ' C'est une planification de la tache
            Planif = New B1_CrystalBox_Tools.clsPlanif(Me.tvTache.SelectedNode.Name.Replace("P", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
            Planif.Load()

            Planif.Execute()
            MsgBox("Exécution terminée", MsgBoxStyle.OkOnly, "Export CrystalBox")
          Else
            CrFile = New B1_CrystalBox_Tools.clsFileRPT(Me.tvTache.SelectedNode.Name.Replace("F", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
            CrFile.Load()

            CrFile.Execute()
            MsgBox("Exécution terminée", MsgBoxStyle.OkOnly, "Export CrystalBox")
          End If

        Case 2
          ' EXECUTION D'UN EXPORT
          Export = New B1_CrystalBox_Tools.clsExport(Me.tvTache.SelectedNode.Name.Replace("E", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
          Export.Load()

          Export.Execute()
          MsgBox("Exécution terminée", MsgBoxStyle.OkOnly, "Export CrystalBox")
      End Select
    Catch ex As Exception
      MsgBox("Execute : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.OkOnly)
    End Try
  End Sub

  ''' <summary>
  ''' Fills the name and time-out fields only for a level 0 node; for planification, file or export
  ''' nodes those fields keep their previous contents.
  ''' </summary>
  Private Sub selectedTache()
    Dim task As B1_CrystalBox_Tools.clsTask
    Try
      Select Case Me.tvTache.SelectedNode.Level
        Case 0
          task = New B1_CrystalBox_Tools.clsTask(Me.tvTache.SelectedNode.Name.Replace("T", ""), B1_CrystalBox_Tools.B1CrystalBox_Tools.AdocnParams, IXVINOR_ClassLib.Objets.enExecMode.Manuel)
          task.Load()
          Me.tbTasksName.Text = task.Name
          Me.mtbTimeOut.Text = task.TimeOut.ToString
      End Select
    Catch ex As Exception
      MsgBox("selectedTache : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Switches the form to task entry: it calls bEnr_Click with the button labelled for adding,
  ''' refreshes the tree, shows only the task group, enables the new-task, new-planification and
  ''' new-file buttons, disables new-export, then blanks the name and sets the time-out to 60.
  ''' </summary>
  Private Sub bNewTache_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNewTache.Click
    Try
      ' The flag is raised before bEnr_Click runs and cleared on both paths. An exception here is
      ' shown.
      jetonEnCours = True
      Me.bEnr.Text = "<-- Ajouter"
      Me.bEnr_Click(Nothing, Nothing)
      Me.refreshTree()
      Me.gbTache.Visible = True
      Me.gbPlanif.Visible = False
      Me.gbFile.Visible = False
      Me.gbExport.Visible = False

      Me.bNewTache.Enabled = True
      Me.bNewPlanif.Enabled = True
      Me.bNewFichier.Enabled = True
      Me.bNewExport.Enabled = False

      Me.tbTasksName.Text = ""
      Me.mtbTimeOut.Text = "60"

      jetonEnCours = False
    Catch ex As Exception
      jetonEnCours = False
      MsgBox("bNewTache_Click : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region " GESTION DES PLANIFICATIONS "

  ''' <summary>
  ''' Interval mode enables the value and unit fields and disables the mode, second value, date, day
  ''' group and hour fields; the other mode swaps them.
  ''' </summary>
  Private Sub rbInterval_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbInterval.CheckedChanged
    Try
      If (Me.rbInterval.Checked) Then
        ' Gestion de "Toutes les..."
        Me.mtbValue1.Enabled = True
        Me.cbUnitValue1.Enabled = True

        Me.cbEachMode.Enabled = False
        Me.cbValue2.Enabled = False
        Me.dtpOneShot.Enabled = False
        Me.gbJours.Enabled = False
        Me.mtbHour2.Enabled = False
      Else
        ' Gestion de "Chaque..."
        Me.mtbValue1.Enabled = False
        Me.cbUnitValue1.Enabled = False

        Me.cbEachMode.Enabled = True
        Me.cbValue2.Enabled = True
        Me.dtpOneShot.Enabled = True
        Me.gbJours.Enabled = True
        Me.mtbHour2.Enabled = True
      End If
    Catch ex As Exception
      MsgBox("IntervalChecked : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' The test is on rbInterval.Checked, not rbPlanif, so both handlers apply the same state
  ''' whichever button raised the event; this one leaves the enabled state of gbJours unchanged.
  ''' </summary>
  Private Sub rbPlanif_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPlanif.CheckedChanged
    Try
      If (Me.rbInterval.Checked) Then
        ' Gestion de "Toutes les..."
        Me.mtbValue1.Enabled = True
        Me.cbUnitValue1.Enabled = True

        Me.cbEachMode.Enabled = False
        Me.cbValue2.Enabled = False
        Me.dtpOneShot.Enabled = False
        Me.mtbHour2.Enabled = False
      Else
        ' Gestion de "Chaque..."
        Me.mtbValue1.Enabled = False
        Me.cbUnitValue1.Enabled = False

        Me.cbEachMode.Enabled = True
        Me.cbValue2.Enabled = True
        Me.dtpOneShot.Enabled = True
        Me.mtbHour2.Enabled = True
      End If
    Catch ex As Exception
      MsgBox("PlanifChecked : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The hour is meant to be centred (TextAlign), which Mono does not draw: a click on the middle
  ''' of the box lands past the mask, where nothing can be typed. The caret is brought back to the
  ''' first free position of the mask.
  ''' </summary>
  Private Sub mtbHour2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbHour2.Click
    ' Math.Min keeps a click inside the typed text where it landed and sends a click further right
    ' to one past the last assigned position. With "12" typed in positions 0 and 1,
    ' LastAssignedPosition is 1, so a click at 4 puts the caret at 2; with nothing typed the value
    ' is -1 and the caret goes to 0.
    Me.mtbHour2.Select(Math.Min(Me.mtbHour2.SelectionStart, Me.mtbHour2.MaskedTextProvider.LastAssignedPosition + 1), 0)
  End Sub

  Private Sub cbUnitValue1_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbUnitValue1.DropDown
    Try
      ' The item list is filled by the shared helper each time the list opens, using the Win form
      ' manager.
      B1_CrystalBox_Tools.B1CrystalBox_Tools.cbUnitValue1_DropDown(Me.cbUnitValue1, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
    Catch ex As Exception
      MsgBox("InitUnitValue1 : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub cbEachMode_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbEachMode.DropDown
    Try
      B1_CrystalBox_Tools.B1CrystalBox_Tools.cbEachMode_DropDown(Me.cbEachMode, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
    Catch ex As Exception
      MsgBox("InitEachMode : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub cbEachMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbEachMode.SelectedIndexChanged
    Try
      ' Each mode shows one extra editor in the hour row: 0 moves the date picker to the hour
      ' box's top, 2 shows the day group, 3 moves cbValue2 to the hour box's top, and 1 hides all
      ' three along with Label7. Any other index, such as -1 with no selection, changes nothing.
      Select Case Me.cbEachMode.SelectedIndex
        Case 0
          Me.dtpOneShot.Top = Me.mtbHour2.Top
          Me.dtpOneShot.Visible = True
          Me.cbValue2.Visible = False
          Me.gbJours.Visible = False
          Me.Label7.Visible = True

        Case 1
          Me.dtpOneShot.Visible = False
          Me.cbValue2.Visible = False
          Me.gbJours.Visible = False
          Me.Label7.Visible = False

        Case 2
          Me.dtpOneShot.Visible = False
          Me.cbValue2.Visible = False
          Me.gbJours.Visible = True
          Me.Label7.Visible = True

        Case 3
          Me.dtpOneShot.Visible = False
          Me.cbValue2.Top = Me.mtbHour2.Top
          Me.cbValue2.Visible = True
          Me.gbJours.Visible = False
          Me.Label7.Visible = True

      End Select
    Catch ex As Exception
      MsgBox("ChangeEachMode : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region " GESTION DES EXPORTS "

  Private Sub cbValue2_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbValue2.DropDown
    Try
      ' The list is rebuilt each time it opens; it gets the numbers 1 to 31 only in mode 3 and
      ' stays empty in every other mode, matching cbEachMode_SelectedIndexChanged, which shows
      ' cbValue2 only in mode 3.
      Me.cbValue2.Items.Clear()
      Select Case Me.cbEachMode.SelectedIndex
        Case 3
          For i As Integer = 1 To 31
            Me.cbValue2.Items.Add(i.ToString)
          Next
      End Select
    Catch ex As Exception
      MsgBox("InitValue2 : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

End Class
