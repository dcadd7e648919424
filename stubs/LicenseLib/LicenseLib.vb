' Stand-in for the product's licence check LorriNo.LicenseLib. No licence key exists here, so the check
' always refuses: CheckLicense never gives the valid status, Options is empty, and ShowWindowsFrmLicense
' shows the refusal in a small window.

Namespace LorriNo

    Public Class LicenseLib

        Public Enum enLicenseStatut
            enValid = 0
            OK = 0
            enInvalid = 1
        End Enum

        Public Enum en_StorageType
            FromRegistry = 0
            Database = 1
        End Enum

        Public Shared AppName As String = ""

        Public Shared Function CheckLicense(ByVal pStorageType As en_StorageType) As enLicenseStatut
            Return enLicenseStatut.enInvalid
        End Function

        ' The options of the licence: none without a licence.
        Public Shared ReadOnly Property Options As List(Of String)
            Get
                Return New List(Of String)
            End Get
        End Property

        Public Shared Sub ShowWindowsFrmLicense()
            Dim f As New Form With {.Text = "Licence " & AppName, .Width = 420, .Height = 170, .FormBorderStyle = FormBorderStyle.FixedDialog,
                .StartPosition = FormStartPosition.CenterScreen, .MaximizeBox = False, .MinimizeBox = False}
            Dim lb As New Label With {.Text = "Aucune licence valide n'a été trouvée pour " & AppName & "." & vbCrLf & "Statut : licence refusée." & vbCrLf &
                "Contactez votre intégrateur SAP Business One.", .Left = 15, .Top = 15, .Width = 380, .Height = 70}
            Dim bOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 160, .Top = 90, .Width = 90}
            f.Controls.Add(lb)
            f.Controls.Add(bOk)
            f.AcceptButton = bOk
            f.ShowDialog()
            f.Dispose()
        End Sub

    End Class

End Namespace
