Imports IXVINOR_ClassLib
Imports Xunit

Public Class ClassLibTests

    ' Tuesday 15/12/2026, 10:00. The planned kinds run at 09:30 unless pTime says otherwise.
    Private Shared ReadOnly dNow As New Date(2026, 12, 15, 10, 0, 0)

    ''' <summary>
    ''' pTime is hhmm: 930 gives 930 \ 100 = 9 hours and 930 Mod 100 = 30 minutes, which become a
    ''' short time string for PlanifTime. An interval schedule takes pKind as its unit and
    ''' pFreqOrDay as its frequency. A planned one takes pKind as its kind and pFreqOrDay, converted
    ''' to text, as its day or date. Now is pinned to dNow, so every case is judged at the same
    ''' instant.
    ''' </summary>
    Private Shared Function Due(ByVal pType As ExecutionProperties.Exec_Type, ByVal pKind As Integer, ByVal pFreqOrDay As Object, ByVal pLast As Date, Optional ByVal pTime As Integer = 930) As Boolean
        Dim ep As New ExecutionProperties With {.Now = dNow, .LastExecution = pLast, .ExecutionType = pType,
                                                .PlanifTime = New Date(1, 1, 1, pTime \ 100, pTime Mod 100, 0).ToShortTimeString}
        If pType = ExecutionProperties.Exec_Type.Intervall Then
            ep.ExecIntervalType = pKind
            ep.FreqScan = pFreqOrDay
        Else
            ep.ExecPlanifType = pKind
            ep.ExecPlanifDay = CStr(pFreqOrDay)
        End If
        Return ep.isExecutable
    End Function

    <Fact>
    Public Sub ScheduleIsDueOnItsDayAtItsTimeAndNotAgain()
        Dim I = ExecutionProperties.Exec_Type.Intervall, P = ExecutionProperties.Exec_Type.Planif
        Dim Yesterday As Date = dNow.AddDays(-1)

        ' With a 30-minute interval, a last run 31 minutes ago is due and one 29 minutes ago is
        ' not; two hours have not passed since a run an hour ago.
        Assert.True(Due(I, ExecutionProperties.Interval_Type.Minutes, 30, dNow.AddMinutes(-31)))
        Assert.False(Due(I, ExecutionProperties.Interval_Type.Minutes, 30, dNow.AddMinutes(-29)))
        Assert.False(Due(I, ExecutionProperties.Interval_Type.Hour, 2, dNow.AddHours(-1)))
        Assert.True(Due(I, ExecutionProperties.Interval_Type.Day, 1, Yesterday))
        ' A LastExecution of Nothing is Date's default, 01/01/0001, so any interval has elapsed
        ' since it.
        Assert.True(Due(I, ExecutionProperties.Interval_Type.Minutes, 5, Nothing))

        Assert.True(Due(P, ExecutionProperties.Planif_Type.OneShot, New Date(2026, 12, 15), Yesterday))
        Assert.False(Due(P, ExecutionProperties.Planif_Type.OneShot, New Date(2026, 12, 16), Yesterday))
        Assert.True(Due(P, ExecutionProperties.Planif_Type.Quotidien, Nothing, Yesterday))
        ' A daily run planned for 10:30 is not yet due at 10:00.
        Assert.False(Due(P, ExecutionProperties.Planif_Type.Quotidien, Nothing, Yesterday, 1030))
        ' A last run at 09:45 comes after today's 09:30 slot, so the daily run is not due a second
        ' time.
        Assert.False(Due(P, ExecutionProperties.Planif_Type.Quotidien, Nothing, dNow.AddMinutes(-15)))
        Assert.True(Due(P, ExecutionProperties.Planif_Type.Hebdomadaire, "Mardi", Yesterday))
        Assert.False(Due(P, ExecutionProperties.Planif_Type.Hebdomadaire, "Dimanche", Yesterday))
        ' A monthly day of 15 matches the 15th of the month; 16 does not.
        Assert.True(Due(P, ExecutionProperties.Planif_Type.Mensuel, "15", Yesterday))
        Assert.False(Due(P, ExecutionProperties.Planif_Type.Mensuel, "16", Yesterday))
    End Sub

    <Fact>
    Public Sub StoredPasswordReadsBackWithTheSameKeyOnly()
        Const App As String = "B1-CrystalBox-ClassLibTests"
        Try
            Objets.GlobalSaveSetting(App, "Planification", "SQLPass", Objets.StrCrypt("s3cret'é", "K1"), Nothing)
            Objets.GlobalSaveSetting(App, "Planification", "SQLShared", True, Nothing)
            Dim sStored As String = Objets.GlobalGetSetting(App, "Planification", "SQLPass", "")
            Assert.NotEqual("s3cret'é", sStored)
            Assert.Equal("s3cret'é", Objets.StrDecrypt(sStored, "K1"))
            ' The stored text decrypted with another key throws rather than giving a wrong string.
            Assert.Throws(Of Exception)(Function() Objets.StrDecrypt(sStored, "K2"))
            ' With False as third argument, a value that was never encrypted comes back unchanged.
            Assert.Equal("PassSQLsa", Objets.StrDecrypt("PassSQLsa", "K1", False))
            Assert.Equal(True, Objets.GlobalGetSetting(App, "Planification", "SQLShared", False))
            ' A key that was never saved gives the default passed in.
            Assert.Equal("localhost", Objets.GlobalGetSetting(App, "Planification", "SQLServer", "localhost"))
        Finally
            ' This runs even when an assert fails, so nothing stored under App outlasts the test.
            DeleteSetting(App)
        End Try
    End Sub

End Class
