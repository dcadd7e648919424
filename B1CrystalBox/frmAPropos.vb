''' <summary>
''' About dialog that fills its caption and labels from the assembly information on load, closes on
''' OK, and opens a web page when the company label is clicked.
''' </summary>
Public NotInheritable Class frmAPropos

    Private Sub frmAPropos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Définir le titre de la boîte de dialogue
        Dim ApplicationTitle As String
        ' An empty title falls back to the assembly name with any text after its last dot removed,
        ' so an assembly named My.Tool gives the caption À propos de My.
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("À propos de {0}", ApplicationTitle)
        ' Initialiser tout le texte affiché dans la boîte de dialogue À propos de
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        ' The description is followed by a blank line and then the runtime version that the helper
        ' returns for this application name.
        Me.TextBoxDescription.Text = My.Application.Info.Description & vbCrLf & vbCrLf _
                                    & "RunTime CrystalReports installé : Version " & ValreRio.Tools.RuntimeCrystalReportVersion("B1-CrystalBox")
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub LabelCompanyName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelCompanyName.Click
        ' Opening an address this way hands it to the system's default handler, normally the web
        ' browser.
        System.Diagnostics.Process.Start("http://www.zalteren.fr")
    End Sub
End Class
