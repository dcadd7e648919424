''' <summary>Guide d'utilisation du viewer en ligne de commande (les options lues par ApplySet, DoPrint et DoExport).</summary>
Public Class frmGuide
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shown exactly as written. Lines end with vbCrLf, the break a multiline TextBox needs.
    ''' Options and their descriptions are lined up with spaces, which only works in the monospaced,
    ''' non-wrapping box built in New. Keep it in step with the options ApplySet, DoPrint and
    ''' DoExport read.
    ''' </summary>
    Private Const Guide As String =
        "UTILISATION EN LIGNE DE COMMANDE" & vbCrLf & vbCrLf &
        "    B1CrystalBox.exe ""chemin\rapport.rpt"" /option:valeur /option:valeur ..." & vbCrLf & vbCrLf &
        "Le fichier du rapport vient en premier (entre guillemets s'il contient des espaces), puis les options." & vbCrLf &
        "Une valeur va jusqu'au ""/"" suivant." & vbCrLf & vbCrLf &
        "CONNEXION (sinon celle des paramètres, si ""Remplacer les informations de connexion"" est coché)" & vbCrLf &
        "    /mode:MSSQL, /mode:B1A ou /mode:B1H  type de connexion (par défaut : ""Mode par défaut"" des paramètres)" & vbCrLf &
        "    /setserver:serveur                   serveur de base de données" & vbCrLf &
        "    /setdb:base                          base de données (schéma de la société sur HANA)" & vbCrLf &
        "    /setlogin:utilisateur                utilisateur de la base" & vbCrLf &
        "    /setpassword:motdepasse              mot de passe de l'utilisateur" & vbCrLf &
        "    /authwin                             authentification Windows" & vbCrLf &
        "Une partie absente (serveur, base, utilisateur, mot de passe) est prise dans les paramètres." & vbCrLf & vbCrLf &
        "PARAMÈTRES DU RAPPORT (une option par paramètre)" & vbCrLf &
        "    /setparm:Nom=valeur   ou   /setparm:Nom:valeur" & vbCrLf &
        "Une valeur entre guillemets peut contenir des ""/"" : /setparm:Date=""31/12/2024""" & vbCrLf &
        "Un paramètre inconnu du rapport arrête le traitement." & vbCrLf & vbCrLf &
        "ACTIONS" & vbCrLf &
        "    (aucune action)        aperçu du rapport à l'écran" & vbCrLf &
        "    /printto:imprimante    impression sur l'imprimante indiquée" & vbCrLf &
        "    /nb:n                  nombre de copies à imprimer" & vbCrLf &
        "    /exportto:""fichier""    export du rapport dans ce fichier" & vbCrLf &
        "    /mailto:adresse        envoi du rapport exporté par email à cette adresse (serveur SMTP," & vbCrLf &
        "                           expéditeur et format par défaut : onglet ""Envoi d'email"" des paramètres)" & vbCrLf &
        "    /ifrow                 rien n'est imprimé, exporté ni envoyé si le rapport n'a aucune ligne" & vbCrLf &
        "    /debug                 affiche chaque paramètre lu (à n'utiliser que devant l'écran)" & vbCrLf & vbCrLf &
        "EXEMPLES" & vbCrLf &
        "    B1CrystalBox.exe ""C:\Rapports\Facture.rpt"" /mode:B1H /setserver:hana:30015 /setdb:SBODEMO" & vbCrLf &
        "        /setlogin:SYSTEM /setpassword:secret /setparm:DocNum=125 /exportto:""C:\Exports\Facture 125.pdf""" & vbCrLf &
        "    B1CrystalBox.exe ""C:\Rapports\Relances.rpt"" /setparm:Client=C001 /ifrow /mailto:compta@societe.com" & vbCrLf &
        "    B1CrystalBox.exe ""C:\Rapports\Etiquettes.rpt"" /setparm:Lot=L12 /printto:\\serveur\Zebra /nb:2"

    ''' <summary>
    ''' The whole window is made here in code: a single read-only text box that fills the client
    ''' area, centred on the screen.
    ''' </summary>
    Public Sub New()
        Me.Text = "Guide d'utilisation"
        Me.ClientSize = New System.Drawing.Size(900, 620)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        ' WordWrap off, with both scroll bars, keeps each guide line on one row, so the aligned
        ' columns and the long example commands scroll sideways instead of breaking. Dock Fill
        ' makes the box follow the window's size.
        Dim tGuide As New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = System.Windows.Forms.ScrollBars.Both,
                        .WordWrap = False, .Dock = System.Windows.Forms.DockStyle.Fill, .Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9.0!),
                        .Text = Guide}
        Me.Controls.Add(tGuide)
        ' The text box is the only control, so it gets the focus when the form appears, which
        ' would leave its whole text selected. Clearing the selection once the form is shown puts
        ' the caret at the start with nothing highlighted.
        AddHandler Shown, Sub() tGuide.Select(0, 0)
    End Sub

End Class
