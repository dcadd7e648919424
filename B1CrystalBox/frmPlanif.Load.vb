Imports LorriNo
Imports LorriNo.LicenseLib
Imports B1_CrystalBox_Tools
Imports B1_CrystalBox_Tools.B1CrystalBox_Tools

Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form

    Private Sub frmPlanif_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        ' This fires only for clicks on the form's own surface. Clicks on child controls raise
        ' their own Click events, so they leave jetonEnCours unchanged.
        jetonEnCours = False
    End Sub


    Private Sub frmPlanif_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    ''' <summary>
    ''' Runs the opening steps in a fixed order: licence check, Init, database connection, export
    ''' alias check, LoadParams, then SaveParamsSMTPRegToBDD. A failed licence check only shows a
    ''' message, and loading goes on.
    ''' </summary>
    Private Sub frmPlanif_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'tester la licence
        If CheckLicense(LicenseLib.en_StorageType.FromRegistry) <> LicenseLib.enLicenseStatut.enValid Then
            MsgBox("Veuillez vérifier votre licence B1-CrystalBox")
        Else
            ' LicForReadingCnx is set only when the licence is valid. Otherwise it keeps whatever
            ' value it already had.
            LicForReadingCnx = Options.Contains("READING_CONN")
        End If
        'initialiser les variables
        Init()
        'connecter le serveur
        Dim cnn As ADODB.Connection = ConnectDBParams()
        If cnn Is Nothing Then
            Me.Close()
            Exit Sub
        End If
        'vérifier les alias
        If CheckAliasExports() Then
            ' The warning appears only when CheckAliasExports returns True. Its text comes from
            ' the shared clsExport.strMessageAliasGlobal rather than from this form.
            MsgBox(clsExport.strMessageAliasGlobal)
        End If
        'charger les paramètres de planification (sereur de fichiers, service ..)
        LoadParams()
        'charger la configuration trouvée dans le fichiers de registres
        SaveParamsSMTPRegToBDD()


    End Sub


End Class
