Imports B1_CrystalBox_Tools
Imports B1_CrystalBox_Tools.B1CrystalBox_Tools
Imports IXVINOR_ClassLib
Imports IXVINOR_ClassLib.Objets
Imports System.Security.Permissions

Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form

#Region "Déclaration"
    Private Enum enRet
        ok = 1
        checkError = 2
        err = 3
    End Enum
  
#End Region

    ' Charger les fichiers.
    Private Sub LoadFichiersPlanif()
        Try
            '--> Charger la Liste des fichiers Crystal.
            Dim dgvComboColumn As DataGridViewComboBoxColumn
            dgvComboColumn = CType(dgvSeq.Columns(0), DataGridViewComboBoxColumn)
            Dim dtFiles As New DataTable
            Dim sTaskCode As String = ""
            ' This assumes the selected node is a task (level 0) or a direct child of one, whose
            ' parent carries the task code. If no node is selected, this throws.
            If tvTache.SelectedNode.Level = 0 Then
                sTaskCode = tvTache.SelectedNode.Name.Replace("T", "")
            Else
                sTaskCode = tvTache.SelectedNode.Parent.Name.Replace("T", "")
            End If
            ' CLng keeps anything but a number out of the SQL text. It throws if the node name,
            ' once every "T" is removed, is not numeric; the catch then rethrows with the method
            ' name.
            dtFiles = ADOTools.QueryToDataTable("SELECT " & Chr(34) & "Code" & Chr(34) & ", " & Chr(34) & "Name" & Chr(34) & " FROM " & Chr(34) & "CRFiles" & Chr(34) & " WHERE " & Chr(34) & "TaskCode" & Chr(34) & " = " & CLng(sTaskCode).ToString, B1CrystalBox_Tools.AdocnParams, "")
            ' This keeps only the text after the last backslash, e.g. "C:\Rep\Ventes.rpt" becomes
            ' "Ventes.rpt". A name without a backslash stays as it is.
            For iFiles As Integer = 0 To dtFiles.Rows.Count - 1
                ' Suppression du Path.
                dtFiles.Rows(iFiles).Item("Name") = dtFiles.Rows(iFiles).Item("Name").ToString.Split("\"c)(dtFiles.Rows(iFiles).Item("Name").ToString.Split("\"c).Length - 1)
            Next

            ' The source is bound after the paths are stripped, so the cell shows the short name
            ' but still stores Code.
            dgvComboColumn.DataSource = dtFiles
            dgvComboColumn.DisplayMember = "Name"
            dgvComboColumn.ValueMember = "Code"
        Catch ex As Exception
            Throw New Exception("LoadFichiersPlanif : " & ex.Message)
        End Try
    End Sub

#Region "dgvSeq"
    ' Event Bouton Export.
    Private Sub dgvSeq_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSeq.CellValueChanged
        Try
            CodeDgvSeq(e.RowIndex, e.ColumnIndex)
            initExportDgvSeq(e.RowIndex, e.ColumnIndex)
        Catch ex As Exception
            MsgBox("dgvSeq_CellValueChanged : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Under Mono the file picked on the new row is stored after CellValueChanged (raised while the
    ''' cell is still empty), so the export list of the row is filled when its export cell is opened;
    ''' the value of the cell opened is made a String code first (see CodeDgvSeq).
    ''' </summary>
    Private Sub dgvSeq_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSeq.CellBeginEdit
        Try
            If e.ColumnIndex = 1 Then CodeDgvSeq(e.RowIndex, 0)
            CodeDgvSeq(e.RowIndex, e.ColumnIndex)
        Catch ex As Exception
            MsgBox("dgvSeq_CellBeginEdit : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mono's combo editor opens on the first item of its list: the cell's own item is selected.
    ''' </summary>
    Private Sub dgvSeq_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvSeq.EditingControlShowing
        Dim rList As DataRow = ListRowDgvSeq(dgvSeq.CurrentCell.RowIndex, dgvSeq.CurrentCell.ColumnIndex, "Code", Nothing)
        If rList IsNot Nothing AndAlso TypeOf e.Control Is ComboBox Then CType(e.Control, ComboBox).SelectedValue = rList("Code")
    End Sub

    ''' <summary>
    ''' Mono's combo cell keeps the text picked (the Name shown) as its value, and reads the next pick
    ''' with the converter of its value's type: its value is set to the Code of that name (or code) as
    ''' a String, which raises CellValueChanged again.
    ''' </summary>
    Private Sub CodeDgvSeq(ByVal iRow As Integer, ByVal iCol As Integer)
        Dim rList As DataRow = If(ListRowDgvSeq(iRow, iCol, "Name", Nothing), ListRowDgvSeq(iRow, iCol, "Code", Nothing))
        If rList IsNot Nothing AndAlso Not rList("Code").ToString.Equals(dgvSeq.Rows(iRow).Cells(iCol).Value) Then dgvSeq.Rows(iRow).Cells(iCol).Value = rList("Code").ToString
    End Sub

    ''' <summary>
    ''' Mono's combo cell shows its value: the Name of its Code is shown instead.
    ''' </summary>
    Private Sub dgvSeq_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvSeq.CellFormatting
        Dim rList As DataRow = ListRowDgvSeq(e.RowIndex, e.ColumnIndex, "Code", e.Value)
        If rList IsNot Nothing Then e.Value = rList("Name") : e.FormattingApplied = True
    End Sub

    ''' <summary>
    ''' The row of a combo cell's list (files or exports) whose pColumn reads pValue (by default the
    ''' cell's value), or Nothing.
    ''' </summary>
    Private Function ListRowDgvSeq(ByVal iRow As Integer, ByVal iCol As Integer, ByVal pColumn As String, ByVal pValue As Object) As DataRow
        If iRow < 0 OrElse iCol < 0 Then Return Nothing
        Dim cbcDgv As DataGridViewComboBoxCell = TryCast(dgvSeq.Rows(iRow).Cells(iCol), DataGridViewComboBoxCell)
        If cbcDgv IsNot Nothing AndAlso TypeOf cbcDgv.DataSource Is DataTable Then
            For Each rList As DataRow In CType(cbcDgv.DataSource, DataTable).Rows
                If rList(pColumn).ToString = Convert.ToString(If(pValue, cbcDgv.Value)) Then Return rList
            Next
        End If
        Return Nothing
    End Function

    ' Bouton Export sur les lignes.
    Private Sub initExportDgvSeq(ByVal iRow As Integer, ByVal iCol As Integer)
        Try
            ' Header events (row -1) are skipped. Only a change of file in column 0 reloads the
            ' export list in column 1 of that same row.
            If iRow >= 0 And iCol = 0 Then
                Dim cbcDgvExp As DataGridViewComboBoxCell
                cbcDgvExp = CType(dgvSeq.Rows(iRow).Cells(1), DataGridViewComboBoxCell)
                Dim dtExp As New DataTable
                ' Each row's combo cell gets its own export list for its file. An export already
                ' chosen that is not in the new list can raise DataError.
                dtExp = ADOTools.QueryToDataTable("SELECT " & Chr(34) & "Code" & Chr(34) & ", " & Chr(34) & "Name" & Chr(34) & " FROM " & Chr(34) & "CRExports" & Chr(34) & " WHERE " & Chr(34) & "CRFileCode" & Chr(34) & " = " & CLng(dgvSeq.Rows(iRow).Cells(0).Value).ToString, B1CrystalBox_Tools.AdocnParams, "")
                cbcDgvExp.DataSource = dtExp
                cbcDgvExp.DisplayMember = "Name"
                cbcDgvExp.ValueMember = "Code"
            End If
        Catch ex As Exception
            Throw New Exception("initExportDgvSeq : " & ex.Message)
        End Try
    End Sub

    ' Event pour le traitement d'erreur sur le grid dgvSeq.
    Private Sub dgvSeq_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvSeq.DataError
        ' Handling DataError at all stops the grid from showing its default error dialog, even
        ' though this handler does nothing.
        Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ' CheckBox pour afficher le grid dgvSeq.
    Private Sub cbSeq_CheckedChanged(sender As Object, e As System.EventArgs) Handles cbSeq.CheckedChanged
        If cbSeq.Checked Then
            dgvSeq.Visible = True
        Else
            dgvSeq.Visible = False
        End If
    End Sub
#End Region

    ' Radio Button pour afficher les options d'affichage de HTML.
    Private Sub rbHTML_CheckedChanged(sender As Object, e As System.EventArgs) Handles rbHTML.CheckedChanged
        If Me.rbHTML.Checked Then
            gbSupHTML.Visible = True
        Else
            gbSupHTML.Visible = False
        End If
    End Sub

    ' CB pour l'activation du TBScriptOnSuccess.
    Private Sub cbScriptOnSuccess_CheckedChanged(sender As Object, e As EventArgs) Handles cbScriptOnSuccess.CheckedChanged
        ' Unchecking clears the text, so a disabled box never keeps a script.
        If cbScriptOnSuccess.Checked Then
            tbScriptOnSuccess.Enabled = True
        Else
            tbScriptOnSuccess.Enabled = False
            tbScriptOnSuccess.Text = ""
        End If
    End Sub

    ' CB pour l'activation du tbScriptOnError.
    Private Sub cbScriptOnError_CheckedChanged(sender As Object, e As EventArgs) Handles cbScriptOnError.CheckedChanged
        If cbScriptOnError.Checked Then
            tbScriptOnError.Enabled = True
        Else
            tbScriptOnError.Enabled = False
            tbScriptOnError.Text = ""
        End If
    End Sub

    ' Import d'un carnet d'adresses.
    Private Sub ImporterUnCarnetDadressesToolStripMenuItem_Click(sender As Object, e As EventArgs)
        MsgBox("En cours de construction !!!", MsgBoxStyle.Information)
    End Sub

    ' MaJ du service de relance.
    Private Sub bParamsService_Click(sender As System.Object, e As System.EventArgs) Handles bParamsService.Click
        Dim prs As New ADODB.RecordsetClass
        Dim sQry As String
        Dim sEmailSupport As String = ""
        Dim sRet As String

        Try
            ' If the Config row is missing or unreadable, the error is ignored and the prompt
            ' starts empty.
            sEmailSupport = GetStr(ADOTools.QueryToDataTable("SELECT " & Chr(34) & "EmailSupport" & Chr(34) & " FROM " & Chr(34) & "Config" & Chr(34) & " WHERE " & Chr(34) & "Code" & Chr(34) & " = 1", B1CrystalBox_Tools.AdocnParams, "").Rows(0).Item(0), False)
        Catch ex As Exception
        End Try

        sRet = Objets.InputBox("Adresse email du support : ", "Paramètres du service", sEmailSupport, False)
        ' An empty reply leaves Config unchanged.
        If sRet <> "" Then
            Dim iCount As Integer = CType(ADOTools.QueryToDataTable("SELECT Count(" & Chr(34) & "Code" & Chr(34) & ") FROM " & Chr(34) & "Config" & Chr(34) & " WHERE " & Chr(34) & "Code" & Chr(34) & " = 1", B1CrystalBox_Tools.AdocnParams, "").Rows(0).Item(0), Integer)
            ' The UPDATE is used when a row with Code 1 exists; otherwise a row holding only
            ' EmailSupport is inserted.
            If iCount = 1 Then
                sQry = "UPDATE " & Chr(34) & "Config" & Chr(34) & " SET " & Chr(34) & "EmailSupport" & Chr(34) & " = '" & StrClean(sRet, False) & Chr(39)
            Else
                sQry = "INSERT INTO " & Chr(34) & "Config" & Chr(34) & "(" & Chr(34) & "EmailSupport" & Chr(34) & ") VALUES('" & StrClean(sRet, False) & "')"
            End If
            ' The recordset is opened only to run the UPDATE or INSERT statement.
            prs.Open(sQry, B1CrystalBox_Tools.AdocnParams, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

    End Sub


#Region "Attachments"
    ' Test pour supprimer les éléments sélectionnés.
    Private Sub bAttachmentDel_Click(sender As Object, e As System.EventArgs) Handles bAttachmentDel.Click
        ' Deletion happens only when exactly one item is selected; several selected items leave
        ' the list untouched.
        If Me.lvExpAttachment.SelectedItems.Count = 1 Then
            Me.lvExpAttachment.Items.Remove(Me.lvExpAttachment.SelectedItems(0))
        End If
    End Sub

    ' Afficher dans le Listview les fichiers joints au mail.
    Private Sub bAttachmentAdd_Click(sender As System.Object, e As System.EventArgs) Handles bAttachmentAdd.Click
        If OFD_Attachments.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            For Each sAttach As String In OFD_Attachments.FileNames
                AddAttachmentToListView(lvExpAttachment, sAttach, B1CrystalBox_Tools.enFormManager.Win)
            Next
        End If
    End Sub

    ' Affichage d'un attachement.
    Private Sub bAttachmentsConsult_Click(sender As System.Object, e As System.EventArgs) Handles bAttachmentsConsult.Click
        ConsultAttachment(lvExpAttachment, B1CrystalBox_Tools.enFormManager.Win)
    End Sub
#End Region

    Private Sub cbAttachmentsSQL_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbAttachmentsSQL.CheckedChanged
        'Event pour la gestion graphique des Attachments.
        Try
            ' Manual and SQL attachments exclude each other. Turning SQL off clears the query, and
            ' turning it on clears the manual list.
            gbAttachmentsManual.Enabled = Not cbAttachmentsSQL.Checked
            gbAttachmentsSQL.Enabled = cbAttachmentsSQL.Checked
            If gbAttachmentsSQL.Enabled = False Then
                tbAttachmentsSQL.Text = ""
            Else
                ' Nettoyage du listview.
                lvExpAttachment.Items.Clear()
            End If
        Catch ex As Exception
            MsgBox("cbAttachmentsSQL_CheckedChanged : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cbService_ExeInThread_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbService_ExeInThread.CheckedChanged
        Dim prs As New ADODB.RecordsetClass
        ' Every change of Checked, including one made in code, writes to Config at once.
        Dim iCount As Integer = CType(ADOTools.QueryToDataTable("SELECT Count(" & Chr(34) & "Code" & Chr(34) & ") FROM " & Chr(34) & "Config" & Chr(34) & " WHERE " & Chr(34) & "Code" & Chr(34) & " = 1", B1CrystalBox_Tools.AdocnParams, "").Rows(0).Item(0), Integer)
        Dim sQry As String = ""

        If iCount = 1 Then
            ' The flag is stored as 1 or 0.
            sQry = "UPDATE " & Chr(34) & "Config" & Chr(34) & " SET " & Chr(34) & "ExeInThread" & Chr(34) & " = " + IIf(cbService_ExeInThread.Checked, "1", "0")
        Else
            sQry = "INSERT INTO " & Chr(34) & "Config" & Chr(34) & "(" & Chr(34) & "ExeInThread" & Chr(34) & ") VALUES(" + IIf(cbService_ExeInThread.Checked, "1", "0") + ")"
        End If
        prs.Open(sQry, B1CrystalBox_Tools.AdocnParams, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

    End Sub

End Class

''' <summary>
''' This orders tree nodes by the first letter of Name, then by Text.
''' </summary>
Public Class MyTreeViewNodeSorter
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Parameters (TreeNode).
        Dim tx As TreeNode = CType(x, TreeNode)
        Dim ty As TreeNode = CType(y, TreeNode)

        ' A "P" node sorts before a node with another letter. A "T", "F" or "E" node sorts after
        ' one. Nodes with the same letter, an unlisted letter or an empty Name fall through to the
        ' text compare.
        Select Case Left(tx.Name, 1)
            Case "T" ' Tache
                If Left(ty.Name, 1) <> "T" Then Return 1 ' Tache...
            Case "P" ' plan...
                If Left(ty.Name, 1) <> "P" Then Return -1 ' planification
            Case "F" ' Fichier...
                If Left(ty.Name, 1) <> "F" Then Return 1 ' fichiers
            Case "E" ' Export
                If Left(ty.Name, 1) <> "E" Then Return 1 ' export
        End Select
        ' This comparison is culture-sensitive and is applied to the visible Text, not to Name.
        Return String.Compare(tx.Text, ty.Text)
    End Function
End Class
