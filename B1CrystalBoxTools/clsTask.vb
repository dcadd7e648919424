' Stores one task's name and planning timeout in the "Tasks" table through a connection the caller
' supplies. Save inserts a new row when Code is empty and otherwise updates the row with that
' Code. Load fills Name and TimeOut from the row, and Remove deletes it. Code is fixed at
' construction, so after a first Save the object still has an empty Code, and only the returned
' integer identifies the new row. Every failure is rethrown as a plain Exception whose message
' begins with the method's name.
Imports IXVINOR_ClassLib.Objets

Public Class clsTask
    Public ReadOnly Code As String
    Public Name As String
    ''' <summary>
    ''' Matches the COALESCE fallback in Load, so a new task and a stored row with a null timeout
    ''' both give 60.
    ''' </summary>
    Public TimeOut As Integer = 60
    Dim cnADO As ADODB.Connection
    Dim ExecMode As IXVINOR_ClassLib.Objets.enExecMode

    ''' <summary>
    ''' Every query in the class runs on pCn, which is kept here and never opened or closed by this
    ''' class.
    ''' </summary>
    Public Sub New(pCode As String, ByRef pCn As ADODB.Connection, pExecMode As IXVINOR_ClassLib.Objets.enExecMode)
        Me.Code = pCode
        cnADO = pCn
        ExecMode = pExecMode
    End Sub

    ''' <summary>
    ''' Sauvegarde ou créer la tache dans les tables B1CB
    ''' </summary>
    ''' <returns>Code de la tache</returns>
    Public Function Save() As Integer
        Dim Rs As New ADODB.Recordset
        Try
            ' An empty Code means a new task, and its name must not already be in the table.
            If Me.Code = "" Then
                Rs.Open("SELECT * FROM ""Tasks"" WHERE ""Name"" = '" & StrClean(Name, False) & "'", cnADO)
                If Rs.EOF Then
                    Rs.Close()
                    ' An INSERT returns no rows, so Rs stays closed and can be opened again below.
                    Rs.Open("INSERT INTO ""Tasks""(""Name"", ""PlanifTimeOut"") VALUES('" & StrClean(Name, False) & "', " & TimeOut.ToString & ")", cnADO)

                    ' The returned code is the highest Code in the table after the insert; it is
                    ' not read from the inserted row itself.
                    Dim Query As String = "SELECT MAX(""Code"") AS ""MaxCode"" FROM ""Tasks"""
                    Rs.Open(Query, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                    Dim id As Integer = CType(Rs.Fields("MaxCode").Value, Integer)
                    Rs.Close()
                    Return id
                Else
                    Rs.Close()
                    ' Caught at the outer handler, so the caller sees "SaveTask : INSERT : …".
                    Throw New Exception("INSERT : La tâche avec le nom '" & Name & "' existe déjà dans la base de données!")
                End If
            Else
                Try
                    ' CInt throws for a non-numeric Code. An UPDATE that matches no row raises
                    ' nothing, so Save still returns Code.
                    Rs.Open("UPDATE ""Tasks"" SET ""Name"" = '" & StrClean(Name, False) & "', ""PlanifTimeOut"" = " & TimeOut.ToString & " WHERE ""Code"" = " & CInt(Code).ToString, cnADO)
                    Return CType(Code, Integer)
                Catch ex As Exception
                    Throw New Exception("UPDATE Task n°" & Code & " : " & ex.Message)
                End Try

            End If
        Catch ex As Exception
            ' Errors are wrapped twice, for example "SaveTask : UPDATE Task n°5 : <ADO message>".
            Throw New Exception("SaveTask : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Supprimer la tache des tables des paramétres
    ''' </summary>
    Public Sub Remove()
        Dim Rs As New ADODB.Recordset
        Try
            ' Only an empty Code is refused; a Code with no matching row is deleted silently.
            If Me.Code <> "" Then
                Dim Query As String = "DELETE FROM ""Tasks"" WHERE ""Code"" = " & CInt(Me.Code).ToString
                Rs.Open(Query, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Else
                Throw New Exception("Le code de la tâche est vide !")
            End If
        Catch Ex As Exception
            Throw New Exception("RemoveTask : " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Charger les données de la tache depuis les tables des paramétres
    ''' </summary>
    Public Sub Load()
        Dim Rs As New ADODB.Recordset
        Try
            ' With an empty Code, Load does nothing and leaves Name and TimeOut unchanged.
            If Me.Code <> "" Then
                Dim Query As String = "SELECT ""Name"", COALESCE(""PlanifTimeOut"", 60) AS ""PlanifTimeOut"" FROM ""Tasks"" WHERE ""Code"" = " & CInt(Me.Code).ToString
                Rs.Open(Query, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If Rs.EOF = True Then
                    Rs.Close()
                    Throw New Exception("La tâche n'existe pas dans la base de données !")
                Else
                    Me.Name = Rs.Fields("Name").Value.ToString
                    Me.TimeOut = CType(Rs.Fields("PlanifTimeOut").Value, Integer)
                    Rs.Close()
                    Return
                End If
            End If
        Catch Ex As Exception
            ' For example, a missing row gives "LoadTask n°5 : La tâche n'existe pas dans la base
            ' de données !".
            Throw New Exception("LoadTask n°" & Me.Code & " : " & Ex.Message)
        End Try
    End Sub
End Class
