''' <summary>
''' Choix du système de gestion de l'Ecotaxe d'une base. ReturnValue : le système choisi (None si la fenêtre a été annulée).
''' </summary>
Public Class frmEcotaxePromptManagement
    Inherits Form

    ''' <summary>
    ''' Stays None unless OK is clicked; btnOK_Click sets it through the auto-property's backing
    ''' field _ReturnValue, so Cancel leaves None.
    ''' </summary>
    Public ReadOnly Property ReturnValue As clsEcotaxe.en_EcotaxeManagement = clsEcotaxe.en_EcotaxeManagement.None

    ''' <summary>
    ''' Checked at start, so one option is always selected when OK is clicked.
    ''' </summary>
    Private ReadOnly rbNone As New RadioButton With {.Name = "rbNone", .Text = "Aucune gestion de l'Ecotaxe", .Checked = True, .Location = New Point(24, 40), .Width = 340}
    Private ReadOnly rbDEEE_SORECOP_UDT As New RadioButton With {.Name = "rbDEEE_SORECOP_UDT", .Text = "DEEE / SORECOP (tables utilisateur, ancien système)", .Location = New Point(24, 66), .Width = 340}
    Private ReadOnly rbEcotaxe_UDO As New RadioButton With {.Name = "rbEcotaxe_UDO", .Text = "Règles d'Ecotaxe (objet OPT1_ECOTAXE)", .Location = New Point(24, 92), .Width = 340}
    Private WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(216, 128)}
    Private WithEvents btnAnnuler As New Button With {.Name = "btnAnnuler", .Text = "Annuler", .DialogResult = DialogResult.Cancel, .Location = New Point(297, 128)}

    ''' <summary>
    ''' The base name is only shown in the question's label.
    ''' </summary>
    Public Sub New(ByVal pDBName As String)
        Text = "Gestion de l'Ecotaxe"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(384, 163)
        ' Enter runs btnOK_Click, Escape closes with Cancel.
        AcceptButton = btnOK
        CancelButton = btnAnnuler
        Controls.Add(New Label With {.Location = New Point(12, 9), .Size = New Size(360, 28),
                                     .Text = "Quel système de gestion de l'Ecotaxe la base « " & pDBName & " » utilise-t-elle ?"})
        Controls.AddRange({rbNone, rbDEEE_SORECOP_UDT, rbEcotaxe_UDO, btnOK, btnAnnuler})
    End Sub

    ''' <summary>
    ''' Each checked button maps to its value; the Else branch covers rbNone.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If rbDEEE_SORECOP_UDT.Checked Then
            _ReturnValue = clsEcotaxe.en_EcotaxeManagement.DEEE_SORECOP_UDT
        ElseIf rbEcotaxe_UDO.Checked Then
            _ReturnValue = clsEcotaxe.en_EcotaxeManagement.Ecotaxe_UDO
        Else
            _ReturnValue = clsEcotaxe.en_EcotaxeManagement.None
        End If
        ' Closes the modal dialog with OK, which tells the caller ReturnValue was chosen.
        DialogResult = DialogResult.OK
    End Sub
End Class
