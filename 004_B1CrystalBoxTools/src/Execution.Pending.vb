' Running tasks, schedules and exports is the next issue. These members are called by the first
' commit's code, so they are declared here for the project to build; this file goes when they are
' written.
Partial Public Class clsTask
    Public Sub Execute()
        Throw New NotImplementedException("clsTask.Execute")
    End Sub
End Class

Partial Public Class clsPlanif
    Private Function ExecuteFiles() As Boolean
        Throw New NotImplementedException("clsPlanif.ExecuteFiles")
    End Function
End Class

Partial Public Class clsExport
    Private Sub ExecuteExport()
        Throw New NotImplementedException("clsExport.ExecuteExport")
    End Sub
End Class
