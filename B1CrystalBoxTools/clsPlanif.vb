' Stores, updates, deletes and runs a schedule that triggers one or more exports, kept in the
' Planifications table with its export order in the Sequences table. Callers construct it with a
' schedule code (empty for a new one), an ADODB connection and an execution mode, fill the public
' fields, then call Save, which inserts or updates depending on whether the code is empty. Execute
' marks the row as running and maps the fields onto an ExecutionProperties object. When that
' object reports it is executable, Execute runs each export of Seq in order (or ExecuteFiles),
' then records LastExecution and clears the running flag. All SQL is built as text and sent
' through the shared connection.
Imports IXVINOR_ClassLib.Objets
Imports En_LogDetail = IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail

Public Class clsPlanif
    ''' <summary>
    ''' Primary key of the Planifications row, set only by the constructor. An empty value means the
    ''' schedule is not stored yet: it selects insert over update in Save and blocks Remove and
    ''' Execute.
    ''' </summary>
    Private Code As String

    Public TaskCode As String
    ''' <summary>
    ''' 1 means a regular interval described by Value1 and UnitValue1. Execute treats any other
    ''' value as a calendar schedule using EachMode, Value2, the day flags and Hour2, though
    ''' InsertionPlannif only writes rows for 1 and 2.
    ''' </summary>
    Public ExecMode As Integer
    ''' <summary>
    ''' Interval length for ExecMode 1; InsertionPlannif requires it to be zero or more.
    ''' </summary>
    Public Value1 As Integer
    ''' <summary>
    ''' Unit of Value1 as read by Execute: "Minutes", "Heures", and any other text counts as days.
    ''' </summary>
    Public UnitValue1 As String
    Public EachMode As enPlanifEachMode
    ''' <summary>
    ''' Used only by OneShot, where CDate parses it into the run day, and by Month, where CInt
    ''' parses it as the day of the month; stored with single quotes doubled.
    ''' </summary>
    Public Value2 As String
    ''' <summary>
    ''' Weekday flags are written as 1 or 0 only in Week mode and as NULL otherwise.
    ''' </summary>
    Public Monday As Boolean
    Public Tuesday As Boolean
    Public Wednesday As Boolean
    Public Thursday As Boolean
    Public Friday As Boolean
    Public Saturday As Boolean
    Public Sunday As Boolean
    ''' <summary>
    ''' Time of day of a calendar run, stored as HH:mm text (e.g. 14:30); its date part is not
    ''' written.
    ''' </summary>
    Public Hour2 As Date
    ''' <summary>
    ''' Copied into ExecutionProperties before the executability check.
    ''' </summary>
    Public LastExecution As Date
    ''' <summary>
    ''' Set to local time at the start of Execute, while the database row receives its own
    ''' current_timestamp.
    ''' </summary>
    Public DateRunningExecution As Date

    ''' <summary>
    ''' Export sequence. Each row needs an "Export" code and a "Delais" value in seconds, and the
    ''' table is used only when it has rows and more than two columns.
    ''' </summary>
    Public Seq As DataTable

    ''' <summary>
    ''' Stored as its integer value in the EachMode column, and mapped in Execute onto the matching
    ''' ExecutionProperties planif type.
    ''' </summary>
    Public Enum enPlanifEachMode As Integer
        OneShot = 0
        Day = 1
        Week = 2
        Month = 3
    End Enum

    ''' <summary>
    ''' Connection shared with every clsExport created in Execute; this class never opens or closes
    ''' it.
    ''' </summary>
    Private cnADO As ADODB.Connection

    ''' <summary>
    ''' Passed on to each export. In Auto mode an export failure stops the sequence and propagates;
    ''' in other modes it is only logged.
    ''' </summary>
    Private ExecutionMode As enExecMode

    ''' <summary>
    ''' Only stores its arguments; no database access happens until Save, Remove or Execute.
    ''' </summary>
    Public Sub New(ByVal pCode As String, ByRef pCn As ADODB.Connection, ByVal pExecutionMode As enExecMode)
        Me.Code = pCode
        Me.cnADO = pCn
        Me.ExecutionMode = pExecutionMode
    End Sub

    ''' <summary>
    ''' Renders a value as an unquoted SQL number in invariant culture, so a code "42" gives 42 and
    ''' a decimal 2.5 gives 2.5 whatever the machine's locale. Non-numeric or empty input makes CDec
    ''' throw, and the error surfaces through the caller's wrapped message.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal pValue As Object) As String
        Return CDec(pValue).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Chooses insert or update from Code and returns the schedule code. Errors are rewrapped, so a
    ''' failing insert reads "SavePlanification : insertionPlannif : ...".
    ''' </summary>
    Public Function Save() As Integer
        Try
            If Me.Code = "" Then
                Return InsertionPlannif()
            Else
                Return MajPlannif()
            End If
        Catch ex As Exception
            Throw New Exception("SavePlanification : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts the Planifications row, reads back its code, then writes the Sequences rows. Nothing
    ''' is written unless ExecMode is 1 with Value1 of at least 0, or ExecMode is 2 with Hour2 set;
    ''' otherwise the function reaches its end without a Return and yields 0.
    ''' </summary>
    Private Function InsertionPlannif() As Integer
        Try

            Dim rs As New ADODB.Recordset

            If (Me.ExecMode = 1 And Value1 > -1) Or (Me.ExecMode = 2 And Me.Hour2 <> Nothing) Then

                Dim Sql As String

                ' Fourteen columns. The four common values are followed either by ten NULLs in
                ' interval mode, or by EachMode, eight mode-specific values and Hour2, so every
                ' branch must keep the same count.
                Sql = "INSERT INTO ""Planifications""(""TaskCode"", ""ExecMode"", ""Value1"", ""UnitValue1"", ""EachMode"", ""Value2"", ""Monday"", ""Tuesday"", ""Wednesday"", ""Thursday"", ""Friday"", ""Saturday"", ""Sunday"", ""Hour2"") "
                Sql = Sql & "VALUES(" & SqlNumber(Me.TaskCode) & ", '"
                Sql = Sql & Me.ExecMode.ToString & "', "
                Sql = Sql & IIf(Me.ExecMode = 1, Me.Value1.ToString, "NULL") & ", "
                Sql = Sql & IIf(Me.ExecMode = 1, "'" & StrClean(Me.UnitValue1, False) & "'", "NULL") & ", "

                If Me.ExecMode = 1 Then
                    Sql = Sql & "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL)"
                Else
                    Sql = Sql & "'" & CInt(Me.EachMode).ToString & "', "
                    ' Each case emits exactly eight values, Value2 then the seven weekday flags,
                    ' with NULL where a value is unused.
                    Select Case Me.EachMode
                        Case enPlanifEachMode.OneShot
                            Sql = Sql & "'" & Replace(Me.Value2, "'", "''") & "', NULL, NULL, NULL, NULL, NULL, NULL, NULL, "
                        Case enPlanifEachMode.Day
                            Sql = Sql & "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, "
                        Case enPlanifEachMode.Week
                            Sql = Sql & "NULL, " & IIf(Me.Monday, "1", "0") & ", "
                            Sql = Sql & IIf(Me.Tuesday, "1", "0") & ", "
                            Sql = Sql & IIf(Me.Wednesday, "1", "0") & ", "
                            Sql = Sql & IIf(Me.Thursday, "1", "0") & ", "
                            Sql = Sql & IIf(Me.Friday, "1", "0") & ", "
                            Sql = Sql & IIf(Me.Saturday, "1", "0") & ", "
                            Sql = Sql & IIf(Me.Sunday, "1", "0") & ", "
                        Case enPlanifEachMode.Month
                            Sql = Sql & "'" & Replace(Me.Value2, "'", "''") & "', NULL, NULL, NULL, NULL, NULL, NULL, NULL, "
                    End Select
                    'NULL, NULL, NULL ne sont plus utilisé car il y a une table qui a été crée a ce use
                    Sql = Sql & "'" & Me.Hour2.ToString("HH:mm") & "')"


                End If

                rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                'récupération du code planif
                Sql = "SELECT MAX(""Code"") AS ""MaxCode"" FROM ""Planifications"" WHERE ""TaskCode"" = " & SqlNumber(Me.TaskCode)

                ' Takes the highest Code for this TaskCode as the new row's code, relying on the
                ' row just inserted having the largest one.
                rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                Dim iNewCode As Integer
                iNewCode = rs.Fields("MaxCode").Value

                ' Closed before the Recordset is reused for the sequence inserts.
                rs.Close()
                'Gestion de la séquence de l'export
                If Not Me.Seq Is Nothing Then
                    ' Rows are inserted in DataTable order. Export and Delais both pass through
                    ' SqlNumber, so a non-numeric cell aborts the save after the schedule row has
                    ' already been written.
                    If Me.Seq.Rows.Count > 0 And Me.Seq.Columns.Count > 2 Then

                        For i As Integer = 0 To Me.Seq.Rows.Count - 1
                            Sql = "INSERT INTO ""Sequences""(""PlanifCode"", ""CRExportCode"", ""Delays"") "
                            Sql = Sql & "VALUES(" & iNewCode.ToString & ", " & SqlNumber(Me.Seq.Rows(i)("Export")) & ", " & SqlNumber(Me.Seq.Rows(i)("Delais")) & ")"
                            rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        Next

                    End If
                End If
                Return iNewCode
            End If

        Catch ex As Exception
            Throw New Exception("insertionPlannif : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every schedule column of the existing row and nulls whatever the chosen mode does
    ''' not use. It then replaces the sequence by deleting all Sequences rows for the code and
    ''' reinserting Seq, and returns Code converted to Integer.
    ''' </summary>
    Private Function MajPlannif() As Integer
        Try

            Dim rs As New ADODB.Recordset


            Dim Sql As String
            Sql = "UPDATE ""Planifications"" SET ""ExecMode"" = " & Me.ExecMode.ToString & ", "
            Sql = Sql & """Value1"" = " & IIf(Me.ExecMode = 1, Me.Value1.ToString, "NULL") & ", """ & "UnitValue1"" = " & IIf(Me.ExecMode = 1, "'" & Replace(Me.UnitValue1, "'", "''") & "'", "NULL") & ", "
            If Me.ExecMode = 1 Then
                ' Interval mode clears all calendar columns, including Hour2.
                Sql = Sql & """EachMode"" = NULL, ""Value2"" = NULL, ""Monday"" = NULL, ""Tuesday"" = NULL, ""Wednesday"" = NULL, ""Thursday"" = NULL, ""Friday"" = NULL, ""Saturday"" = NULL, ""Sunday"" = NULL, ""Hour2"" = NULL"
            Else
                Sql = Sql & """EachMode"" = " & CInt(Me.EachMode).ToString & ", "
                Select Case Me.EachMode
                    Case enPlanifEachMode.OneShot
                        Sql = Sql & """Value2"" = '" & Replace(Me.Value2, "'", "''") & "', ""Monday"" = NULL, ""Tuesday"" = NULL, ""Wednesday"" = NULL, ""Thursday"" = NULL, ""Friday"" = NULL, ""Saturday"" = NULL, ""Sunday"" = NULL, "
                    Case enPlanifEachMode.Day
                        Sql = Sql & """Value2"" = NULL, ""Monday"" = NULL, ""Tuesday"" = NULL, ""Wednesday"" = NULL, ""Thursday"" = NULL, ""Friday"" = NULL, ""Saturday"" = NULL, ""Sunday"" = NULL, "
                    Case enPlanifEachMode.Week
                        Sql = Sql & """Value2"" = NULL, ""Monday"" = " & IIf(Me.Monday, "1", "0") & ", ""Tuesday"" = " & IIf(Me.Tuesday, "1", "0") & ", "
                        Sql = Sql & """Wednesday"" = " & IIf(Me.Wednesday, "1", "0") & ", ""Thursday"" = " & IIf(Me.Thursday, "1", "0") & ", ""Friday"" = " & IIf(Me.Friday, "1", "0") & ", "
                        Sql = Sql & """Saturday"" = " & IIf(Me.Saturday, "1", "0") & ", ""Sunday"" = " & IIf(Me.Sunday, "1", "0") & ", "
                    Case enPlanifEachMode.Month
                        Sql = Sql & """Value2"" = '" & Replace(Me.Value2, "'", "''") & "', ""Monday"" = NULL, ""Tuesday"" = NULL, ""Wednesday"" = NULL, ""Thursday"" = NULL, ""Friday"" = NULL, ""Saturday"" = NULL, ""Sunday"" = NULL, "
                End Select
                Sql = Sql & """Hour2"" = '" & Me.Hour2.ToString("HH:mm") & "'"
            End If

            Sql = Sql & " WHERE ""Code"" = " & SqlNumber(Me.Code)

            rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            'Gestion de la séquence de l'export
            'On supprime les sequences de la planification 
            Sql = "DELETE FROM ""Sequences"" WHERE ""PlanifCode"" = " & SqlNumber(Me.Code)

            ' The delete runs even when Seq is empty or Nothing, so saving without a sequence
            ' leaves the schedule with none.
            rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not Me.Seq Is Nothing Then
                If Me.Seq.Rows.Count > 0 And Me.Seq.Columns.Count > 2 Then

                    For i As Integer = 0 To Me.Seq.Rows.Count - 1
                        Sql = "INSERT INTO ""Sequences""(""PlanifCode"", ""CRExportCode"", ""Delays"") "
                        Sql = Sql & "VALUES(" & SqlNumber(Me.Code) & ", " & SqlNumber(Me.Seq.Rows(i)("Export")) & ", " & SqlNumber(Me.Seq.Rows(i)("Delais")) & ")"
                        rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    Next

                End If
            End If
            rs = Nothing
            Return Me.Code
        Catch ex As Exception
            Throw New Exception("majPlannif : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the Planifications row for Code. An empty Code raises an error reported as
    ''' "RemovePlanification : Le code de la planification est vide !".
    ''' </summary>
    Public Sub Remove()

        Dim rs As ADODB.Recordset = New ADODB.Recordset
        Try
            If Me.Code <> "" Then

                Dim Sql As String

                ' On supprime la planif 
                Sql = "DELETE FROM ""Planifications"" WHERE ""Code"" = " & SqlNumber(Me.Code)

                rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            Else
                Throw New Exception("Le code de la planification est vide !")
            End If
        Catch ex As Exception
            Throw New Exception("RemovePlanification : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Runs the schedule once if ExecutionProperties reports it executable, after first stamping
    ''' the row as running. Every exit path clears DateRunningExecution: the executable path also
    ''' records LastExecution, the other path only clears the flag, and the Catch clears it before
    ''' rethrowing.
    ''' </summary>
    Public Sub Execute()
        Dim Methode As String = "ExecutePlanif(" & Me.Code & ") "
        Dim Rs As New ADODB.Recordset()
        Try
            If Me.Code <> "" Then
                AddLog(Methode, "Mise à jour de la date de début du lancement", En_LogDetail.Detail)

                Me.DateRunningExecution = Now
                Dim Sql As String = "UPDATE ""Planifications"" SET ""DateRunningExecution"" = current_timestamp WHERE ""Code"" = " & SqlNumber(Me.Code)
                AddLogForQuery(Methode, Sql, "IXVINOR_CrystalParams")
                Rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                'Création de l'executionproperties
                AddLog(Methode, "Récupération de l'ExecutionProperties", En_LogDetail.Detail)
                Dim ep As New IXVINOR_ClassLib.ExecutionProperties
                ep.LastExecution = Me.LastExecution
                ' For example, Value1 15 with UnitValue1 "Minutes" gives FreqScan 15 and interval
                ' type Minutes.
                If Me.ExecMode = 1 Then
                    'Exécution par intervelle regulier de temps
                    ep.ExecutionType = IXVINOR_ClassLib.ExecutionProperties.Exec_Type.Intervall
                    Select Case Me.UnitValue1
                        Case "Minutes"
                            ep.ExecIntervalType = IXVINOR_ClassLib.ExecutionProperties.Interval_Type.Minutes

                        Case "Heures"
                            ep.ExecIntervalType = IXVINOR_ClassLib.ExecutionProperties.Interval_Type.Hour

                        Case Else
                            ep.ExecIntervalType = IXVINOR_ClassLib.ExecutionProperties.Interval_Type.Day

                    End Select
                    ep.FreqScan = Me.Value1
                Else
                    'exécution par planification
                    ep.ExecutionType = IXVINOR_ClassLib.ExecutionProperties.Exec_Type.Planif
                    Select Case Me.EachMode
                        Case enPlanifEachMode.OneShot
                            ep.ExecPlanifType = IXVINOR_ClassLib.ExecutionProperties.Planif_Type.OneShot
                            ' Value2 must parse as a date here, or the run falls into the Catch.
                            ep.ExecPlanifDay = CDate(Me.Value2)
                        Case enPlanifEachMode.Day
                            ep.ExecPlanifType = IXVINOR_ClassLib.ExecutionProperties.Planif_Type.Quotidien
                        Case enPlanifEachMode.Week
                            ep.ExecPlanifType = IXVINOR_ClassLib.ExecutionProperties.Planif_Type.Hebdomadaire
                            ' Only today's flag matters. If today is enabled its French name is
                            ' passed; otherwise another day's name is passed (Dimanche, or Lundi
                            ' on a Sunday), so it never names today. On a Wednesday with Wednesday
                            ' False, ExecPlanifDay becomes "Dimanche".
                            Select Case Now.DayOfWeek
                                Case DayOfWeek.Monday
                                    ep.ExecPlanifDay = IIf(Me.Monday, "Lundi", "Dimanche")
                                Case DayOfWeek.Tuesday
                                    ep.ExecPlanifDay = IIf(Me.Tuesday, "Mardi", "Dimanche")
                                Case DayOfWeek.Wednesday
                                    ep.ExecPlanifDay = IIf(Me.Wednesday, "Mercredi", "Dimanche")
                                Case DayOfWeek.Thursday
                                    ep.ExecPlanifDay = IIf(Me.Thursday, "Jeudi", "Dimanche")
                                Case DayOfWeek.Friday
                                    ep.ExecPlanifDay = IIf(Me.Friday, "Vendredi", "Dimanche")
                                Case DayOfWeek.Saturday
                                    ep.ExecPlanifDay = IIf(Me.Saturday, "Samedi", "Dimanche")
                                Case DayOfWeek.Sunday
                                    ep.ExecPlanifDay = IIf(Me.Sunday, "Dimanche", "Lundi")
                            End Select
                        Case enPlanifEachMode.Month
                            ep.ExecPlanifType = IXVINOR_ClassLib.ExecutionProperties.Planif_Type.Mensuel
                            ' CInt normalises the day of month, e.g. "05" becomes "5".
                            ep.ExecPlanifDay = CInt(Me.Value2).ToString
                    End Select
                    ' Uses the current culture's short time format, unlike the HH:mm form stored
                    ' in the database.
                    ep.PlanifTime = Me.Hour2.ToShortTimeString
                End If
                'Demande de l'exécution de l'export
                If ep.isExecutable Then
                    AddLog(Methode, "Planification exécutable", En_LogDetail.DetailMaximum)
                    Dim isExport As Boolean = False
                    If Me.Seq Is Nothing = False Then
                        If Me.Seq.Rows.Count > 0 And Me.Seq.Columns.Count > 2 Then
                            AddLog(Methode, "Avec une séquence d'exports", En_LogDetail.Detail)
                            Dim oExport As clsExport = Nothing
                            Dim ExportCode As String
                            Dim i As Integer
                            ' Exports run in the order of the Seq rows, each followed by the wait
                            ' of its "Delais" column (in seconds).
                            For i = 0 To Me.Seq.Rows.Count - 1
                                ExportCode = Me.Seq.Rows(i)("Export").ToString
                                AddLog(Methode, "Récupération de l'export n°" & ExportCode, En_LogDetail.Detail)
                                ' Each export is created with the same connection and execution
                                ' mode as the schedule.
                                oExport = New clsExport(ExportCode, Me.cnADO, Me.ExecutionMode)

                                ' Load sits outside the inner Try, so a failing load ends the
                                ' whole execution in any mode.
                                oExport.Load()
                                Try
                                    'on démare l'export
                                    AddLog(Methode, "Exécution de l'export n°" & ExportCode & " (" & oExport.Name & ")", En_LogDetail.Info)
                                    oExport.Execute()
                                Catch ex As Exception
                                    AddLog(Methode, "Erreur lors de l'exécution de l'export n°" & ExportCode & " (" & oExport.Name & ") : " & ex.Message & ex.StackTrace, En_LogDetail.Erreur)
                                    If Me.ExecutionMode = enExecMode.Auto Then
                                        Throw New Exception(ex.Message)
                                    End If
                                End Try
                                isExport = True
                                ' Val reads the leading number: "10" waits 10 000 ms, "abc" waits
                                ' 0, and a negative value is clamped to 0. The wait also follows
                                ' the last export.
                                Threading.Thread.Sleep(Math.Max(0, CInt(Val(Me.Seq.Rows(i)("Delais").ToString))) * 1000)
                            Next
                        Else
                            ' Seq present but empty or too narrow falls back to ExecuteFiles, as
                            ' when Seq is Nothing.
                            isExport = ExecuteFiles()
                        End If
                    Else
                        isExport = ExecuteFiles()
                    End If
                    ' The stored LastExecution is local time after all exports, formatted by
                    ' Date2SQL; the LastExecution field of this object is not updated.
                    ep.LastExecution = Now
                    Sql = "UPDATE ""Planifications"" SET ""DateRunningExecution"" = NULL, ""LastExecution"" = '" & Date2SQL(ep.LastExecution, False, True) & "' WHERE ""Code"" = " & SqlNumber(Me.Code)
                    AddLogForQuery(Methode, Sql, "IXVINOR_CrystalParams")
                    Rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Else
                    ' Not executable: only the running flag is cleared, and LastExecution keeps
                    ' its previous value.
                    Sql = "UPDATE ""Planifications"" SET ""DateRunningExecution"" = NULL WHERE ""Code"" = " & SqlNumber(Me.Code)
                    AddLogForQuery(Methode, Sql, "IXVINOR_CrystalParams")
                    Rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                End If
            Else
                Throw New Exception("Vous ne pouvez pas exécuter cette planification car elle n'est pas enregistré dans la base de données.")
            End If
            ' Releases the COM Recordset explicitly rather than waiting for garbage collection.
            If Runtime.InteropServices.Marshal.IsComObject(Rs) Then Runtime.InteropServices.Marshal.ReleaseComObject(Rs)
            Rs = Nothing
        Catch ex As Exception
            AddLog(Methode, "Erreur de l'execution de la planificiation n°" & Me.Code & " : " & ex.Message & ex.StackTrace, En_LogDetail.Erreur)
            ' Clears the running flag on failure so the schedule is not left marked as running
            ' (an unsaved schedule has none). The Recordset is reused here before being released.
            If Me.Code <> "" Then
                Dim Sql As String = "UPDATE ""Planifications"" SET ""DateRunningExecution"" = NULL WHERE ""Code"" = " & SqlNumber(Me.Code)
                AddLogForQuery(Methode, Sql, "IXVINOR_CrystalParams")
                Rs.Open(Sql, Me.cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            End If
            If Runtime.InteropServices.Marshal.IsComObject(Rs) Then Runtime.InteropServices.Marshal.ReleaseComObject(Rs)
            Rs = Nothing
            ' Rethrown with a prefix after logging, so callers see "ExecutePlanification : "
            ' followed by the original message.
            Throw New Exception("ExecutePlanification : " & ex.Message)
        End Try
    End Sub


End Class
