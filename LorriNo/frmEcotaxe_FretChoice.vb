''' <summary>
''' Choix du frais SAP (OEXD) auquel rattacher les règles standard DEEE ou SORECOP chargées à l'installation.
''' ExpnsCode : le frais choisi (0 : aucun, la fenêtre a été annulée).
''' </summary>
Public Class frmEcotaxe_FretChoice
    Inherits Form

    ''' <summary>
    ''' Stays 0 unless OK is clicked with a fee selected; set through the backing field _ExpnsCode.
    ''' </summary>
    Public ReadOnly Property ExpnsCode As Integer

    Private WithEvents cbFret As New ComboBox With {.Name = "cbFret", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 64), .Width = 360}
    Private WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(216, 100)}
    Private WithEvents btnAnnuler As New Button With {.Name = "btnAnnuler", .Text = "Annuler", .DialogResult = DialogResult.Cancel, .Location = New Point(297, 100)}

    Public Sub New(ByVal pType As String)
        Text = "Ecotaxe " & pType & " : frais SAP"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(384, 135)
        AcceptButton = btnOK
        CancelButton = btnAnnuler
        Controls.Add(New Label With {.Location = New Point(12, 9), .Size = New Size(360, 50),
                                     .Text = "Aucune règle " & pType & " n'existe dans la base. Choisissez le frais SAP des règles " & pType & " standard à charger (Annuler : aucune règle chargée)."})
        Controls.AddRange({cbFret, btnOK, btnAnnuler})

        ' The list holds key/value pairs: the fee's name is shown, and its code comes back as
        ' SelectedValue.
        cbFret.DisplayMember = "Value"
        cbFret.ValueMember = "Key"
        cbFret.DataSource = clsEcotaxe.GetFretsSAPList(SBOTools.ADO.ADOcnSBO).ToList
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' An empty fee list leaves no selection, so the warning shows and the dialog stays open.
        If cbFret.SelectedValue Is Nothing Then
            MsgBox("Veuillez choisir un frais SAP.", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        ' SelectedValue is the pair's Key, the fee code.
        _ExpnsCode = CInt(cbFret.SelectedValue)
        DialogResult = DialogResult.OK
    End Sub
End Class
