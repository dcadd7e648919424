''' <summary>
''' Reading of one schedule row and of its export sequence.
''' </summary>
Partial Public Class clsPlanif

    ''' <summary>
    ''' Fills every field from the Planifications row, and Seq (columns Fichier, Export, Delais, as
    ''' Save and Execute read them) from its Sequences rows. NULL columns leave 0, "", False or
    ''' Nothing, so a calendar schedule keeps Hour2 and an interval schedule does not.
    ''' </summary>
    Public Sub Load()
        Dim Rs As New ADODB.Recordset
        Try
            ' An empty Code loads nothing: the fields keep their current values and Seq is not
            ' rebuilt.
            If Me.Code <> "" Then
                Rs.Open(B1CrystalBox_Tools.NewCommand(cnADO, "SELECT * FROM ""Planifications"" WHERE ""Code"" = ?", Me.Code), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' A Code with no row is an error rather than an empty schedule; the recordset is
                ' closed first because the Throw leaves the method.
                If Rs.EOF Then
                    Rs.Close()
                    Throw New Exception("La planification n'existe pas dans la base de données !")
                End If
                ' ToString of a NULL column gives "", so TaskCode, UnitValue1 and Value2 come back
                ' empty instead of failing.
                Me.TaskCode = Rs.Fields("TaskCode").Value.ToString
                Me.ExecMode = CInt(Rs.Fields("ExecMode").Value)
                Me.Value1 = If(IsDBNull(Rs.Fields("Value1").Value), 0, CInt(Rs.Fields("Value1").Value))
                Me.UnitValue1 = Rs.Fields("UnitValue1").Value.ToString
                Me.EachMode = If(IsDBNull(Rs.Fields("EachMode").Value), 0, CInt(Rs.Fields("EachMode").Value))
                Me.Value2 = Rs.Fields("Value2").Value.ToString
                ' AndAlso stops before CBool when the column is NULL, so a NULL day reads as
                ' False.
                Me.Monday = Not IsDBNull(Rs.Fields("Monday").Value) AndAlso CBool(Rs.Fields("Monday").Value)
                Me.Tuesday = Not IsDBNull(Rs.Fields("Tuesday").Value) AndAlso CBool(Rs.Fields("Tuesday").Value)
                Me.Wednesday = Not IsDBNull(Rs.Fields("Wednesday").Value) AndAlso CBool(Rs.Fields("Wednesday").Value)
                Me.Thursday = Not IsDBNull(Rs.Fields("Thursday").Value) AndAlso CBool(Rs.Fields("Thursday").Value)
                Me.Friday = Not IsDBNull(Rs.Fields("Friday").Value) AndAlso CBool(Rs.Fields("Friday").Value)
                Me.Saturday = Not IsDBNull(Rs.Fields("Saturday").Value) AndAlso CBool(Rs.Fields("Saturday").Value)
                Me.Sunday = Not IsDBNull(Rs.Fields("Sunday").Value) AndAlso CBool(Rs.Fields("Sunday").Value)
                ' Nothing gives the Date its default value, which is what a NULL Hour2,
                ' LastExecution or DateRunningExecution leaves.
                Me.Hour2 = If(IsDBNull(Rs.Fields("Hour2").Value), Nothing, CDate(Rs.Fields("Hour2").Value))
                Me.LastExecution = If(IsDBNull(Rs.Fields("LastExecution").Value), Nothing, CDate(Rs.Fields("LastExecution").Value))
                Me.DateRunningExecution = If(IsDBNull(Rs.Fields("DateRunningExecution").Value), Nothing, CDate(Rs.Fields("DateRunningExecution").Value))
                ' Rs is reused for the Sequences query, so it is closed here before being
                ' reopened.
                Rs.Close()

                ' A new table replaces any earlier Seq, so calling Load again does not append the
                ' rows twice; columns added by name only hold text.
                Me.Seq = New DataTable
                Me.Seq.Columns.Add("Fichier")
                Me.Seq.Columns.Add("Export")
                Me.Seq.Columns.Add("Delais")
                ' The inner join drops sequence rows whose export has no CRExports row; the kept
                ' rows follow the order of the Sequences codes.
                Rs.Open(B1CrystalBox_Tools.NewCommand(cnADO, "SELECT e.""CRFileCode"", s.""CRExportCode"", s.""Delays"" FROM ""Sequences"" s INNER JOIN ""CRExports"" e ON e.""Code"" = s.""CRExportCode"" WHERE s.""PlanifCode"" = ? ORDER BY s.""Code""", Me.Code), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                While Not Rs.EOF
                    Me.Seq.Rows.Add(Rs.Fields("CRFileCode").Value.ToString, Rs.Fields("CRExportCode").Value.ToString, Rs.Fields("Delays").Value.ToString)
                    Rs.MoveNext()
                End While
                Rs.Close()
            End If
        Catch ex As Exception
            ' The schedule's code is added to the message so a caller that logs it can tell which
            ' row failed.
            Throw New Exception("LoadPlanification n°" & Me.Code & " : " & ex.Message)
        End Try
    End Sub

End Class
