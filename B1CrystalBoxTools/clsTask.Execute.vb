Imports IXVINOR_GeneralServiceSettings

Partial Public Class clsTask

    ''' <summary>
    ''' Runs each schedule of the task (Load, then Execute, which runs it only when it is due). Also a
    ''' thread start (executeAll): errors are logged, not raised, and one schedule's error does not
    ''' stop the others.
    ''' </summary>
    Public Sub Execute()
        Dim Methode As String = "ExecuteTask(" & Me.Code & " - " & Me.Name & ") "
        Dim Rs As New ADODB.Recordset
        Try
            Rs.Open(B1CrystalBox_Tools.NewCommand(cnADO, "SELECT ""Code"" FROM ""Planifications"" WHERE ""TaskCode"" = ? ORDER BY ""Code""", Me.Code), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            While Not Rs.EOF
                Dim sPlanifCode As String = Rs.Fields("Code").Value.ToString
                Try
                    AddLog(Methode, "Exécution de la planification n°" & sPlanifCode, clsGeneralSetting.Logger.En_LogDetail.Detail)
                    Dim oPlanif As New clsPlanif(sPlanifCode, cnADO, ExecMode)
                    oPlanif.Load()
                    oPlanif.Execute()
                Catch ex As Exception
                    AddLog(Methode, "Erreur lors de l'exécution de la planification n°" & sPlanifCode & " : " & ex.Message, clsGeneralSetting.Logger.En_LogDetail.Erreur)
                End Try
                Rs.MoveNext()
            End While
            Rs.Close()
        Catch ex As Exception
            AddLog(Methode, "Erreur lors de l'exécution de la tâche n°" & Me.Code & " : " & ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Erreur)
        End Try
    End Sub

End Class
