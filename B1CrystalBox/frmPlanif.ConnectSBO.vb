Imports B1_CrystalBox_Tools.B1CrystalBox_Tools

Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Connects the form's oComp to the SAP company of the connection pCnxName (cached by name),
    ''' which initListUsersSAP then reads.
    ''' </summary>
    Private Sub ConnectSBO(ByVal pCnxName As String)
        Try
            oComp = ConnectSBOWithCnxName(pCnxName, AdocnParams)
        Catch ex As Exception
            Throw New Exception("ConnectSBO : " & ex.Message)
        End Try
    End Sub

End Class
