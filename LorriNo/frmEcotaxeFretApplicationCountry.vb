''' <summary>
''' Saisie des pays d'application des frais SAP d'Ecotaxe (table utilisateur OPT1_ECOTAXEP : U_FretSAP, U_Pays) :
''' un frais d'Ecotaxe qui a des pays ne s'applique qu'aux documents livrés ou facturés dans l'un d'eux.
''' </summary>
Public Class frmEcotaxeFretApplicationCountry
    Inherits Form

    ''' <summary>
    ''' Shared by the constructor, which reads the table through it, and by btnOK_Click, which
    ''' empties and refills the same table through it.
    ''' </summary>
    Private ReadOnly _ADOcn As ADODB.Connection
    ''' <summary>
    ''' The grid's data source, held in memory: Frais holds the display text "code - name" rather
    ''' than the code, and btnOK_Click parses the code back out of it.
    ''' </summary>
    Private ReadOnly _DT As New DataTable("OPT1_ECOTAXEP")
    Private ReadOnly dgvPays As New DataGridView With {.Name = "dgvPays", .Location = New Point(12, 12), .Size = New Size(460, 260), .AutoGenerateColumns = False,
                                                        .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
    Private WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "Enregistrer", .Location = New Point(316, 284), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Private WithEvents btnAnnuler As New Button With {.Name = "btnAnnuler", .Text = "Annuler", .DialogResult = DialogResult.Cancel, .Location = New Point(397, 284), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Public Sub New(ByRef pADOcn As ADODB.Connection)
        _ADOcn = pADOcn
        Text = "Ecotaxe : pays d'application des frais SAP"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(484, 319)
        CancelButton = btnAnnuler
        Controls.AddRange({dgvPays, btnOK, btnAnnuler})

        ' Un frais s'affiche "code - nom" (la liste des frais d'Ecotaxe, plus ceux déjà saisis).
        Dim lFrets As Dictionary(Of Integer, String) = clsEcotaxe.GetFretsSAPList(_ADOcn)
        ' Bound to the text column Frais, so a cell's value must equal one of the column's Items
        ' strings or the DataGridView raises its DataError event.
        Dim lColFret As New DataGridViewComboBoxColumn With {.HeaderText = "Frais SAP", .DataPropertyName = "Frais", .Width = 260}
        _DT.Columns.Add("Frais", GetType(String))
        _DT.Columns.Add("U_Pays", GetType(String))
        For Each lDR As DataRow In IXVINOR_ClassLib.ADOTools.QueryToDataTable("SELECT ""U_FretSAP"", ""U_Pays"" FROM ""@OPT1_ECOTAXEP"" ORDER BY ""Code""", _ADOcn, "").Rows
            ' A fee code stored in the table but absent from the list gets an empty name, so it
            ' still shows (as "12 - ") and is still offered as an item.
            If Not lFrets.ContainsKey(lDR.Item("U_FretSAP")) Then lFrets.Add(lDR.Item("U_FretSAP"), "")
            ' The text must be built exactly as the items are: code 5 named "Ecotaxe" gives "5 -
            ' Ecotaxe" both here and at the items.
            _DT.Rows.Add(lDR.Item("U_FretSAP") & " - " & lFrets(lDR.Item("U_FretSAP")), lDR.Item("U_Pays"))
        Next
        ' Built after the loop so that it includes the codes added for existing rows.
        lColFret.Items.AddRange(lFrets.Select(Function(f) f.Key & " - " & f.Value).ToArray)
        dgvPays.Columns.Add(lColFret)
        ' Three characters at most, the same size as the country parameter written by btnOK_Click.
        dgvPays.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Pays", .DataPropertyName = "U_Pays", .MaxInputLength = 3, .Width = 120})
        ' Bound after the columns exist; with AutoGenerateColumns off, only these two columns
        ' show.
        dgvPays.DataSource = _DT
    End Sub

    ' Remplace les lignes de la table par celles de la grille (Code et Name : le numéro de la ligne).
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ' Commits the cell still being edited into _DT; without it the last value typed would
            ' not be saved.
            dgvPays.EndEdit()
            ' The table is emptied first and rebuilt only from the rows of _DT, so the numbering
            ' of Code restarts at 1 on each save.
            _ADOcn.Execute("DELETE FROM ""@OPT1_ECOTAXEP""")
            Dim lNum As Integer = 0
            For Each lDR As DataRow In _DT.Rows
                ' The RowState test must come first because reading a deleted row's items throws;
                ' an empty cell gives DBNull, so rows missing a fee or a country are left out.
                If lDR.RowState = DataRowState.Deleted OrElse IsDBNull(lDR.Item("Frais")) OrElse IsDBNull(lDR.Item("U_Pays")) Then Continue For
                ' Counts only the rows kept, so Code and Name run 1..n without gaps even when rows
                ' are skipped.
                lNum += 1
                Dim lCmd As New ADODB.Command
                lCmd.ActiveConnection = _ADOcn
                lCmd.CommandText = "INSERT INTO ""@OPT1_ECOTAXEP"" (""Code"", ""Name"", ""U_FretSAP"", ""U_Pays"") VALUES (?, ?, ?, ?)"
                lCmd.Parameters.Append(lCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 50, lNum.ToString))
                lCmd.Parameters.Append(lCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 50, lNum.ToString))
                ' The code is the text before " - ": "5 - Ecotaxe" gives 5.
                lCmd.Parameters.Append(lCmd.CreateParameter(, ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, CInt(Split(lDR.Item("Frais"), " - ")(0))))
                ' Stored in upper case: "fr" becomes "FR".
                lCmd.Parameters.Append(lCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 3, CStr(lDR.Item("U_Pays")).ToUpper))
                lCmd.Execute()
            Next
            ' Closes the dialog only when every insert succeeded; on an error the message shows
            ' and the form stays open.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MsgBox("Erreur lors de l'enregistrement des pays d'application : " & ex.Message, MsgBoxStyle.Critical, Text)
        End Try
    End Sub
End Class
