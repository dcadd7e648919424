' Loads, resets and edits the export settings on the scheduling form. Choosing a tree node runs
' selectedExport. With no selection it blanks every export field. For a third-level node it reads
' the export row joined to its file and task, then fills, in order, the RPT parameter grid, the
' SAP user grid, the external e-mails and the attachments. Checkbox handlers switch between a
' manual grid and a free-text SQL box for parameters and e-mails, and the print checkbox enables
' or clears the printer fields. The SAP user list is queried through ConnectSBO on the database
' named in cbDatabase, so that combo must be filled before initListUsersSAP runs.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Imports B1_CrystalBox_Tools.B1CrystalBox_Tools
Imports ADODB
Imports System.Data.SqlClient
Imports IXVINOR_ClassLib.ADOTools
Imports LorriNo.sboTools

Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Node names are a letter prefix plus a numeric code: T for the task at level 0, F for the
    ''' file at level 1 and E for the export at level 2. Each loading stage wraps its failure in a
    ''' stage-specific French message, and the outer Catch shows that message once. Selecting a
    ''' level 0 or level 1 node leaves every field untouched.
    ''' </summary>
    Private Sub selectedExport()
        ' One waiter is reused for every stage: each stage shows it with its own message and
        ' closes it on success, and the outer Catch closes it when a stage throws.
        Dim myWaiter As New IXVINOR_Waiter.clsWaiter

        Dim rsAuto As DataRow
        Dim tabAuto As DataTable

        Try
            ' With nothing selected, every control returns to its blank default, with the
            ' connection type set to the first list entry and the output format set to PDF.
            If tvTache.SelectedNode Is Nothing Then

                tbExportName.Text = ""
                cbDatabase.Text = ""
                cbCnxType.Text = cbCnxType.Items(0)
                cbIfRow.Checked = False
                initParams()
                cbParamSQL.Checked = False
                tbParamsSQL.Text = ""
                ' The SAP user grid is only cleared here, not reloaded, so no SAP connection is
                ' attempted when nothing is selected.
                dgvUsersSAP.Rows.Clear()
                initExternalEmails()
                cbEmailSQL.Checked = False
                tbEmailsSQL.Text = ""
                tbMailExp.Text = ""
                tbMailSubject.Text = ""
                tbMailBody.Text = ""
                cbForceBodyHTML.Checked = False
                cbBodyEncodingHTML.Checked = False
                rbPDF.Checked = True
                tbFicPath.Text = ""
                tbFicName.Text = ""
                mtbRefreshHTML.Text = ""
                tbHTML_URL.Text = ""
                cbPrint.Checked = False
                cbPrinter.Text = ""
                mtbNbPrint.Text = ""
                initLVAttachments()
                cbAttachmentsSQL.Checked = False
                tbAttachmentsSQL.Text = ""
                cbScriptOnSuccess.Checked = False
                tbScriptOnSuccess.Text = ""
                cbScriptOnError.Checked = False
                tbScriptOnError.Text = ""

            ElseIf tvTache.SelectedNode.Level = 2 Then

                ' DoEvents lets the waiter paint before the blocking queries start.
                myWaiter.Show("Chargement des paramètres...", "CC")
                Application.DoEvents()

                Dim strSQL As String = ""
                Dim tabAutoPL As New DataTable
                ' Replace removes every "E" in the name, so "E12" gives "12". The later CInt calls
                ' throw if anything non-numeric remains.
                Dim strCodeExport As String = tvTache.SelectedNode.Name.Replace("E", "")

                Dim strCmdParam As String = ""
                Dim strCmdEmails As String = ""
                Dim strCmdAttachments As String = ""
                Try
                    Dim chrono As New IXVINOR_ClassLib.clsChrono(True, True)
                    'Récupération des paramètres d'Export
                    strSQL = "SELECT f.""TaskCode"", e.* FROM ""CRFiles"" f INNER JOIN ""CRExports"" e ON e.""CRFileCode"" = f.""Code"" AND f.""Code"" = " & CInt(tvTache.SelectedNode.Parent.Name.Replace("F", "")) & " AND e.""Code"" = " & CInt(strCodeExport) & " AND f.""TaskCode"" = " & CInt(tvTache.SelectedNode.Parent.Parent.Name.Replace("T", ""))
                    ' The join requires the export code, its parent file code and its grandparent
                    ' task code to match, each taken from the node names and passed through CInt.
                    tabAutoPL = QueryToDataTable(strSQL, AdocnParams, "ExportFile")


                    ' Rows(0) throws when the join returns no row, and that error surfaces as the
                    ' parameter-loading failure.
                    rsAuto = tabAutoPL.Rows(0)

                    tbExportName.Text = rsAuto.Item("Name")

                    ' CBool throws on a null IfRow, so the column must hold a value.
                    If Not CBool(rsAuto.Item("IfRow")) Then
                        cbIfRow.Checked = False
                    Else
                        cbIfRow.Checked = True
                    End If

                    cbDatabase.Text = rsAuto.Item("DB")
                    ' CnxType is stored 1-based: a stored 1 selects Items(0), and 0 or a value
                    ' above the list size throws.
                    cbCnxType.Text = cbCnxType.Items(rsAuto.Item("CnxType") - 1)
                    strCmdParam = rsAuto.Item("ParamsSQL").ToString
                    strCmdEmails = rsAuto.Item("EmailsSQL").ToString
                    tbMailExp.Text = rsAuto.Item("EmailExpediteur").ToString
                    tbMailSubject.Text = rsAuto.Item("MailSubject").ToString
                    ' Line endings are normalised by first turning CRLF into CR, then every CR
                    ' into CRLF. For example, "a CRLF b CR c" becomes "a CR b CR c" and then "a
                    ' CRLF b CRLF c", so both stored styles display the same way.
                    tbMailBody.Text = rsAuto.Item("MailBody").ToString.Replace(vbCrLf, vbCr).Replace(vbCr, vbCrLf)
                    ' Option Strict Off converts the text "True" or "False" to Boolean here. A
                    ' null column gives "", which fails that conversion and aborts the load.
                    cbForceBodyHTML.Checked = rsAuto.Item("MailBodyForceHTML").ToString
                    cbBodyEncodingHTML.Checked = rsAuto.Item("MailBodyEncodingHTML").ToString

                    ' A FileType that matches none of the five formats leaves the radio buttons as
                    ' they were.
                    Select Case rsAuto.Item("FileType")
                        Case B1_CrystalBox_Tools.clsExport.enExportFormat.PDF
                            rbPDF.Checked = True
                        Case B1_CrystalBox_Tools.clsExport.enExportFormat.Word
                            rbWord.Checked = True
                        Case B1_CrystalBox_Tools.clsExport.enExportFormat.Excel
                            rbExcel.Checked = True
                        Case B1_CrystalBox_Tools.clsExport.enExportFormat.RTF
                            rbRTF.Checked = True
                        Case B1_CrystalBox_Tools.clsExport.enExportFormat.HTML
                            rbHTML.Checked = True
                    End Select

                    tbFicPath.Text = rsAuto.Item("PathSave").ToString
                    tbFicName.Text = rsAuto.Item("NameSave").ToString

                    mtbRefreshHTML.Text = rsAuto.Item("RefreshHTML").ToString
                    tbHTML_URL.Text = rsAuto.Item("RefreshHTML_URL").ToString

                    ' Printing counts as on exactly when a printer name is stored. When the
                    ' checkbox changes, cbPrint_CheckedChanged enables or clears the printer
                    ' fields before they are filled.
                    cbPrint.Checked = Not (rsAuto.Item("PrinterName").ToString = "")
                    If cbPrint.Checked Then
                        cbPrinter.Text = rsAuto.Item("PrinterName").ToString
                        mtbNbPrint.Text = rsAuto.Item("NumOfPrint").ToString
                    End If

                    strCmdAttachments = rsAuto.Item("AttachmentsSQL").ToString

                    ' Each script checkbox is ticked only when its stored script text is
                    ' non-empty.
                    Dim tmpString As String = rsAuto.Item("AfterScriptOnSuccess").ToString
                    cbScriptOnSuccess.Checked = Not (tmpString = "")
                    tbScriptOnSuccess.Text = tmpString

                    tmpString = rsAuto.Item("AfterScriptOnError").ToString
                    cbScriptOnError.Checked = Not (tmpString = "")
                    tbScriptOnError.Text = tmpString

                    ' initParams blanks the values of the current parameter grid before
                    ' LoadRPTParams rebuilds it for this export.
                    initParams()

                    myWaiter.Close()
                Catch ex As Exception
                    Throw New Exception("Erreur lors du chargement des paramètres : " & ex.Message, ex)
                End Try

                myWaiter.Show("Chargement des paramètres du RPT...", "CC")
                Application.DoEvents()
                Try
                    ' The next stage matches column 0 of the grid built here against stored
                    ' parameter names and writes the value into column 1.
                    LoadRPTParams(strCodeExport, dgvParams, tvTache, AdocnParams, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
                    myWaiter.Close()
                Catch ex As Exception
                    Throw New Exception("Erreur lors du chargement des paramètres RPT : " & ex.Message, ex)
                End Try

                myWaiter.Show("Alimentation des paramètres du RPT...", "CC")
                Application.DoEvents()
                Try
                    ' A stored parameter SQL command takes precedence: the grid is not filled, and
                    ' checking cbParamSQL makes its handler disable the grid.
                    If strCmdParam <> "" Then

                        cbParamSQL.Checked = True
                        tbParamsSQL.Text = strCmdParam
                    Else

                        cbParamSQL.Checked = False
                        strSQL = "SELECT p.* FROM ""CRParams"" p INNER JOIN ""CRExports"" e ON e.""Code"" = p.""CRExportCode"" AND e.""Code"" = " & CInt(strCodeExport)
                        tabAuto = QueryToDataTable(strSQL, AdocnParams, "ExportRPT")

                        ' For each stored parameter, only the first grid row with the same name
                        ' receives the value. GoTo suiteP leaves the inner loop early, and stored
                        ' parameters with no matching row are ignored.
                        For Each rsAuto In tabAuto.Rows
                            For Each dgNewRow As DataGridViewRow In dgvParams.Rows
                                If dgNewRow.Cells(0).Value = rsAuto.Item("Params").ToString Then
                                    dgNewRow.Cells(1).Value = rsAuto.Item("ParamsValues").ToString
                                    GoTo suiteP
                                End If
                            Next
suiteP:
                        Next
                    End If
                    myWaiter.Close()
                Catch ex As Exception
                    Throw New Exception("Erreur lors du l'alimentation des paramètres RPT : " & ex.Message, ex)
                End Try

                Try
                    ' initListUsersSAP shows its own errors in a message box and returns without
                    ' throwing, so loading continues with whatever rows it managed to add.
                    initListUsersSAP()
                Catch ex As Exception
                    Throw New Exception("Erreur lors de la récupération des utilisateurs SAP : " & ex.Message, ex)
                End Try

                Try
                    ' Only CRUsers rows with a non-null UserSAP are read, since the match below is
                    ' by SAP user code.
                    strSQL = "SELECT u.* FROM ""CRUsers"" u INNER JOIN ""CRExports"" e ON e.""Code"" = u.""CRExportCode"" AND e.""Code"" = " & CInt(strCodeExport) & " AND u.""UserSAP"" IS NOT NULL"
                    tabAuto = QueryToDataTable(strSQL, AdocnParams, "ExportUsers")

                    ' Grid columns follow the row layout built in initListUsersSAP: 0 is the user
                    ' code, 2 the SAP notification, and 3 to 5 the e-mail, CC and CCi flags.
                    ' Stored users with no row in OUSR are skipped.
                    For Each rsAuto In tabAuto.Rows
                        For Each row As DataGridViewRow In dgvUsersSAP.Rows

                            If row.Cells(0).Value = rsAuto.Item("UserSAP").ToString Then
                                row.Cells(2).Value = CBool(rsAuto.Item("NotifSAP"))
                                row.Cells(3).Value = CBool(rsAuto.Item("NotifE_Mail"))
                                row.Cells(4).Value = CBool(rsAuto.Item("NotifE_MailCC"))
                                row.Cells(5).Value = CBool(rsAuto.Item("NotifE_MailCCi"))
                                GoTo suiteU
                            End If

                        Next
suiteU:
                    Next
                Catch ex As Exception
                    Throw New Exception("Erreur lors de l'alimentation des utilisateurs SAP : " & ex.Message, ex)
                End Try

                ' External addresses are always loaded into dgvemail, even when an e-mail SQL
                ' command exists. That command only decides below whether the grid is disabled.
                Try
                    'emails externes
                    LoadExternalEmail(strCodeExport, dgvemail, AdocnParams, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
                Catch ex As Exception
                    Throw New Exception("Erreur lors du chargement des emails externes : " & ex.Message, ex)
                End Try


                ' Checking cbEmailSQL makes its handler disable the e-mail grid and enable the SQL
                ' box; unchecking it also empties that box.
                If strCmdEmails <> "" Then

                    cbEmailSQL.Checked = True
                    tbEmailsSQL.Text = strCmdEmails
                Else

                    cbEmailSQL.Checked = False
                    tbEmailsSQL.Text = ""
                End If

                Try
                    ' Attachments follow the same rule as parameters: stored SQL text replaces the
                    ' list. Otherwise the list is cleared and rebuilt with one entry per FilePath
                    ' in CRAttachments.
                    If strCmdAttachments <> "" Then

                        cbAttachmentsSQL.Checked = True
                        tbAttachmentsSQL.Text = strCmdAttachments
                    Else

                        cbAttachmentsSQL.Checked = False
                        'Pièce jointe
                        initLVAttachments()

                        strSQL = "SELECT ""a"".* FROM ""CRAttachments"" ""a"" " & _
                                "INNER JOIN ""CRExports"" ""e"" ON ""e"".""Code"" = ""a"".""CRExportCode"" " & _
                                "AND ""e"".""Code"" = " & CInt(strCodeExport)
                        tabAuto = QueryToDataTable(strSQL, AdocnParams, "CRAttachments")

                        For Each rsAuto In tabAuto.Rows

                            Dim strAttPath As String = rsAuto.Item("FilePath").ToString
                            AddAttachmentToListView(lvExpAttachment, strAttPath, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
                        Next
                    End If
                Catch ex As Exception
                    Throw New Exception("Erreur lors du chargement des pièces jointes : " & ex.Message, ex)
                End Try

            End If

        Catch ex As Exception
            myWaiter.Close()
            ' The message holds the stage text with the original error text appended, plus the
            ' stack trace, to help locate which query or control failed.
            MsgBox("selectedExport : " & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Only column 1, the value column, is blanked, so the parameter names stay in place. cbIfRow
    ''' is saved, forced to True during the clear and then restored.
    ''' </summary>
    Private Sub initParams()

        Dim ifAutoExp As Boolean

        Try
            'ajout du paramètre
            ifAutoExp = cbIfRow.Checked
            cbIfRow.Checked = True

            For Each dgvNewRow As DataGridViewRow In dgvParams.Rows

                dgvNewRow.Cells(1).Value = ""
            Next

            cbIfRow.Checked = ifAutoExp

        Catch ex As Exception
            MsgBox("InitParamsRPT : " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Wraps initListUsersSAP so that initExport can call it with its own message-box label.
    ''' </summary>
    Private Sub initUsersSAP()

        Try

            initListUsersSAP()

        Catch ex As Exception
            MsgBox("InitUsersSAP : " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub initExternalEmails()

    End Sub


    ''' <summary>
    ''' The SAP user grid is emptied first and stays empty when no database is chosen. All errors
    ''' end in a message box here instead of propagating to the caller.
    ''' </summary>
    Private Sub initListUsersSAP()

        Try

            dgvUsersSAP.Rows.Clear()

            Try
                If cbDatabase.Text <> "" Then

                    ConnectSBO(cbDatabase.Text)
                Else
                    Exit Sub
                End If
            Catch ex As Exception
                Throw ex
            End Try

            Try

                ' The recordset comes from oComp, which the code uses only after ConnectSBO has
                ' been called for the selected database.
                Dim oRs As SAPbobsCOM.Recordset = oComp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                Try

                    ' The constant 0 columns give every new row unticked e-mail flags, and the SAP
                    ' notification flag is supplied as False in the Rows.Add call.
                    oRs.DoQuery("SELECT ""USER_CODE"", ""E_Mail"", 0 AS ""NotifE_Mail"", 0 AS ""NotifE_MailCC"", 0 AS""NotifE_MailCCi"" FROM OUSR ")

                    While Not oRs.EoF

                        dgvUsersSAP.Rows.Add(New Object() {oRs.Fields.Item("USER_CODE").Value, oRs.Fields.Item("E_Mail").Value, False, oRs.Fields.Item("NotifE_Mail").Value, oRs.Fields.Item("NotifE_MailCC").Value, oRs.Fields.Item("NotifE_MailCCi").Value})
                        oRs.MoveNext()
                    End While
                    ' The COM recordset is released explicitly on both the success path and the
                    ' failure path, so its reference is not held until garbage collection.
                    If Runtime.InteropServices.Marshal.IsComObject(oRs) Then Runtime.InteropServices.Marshal.ReleaseComObject(oRs)
                Catch ex As Exception
                    If Runtime.InteropServices.Marshal.IsComObject(oRs) Then Runtime.InteropServices.Marshal.ReleaseComObject(oRs)
                    Throw ex
                End Try
            Catch ex As Exception
                Throw ex
            End Try

        Catch ex As Exception
            MsgBox("initListUsersSAP : " & ex.Message)
        End Try
    End Sub
    Private Sub initLVAttachments()

        Try
            lvExpAttachment.Items.Clear()

        Catch ex As Exception
            MsgBox("initAttachmentsList : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Browsing starts at the current save path, or at the application startup folder when none is
    ''' set. The text box changes only on OK with a non-empty selection.
    ''' </summary>
    Private Sub bParFic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bParFic.Click

        FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop
        If tbFicPath.Text <> "" Then

            FolderBrowserDialog1.SelectedPath = tbFicPath.Text
        Else

            FolderBrowserDialog1.SelectedPath = Application.StartupPath
        End If
        FolderBrowserDialog1.Description = "Sélectionnez un dossier pour la sauvegarde de l'export..."

        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If FolderBrowserDialog1.SelectedPath = "" Then Exit Sub
            tbFicPath.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Unticking clears the printer name, so an export saved without printing has an empty
    ''' PrinterName, which is what selectedExport reads as printing off.
    ''' </summary>
    Private Sub cbPrint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPrint.CheckedChanged
        If cbPrint.Checked Then
            cbPrinter.Enabled = True
            mtbNbPrint.Enabled = True
        Else
            cbPrinter.Text = ""
            cbPrinter.Enabled = False
            mtbNbPrint.Text = ""
            mtbNbPrint.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' For CodeTache "3" and CodeFile "7" this returns the last child of
    ''' tvTache.Nodes("T3").Nodes("F7"). A missing key gives Nothing, and a file node with no
    ''' exports gives index -1. Both errors are caught and return Nothing after a message.
    ''' </summary>
    Private Function getLastExportNode(ByVal CodeTache As String, ByVal CodeFile As String) As TreeNode

        Try
            Dim strCodeTache As String = "T" & CodeTache
            Dim strCodeFichier As String = "F" & CodeFile
            Return tvTache.Nodes(strCodeTache).Nodes(strCodeFichier).Nodes(tvTache.Nodes(strCodeTache).Nodes(strCodeFichier).Nodes.Count - 1)
        Catch ex As Exception
            MsgBox("getLastExportNode : " & ex.Message, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unticked, the parameter grid is editable with a white value column, and the SQL box is
    ''' disabled and emptied. Ticked, the grid is disabled, its value column takes the name column's
    ''' colour and its selection is cleared.
    ''' </summary>
    Private Sub cbParamSQL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbParamSQL.CheckedChanged
        Try
            If cbParamSQL.Checked = False Then

                dgvParams.Enabled = True

                dgvParams.Columns(1).DefaultCellStyle.BackColor = System.Drawing.Color.White
                tbParamsSQL.Enabled = False
                tbParamsSQL.Text = ""
            Else

                dgvParams.Enabled = False
                dgvParams.Columns(1).DefaultCellStyle.BackColor = dgvParams.Columns(0).DefaultCellStyle.BackColor
                dgvParams.ClearSelection()

                tbParamsSQL.Enabled = True
            End If
        Catch ex As Exception
            MsgBox("cbParamSQL_CheckedChanged : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The same switch as for parameters, but it also enables or disables the manual add button and
    ''' address box. All four grid columns turn white when editable and light grey when locked.
    ''' </summary>
    Private Sub cbEmailSQL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbEmailSQL.CheckedChanged
        Try
            If cbEmailSQL.Checked = False Then

                dgvemail.Enabled = True
                dgvemail.BackColor = System.Drawing.Color.Gray
                dgvemail.Columns(0).DefaultCellStyle.BackColor = System.Drawing.Color.White
                dgvemail.Columns(1).DefaultCellStyle.BackColor = System.Drawing.Color.White
                dgvemail.Columns(2).DefaultCellStyle.BackColor = System.Drawing.Color.White
                dgvemail.Columns(3).DefaultCellStyle.BackColor = System.Drawing.Color.White
                bAddEmail.Enabled = True
                tbEmail.Enabled = True

                tbEmailsSQL.Enabled = False
                tbEmailsSQL.Text = ""
            Else

                dgvemail.Enabled = False
                dgvemail.BackColor = BackColor
                dgvemail.Columns(0).DefaultCellStyle.BackColor = System.Drawing.Color.LightGray
                dgvemail.Columns(1).DefaultCellStyle.BackColor = System.Drawing.Color.LightGray
                dgvemail.Columns(2).DefaultCellStyle.BackColor = System.Drawing.Color.LightGray
                dgvemail.Columns(3).DefaultCellStyle.BackColor = System.Drawing.Color.LightGray
                bAddEmail.Enabled = False
                tbEmail.Enabled = False

                tbEmailsSQL.Enabled = True
            End If
        Catch ex As Exception
            MsgBox("cbEmailSQL_CheckedChanged : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' bEnr_Click runs first with placeholder arguments. A new export needs a selected file node
    ''' (level 1) whose ImageIndex is not 1, or an export node (level 2). Every failure, whatever
    ''' its cause, shows the same message that an export needs a file.
    ''' </summary>
    Private Sub bNewExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bNewExport.Click

        Try

            bEnr_Click(New Object, Nothing)
            If tvTache.SelectedNode Is Nothing Then Throw New Exception
            Select Case tvTache.SelectedNode.Level
                Case 1
                    If tvTache.SelectedNode.ImageIndex = 1 Then Throw New Exception
                    gbTache.Visible = False
                    gbPlanif.Visible = False
                    gbFile.Visible = False
                    ' The export group is placed just under the menu strip and made 100 pixels
                    ' shorter than the form.
                    gbExport.Top = MenuStrip1.Height
                    gbExport.Height = Me.Height - 100
                    gbExport.Visible = True
                    initExport()
                    bNewTache.Enabled = True
                    bNewPlanif.Enabled = True
                    bNewFichier.Enabled = True
                    bNewExport.Enabled = True
                    bSup.Enabled = False
                    bDup.Enabled = False
                    bExe.Enabled = False
                Case 2
                    ' From an export node, the selection moves up to its file, so the rest matches
                    ' the level 1 case.
                    tvTache.SelectedNode = tvTache.SelectedNode.Parent
                    gbTache.Visible = False
                    gbPlanif.Visible = False
                    gbFile.Visible = False
                    gbExport.Top = MenuStrip1.Height
                    gbExport.Height = Me.Height - 100
                    gbExport.Visible = True
                    initExport()
                    bNewTache.Enabled = True
                    bNewPlanif.Enabled = True
                    bNewFichier.Enabled = True
                    bNewExport.Enabled = True
                    bSup.Enabled = False
                    bDup.Enabled = False
                    bExe.Enabled = False
                Case Else
                    Throw New Exception
            End Select
            ' The save button gets the add caption while the blank export form is shown.
            bEnr.Text = "<-- Ajouter"
        Catch ex As Exception
            MsgBox("bNewExport_Click : " & vbCrLf & "ERREUR : Vous ne pouvez pas créer d'export sans être sur un fichier!", MsgBoxStyle.Critical)

        End Try
    End Sub
    ''' <summary>
    ''' cbDatabase is not reset, so the SAP user list is reloaded from the database already chosen.
    ''' LoadRPTParams is called with code -1. A new export starts with cbIfRow ticked, unlike the
    ''' blank state in selectedExport.
    ''' </summary>
    Private Sub initExport()

        Try
            tbExportName.Text = ""
            cbIfRow.Checked = True
            cbParamSQL.Checked = False
            tbParamsSQL.Text = ""
            LoadRPTParams(-1, dgvParams, tvTache, AdocnParams, B1_CrystalBox_Tools.B1CrystalBox_Tools.enFormManager.Win)
            initParams()
            initUsersSAP()
            initExternalEmails()
            cbEmailSQL.Checked = False
            tbEmailsSQL.Text = ""
            tbMailExp.Text = ""
            tbMailSubject.Text = ""
            tbMailBody.Text = ""
            cbForceBodyHTML.Checked = False
            cbBodyEncodingHTML.Checked = False
            rbPDF.Checked = True
            tbFicPath.Text = ""
            tbFicName.Text = ""
            mtbRefreshHTML.Text = ""
            tbHTML_URL.Text = ""
            cbPrint.Checked = False
            cbPrinter.Text = ""
            mtbNbPrint.Text = ""
            cbScriptOnSuccess.Checked = False
            tbScriptOnSuccess.Text = ""
            cbScriptOnError.Checked = False
            tbScriptOnError.Text = ""
        Catch ex As Exception
            MsgBox("initExport : " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub
End Class
