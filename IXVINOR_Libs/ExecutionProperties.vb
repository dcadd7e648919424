Namespace IXVINOR_ClassLib

    ''' <summary>
    ''' Schedule of a job and whether it is due now (isExecutable), given its last run.
    ''' Interval: every FreqScan minutes / hours / days since LastExecution (at once when never run).
    ''' Planned: on its day at PlanifTime ("HH:mm"), and not again once run after that time. The day
    ''' is ExecPlanifDay: a date (OneShot), today's French day name (Hebdomadaire), a day of the
    ''' month (Mensuel); every day for Quotidien.
    ''' </summary>
    Public Class ExecutionProperties

        Public Enum Exec_Type As Integer
            Intervall = 0
            Planif = 1
        End Enum

        Public Enum Interval_Type As Integer
            Minutes = 0
            Hour = 1
            Day = 2
        End Enum

        Public Enum Planif_Type As Integer
            OneShot = 0
            Quotidien = 1
            Hebdomadaire = 2
            Mensuel = 3
        End Enum

        Public LastExecution As Date
        Public ExecutionType As Exec_Type
        Public ExecIntervalType As Interval_Type
        Public FreqScan As Integer
        Public ExecPlanifType As Planif_Type
        Public ExecPlanifDay As String = ""
        Public PlanifTime As String = ""

        ''' <summary>Now, as the rule sees it (kept apart so the rule can be checked at a given time).</summary>
        Public Now As Date = DateTime.Now

        Public ReadOnly Property isExecutable As Boolean
            Get
                Try
                    If ExecutionType = Exec_Type.Intervall Then
                        Dim NextExecution As Date
                        Select Case ExecIntervalType
                            Case Interval_Type.Minutes
                                NextExecution = LastExecution.AddMinutes(FreqScan)
                            Case Interval_Type.Hour
                                NextExecution = LastExecution.AddHours(FreqScan)
                            Case Else
                                NextExecution = LastExecution.AddDays(FreqScan)
                        End Select
                        Return Now >= NextExecution
                    End If

                    Dim isToday As Boolean
                    Select Case ExecPlanifType
                        Case Planif_Type.OneShot
                            isToday = CDate(ExecPlanifDay).Date = Now.Date
                        Case Planif_Type.Quotidien
                            isToday = True
                        Case Planif_Type.Hebdomadaire
                            isToday = String.Equals(ExecPlanifDay, Globalization.CultureInfo.GetCultureInfo("fr-FR").DateTimeFormat.GetDayName(Now.DayOfWeek), StringComparison.OrdinalIgnoreCase)
                        Case Planif_Type.Mensuel
                            isToday = CInt(ExecPlanifDay) = Now.Day
                    End Select
                    If Not isToday Then Return False
                    Dim PlanifDateTime As Date = Now.Date.Add(CDate(PlanifTime).TimeOfDay)
                    Return Now >= PlanifDateTime AndAlso LastExecution < PlanifDateTime
                Catch ex As Exception
                    Throw New Exception("isExecutable : " & ex.Message)
                End Try
            End Get
        End Property

    End Class

End Namespace
