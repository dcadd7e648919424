Imports En_LogDetail = IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail

Partial Public Class clsPlanif

    ''' <summary>
    ''' Runs every report file of the schedule's task (clsFileRPT.Execute runs its exports that are in
    ''' no sequence). True when a file ran.
    ''' </summary>
    Private Function ExecuteFiles() As Boolean
        Dim Methode As String = "ExecuteFiles(" & Me.Code & ") "
        Dim Rs As New ADODB.Recordset
        Try
            ExecuteFiles = False
            Rs.Open(B1CrystalBox_Tools.NewCommand(cnADO, "SELECT ""Code"" FROM ""CRFiles"" WHERE ""TaskCode"" = ? ORDER BY ""Code""", Me.TaskCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            While Not Rs.EOF
                AddLog(Methode, "Exécution du fichier n°" & Rs.Fields("Code").Value.ToString, En_LogDetail.Detail)
                Dim oFile As New clsFileRPT(Rs.Fields("Code").Value.ToString, Me.cnADO, Me.ExecutionMode)
                oFile.Load()
                oFile.Execute()
                ExecuteFiles = True
                Rs.MoveNext()
            End While
            Rs.Close()
        Catch ex As Exception
            Throw New Exception("ExecuteFiles : " & ex.Message)
        End Try
    End Function

End Class
