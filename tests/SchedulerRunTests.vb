Imports System.Data.Odbc
Imports System.IO
Imports B1_CrystalBox_Tools
Imports B1_CrystalBox_Tools.B1CrystalBox_Tools
Imports B1CrystalBox_Viewer
Imports IXVINOR_ClassLib.Objets
Imports Xunit

Public Class SchedulerRunTests
    ''' <summary>
    ''' The port comes from B1_PGPORT when that variable is set, and is 54329 otherwise. Every
    ''' connection string, setting and expected command line below is built from it.
    ''' </summary>
    Private Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329")
    ''' <summary>
    ''' Report models, exported files and the printer spool all sit under this temporary folder. The
    ''' constructor deletes and recreates it for each test.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath, "b1runtests")
    ' The model file comes before the first "/" of a viewer command: backslashes (MONO_IOMAP=all).
    Private Shared ReadOnly Rpt As String = Path.Combine(Dir, "ventes.rpt").Replace("/", "\")
    Private Shared ReadOnly Win As enExecMode = enExecMode.Win
    ''' <summary>
    ''' This field is shared across test instances. Only the first constructor run in the process
    ''' creates the company schema and its tables, and later runs reuse them.
    ''' </summary>
    Private Shared _Company As Boolean = False

    ' The parameter schema as the connection window leaves it, the company b1runtests (OUSR users,
    ' a "ventes" table, a "journal" the scripts write to) named "RUNTESTS" in the connection settings.
    Public Sub New()
        Init()
        ' The scheduler settings point at the local port and declare the server type as HANA. The
        ' SQL password is stored through StrCrypt with K, not in clear.
        GlobalSaveSetting(AppName, "Planification", "SQLServer", "127.0.0.1:" & Port, Nothing)
        GlobalSaveSetting(AppName, "Planification", "ServerType", "HANA", Nothing)
        GlobalSaveSetting(AppName, "Planification", "SQLShared", False, Nothing)
        GlobalSaveSetting(AppName, "Planification", "SQLLogin", "b1", Nothing)
        GlobalSaveSetting(AppName, "Planification", "SQLPass", StrCrypt("b1", K), Nothing)
        CheckInstall()
        If Not _Company Then
            ' The script runs from the folder three levels above the build output. WaitForExit
            ' makes the table creation below run only once the script has finished.
            Process.Start(New ProcessStartInfo("bash", "stubs/pg.sh company b1runtests") With {.UseShellExecute = False, .WorkingDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..")}).WaitForExit()
            ' There are three sales rows: C1 has 10 and 25, and C2 has 99. The exported files and
            ' previews asserted in the tests come from exactly these rows.
            Sql("CREATE TABLE b1runtests.ventes (client varchar(10), montant int); INSERT INTO b1runtests.ventes VALUES ('C1', 10), ('C1', 25), ('C2', 99); CREATE TABLE b1runtests.journal (id serial, txt text)")
            _Company = True
        End If
        ' The journal is emptied for each test, so every Journal() assertion sees only the scripts
        ' run by that test.
        Sql("DELETE FROM journal")
        ' This is the connection entry RUNTESTS that every export names in CnxName. Its server,
        ' database and logins repeat the ones above, so exports query the b1runtests schema.
        Sql("UPDATE ""Cnx"" SET ""GeneralSettings"" = ? WHERE ""Code"" = 1", "<GeneralSettings><DB name=""RUNTESTS"" Server=""127.0.0.1:" & Port & """ ServerType=""dst_HANADB"" CompanyDB=""b1runtests"" DBLogin=""b1"" DBPassword=""" & StrCrypt("b1", K) & """ B1User=""manager"" B1Password=""" & StrCrypt("manager", K) & """ /></GeneralSettings>")
        ' ExeInThread starts at 0 so that tasks run in line. TasksRunInLineAndAllOnThreads
        ' switches it to 1 for its second half.
        Sql("DELETE FROM ""Config""; INSERT INTO ""Config""(""Code"", ""EmailSupport"", ""ExeInThread"") VALUES(1, '', 0)")
        ' Port 25 is the default. Tests that check mail repoint the settings at their
        ' SmtpReceiver's port before saving or running.
        SetSmtp(25)
        ' Deleting the folder removes files exported by earlier tests, so the Directory.GetFiles
        ' assertions count only this test's output.
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        ' A model is plain text: a PARAM line declaring Client as a String, then a query using the
        ' {?Client} placeholder. casse.rpt queries a table "absente" that the company never
        ' creates, so its export fails.
        File.WriteAllText(Path.Combine(Dir, "ventes.rpt"), "PARAM Client;String;0" & vbLf & "SELECT client, montant FROM ventes WHERE client = {?Client} ORDER BY montant")
        File.WriteAllText(Path.Combine(Dir, "casse.rpt"), "PARAM Client;String;0" & vbLf & "SELECT * FROM absente WHERE x = {?Client}")
        File.WriteAllText(Path.Combine(Dir, "annexe.txt"), "annexe")
        ' Printed copies are expected under Dir/spool/<printer>, which Spool reads back.
        Environment.SetEnvironmentVariable("PRINTER_SPOOL", Path.Combine(Dir, "spool"))
    End Sub

    ' One statement list on the parameter schema and the company, in that search order.
    Private Shared Function Sql(ByVal pSQL As String, ByVal ParamArray pValues() As Object) As Object
        ' Each call opens and closes its own connection, so no state is kept between calls.
        Using cn As New OdbcConnection("Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=" & Port & ";Database=b1;Uid=b1;Pwd=b1;")
            cn.Open()
            ' The parameter schema comes first in the search path. An unqualified name such as
            ' "Logs" or journal therefore resolves to the first schema that has it.
            Call New OdbcCommand("SET search_path TO ""MG2S_CrystalParams"", b1runtests", cn).ExecuteNonQuery()
            Dim cmd As New OdbcCommand(pSQL, cn)
            For Each v As Object In pValues
                ' ODBC binds parameters by position to the ? markers. The names p0, p1 and so on
                ' only keep them distinct.
                cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, v)
            Next
            ' ExecuteScalar returns the first column of the first row, which is all the callers
            ' read. For statement lists, the INSERT or UPDATE runs along with the DELETE.
            Return cmd.ExecuteScalar
        End Using
    End Function

    Private Shared Sub SetSmtp(ByVal pPort As Integer)
        Sql("DELETE FROM ""ParamsSMTP""; INSERT INTO ""ParamsSMTP""(""Code"", ""Server"", ""UseSSL"", ""Auth"", ""Login"", ""Password"", ""Sender"") VALUES(1, '127.0.0.1:" & pPort & "', 0, 0, '', '', 'b1@test.local')")
    End Sub

    Private Shared Function Journal() As String
        ' Texts are joined in id order, so the string shows the order the scripts ran, for example
        ' "E3,E2". The leading "" forces a String result.
        Return "" & Sql("SELECT string_agg(txt, ',' ORDER BY id) FROM journal")
    End Function

    Private Shared Function NewFile(ByVal pTask As Integer, Optional ByVal pRpt As String = Nothing) As Integer
        ' Saving returns the new file's code. pRpt replaces the default ventes.rpt model, as the
        ' broken-report case does.
        Return New clsFileRPT("", AdocnParams, Win) With {.TaskCode = pTask, .Path = If(pRpt, Rpt)}.Save()
    End Function

    ' An export of "ventes" for Client C1 into <Name>_<client>.pdf that writes its name in the journal.
    Private Shared Function NewExport(ByVal pFile As Integer, ByVal pName As String, Optional ByVal pSet As Action(Of clsExport) = Nothing) As Integer
        ' $[0] in the file name takes the first parameter value, so export "E1" with Client C1
        ' writes E1_C1.pdf. The default script appends the export's name to the journal, which is
        ' how tests see which exports ran and in what order.
        Dim o As New clsExport("", AdocnParams, Win) With {.Name = pName, .FileCode = pFile, .CnxName = "RUNTESTS", .ExportFilePath = Dir,
            .ExportFileName = pName & "_$[0]", .ScriptAfterSuccess = "INSERT INTO journal(txt) VALUES ('" & pName & "')"}
        o.ParamsRPT.Add("Client", "C1")
        ' pSet runs after the defaults, so a test can override any of them before the save.
        If pSet IsNot Nothing Then pSet(o)
        Dim i As Integer
        ' The save must raise no dialog. The code returned by Save is captured inside the lambda.
        Assert.Empty(AnswerDialogs(Sub() i = o.Save()))
        Return i
    End Function

    Private Shared Function Run(ByVal pCode As Integer) As clsExport
        ' Loading by code reads back what was saved, so the test runs the stored export rather
        ' than the object built in NewExport.
        Dim o As New clsExport(pCode.ToString, AdocnParams, Win)
        o.Load()
        o.Execute()
        Return o
    End Function

    ' A task with one report file and, for each name, an export; the schedule runs pSeq in that order.
    Private Shared Function NewTask(ByVal pExports As String(), Optional ByVal pSeq As String() = Nothing) As Integer()
        ' A Guid in the name keeps tasks distinct across tests that share the schema.
        Dim iTask As Integer = New clsTask("", AdocnParams, Win) With {.Name = "Tâche " & Guid.NewGuid.ToString}.Save()
        Dim iFile As Integer = NewFile(iTask)
        ' The returned array holds the task, the file, one export per name in pExports order, then
        ' the schedule. With three exports it is {task, file, E1, E2, E3, planif}, so c(3) is E2,
        ' c(4) is E3 and c(5) is the schedule.
        Dim lCodes As New List(Of Integer) From {iTask, iFile}
        For Each s As String In pExports
            lCodes.Add(NewExport(iFile, s))
        Next
        Dim oSeq As New DataTable
        oSeq.Columns.Add("Fichier") : oSeq.Columns.Add("Export") : oSeq.Columns.Add("Delais")
        For Each s As String In If(pSeq, {})
            ' Each sequence row finds its export code from the name's index in pExports plus 2.
            ' For example, "E3" has index 2 and maps to lCodes(4). The delay starts at 0.
            oSeq.Rows.Add(iFile, lCodes(2 + Array.IndexOf(pExports, s)), 0)
        Next
        ' ExecMode 1 with Value1 5 and Minutes sets a five-minute interval, which the due-schedule
        ' test relies on for its second run.
        lCodes.Add(New clsPlanif("", AdocnParams, Win) With {.TaskCode = iTask, .ExecMode = 1, .Value1 = 5, .UnitValue1 = "Minutes", .Seq = oSeq}.Save())
        Return lCodes.ToArray
    End Function

    Private Shared Function Spool(ByVal pPrinter As String) As String()
        Dim sDir As String = Path.Combine(Dir, "spool", pPrinter)
        ' Each file in the printer folder is one printed copy. A missing folder gives an empty
        ' array, meaning nothing was printed.
        Return If(Directory.Exists(sDir), Directory.GetFiles(sDir).Select(Function(f) File.ReadAllText(f)).ToArray, {})
    End Function

    <Fact>
    Public Sub AnExportWritesPrintsMailsNotifiesLogsAndRunsItsScript()
        ' Only the task code of an empty task is used, to attach a fresh report file.
        Dim iFile As Integer = NewFile(NewTask({})(0))
        Using smtp As New SmtpReceiver
            SetSmtp(smtp.Port)
            Dim iCode As Integer = NewExport(iFile, "Ventes", Sub(o)
                                                                  ' With Client C1 this name becomes
                                                                  ' ventes_C1_<yyyyMMdd>.pdf, as rebuilt below from
                                                                  ' Now.
                                                                  o.ExportFileName = "ventes_$[Client]_$date"
                                                                  o.Printer = "Compta" : o.NumOfPrint = 2
                                                                  o.Receivers.Add("user1", True, True, False, False)
                                                                  o.Receivers.Add("cc@test.local", False, False, True, False)
                                                                  o.Receivers.Add("bcc@test.local", False, False, False, True)
                                                                  o.EmailSQL = "SELECT 'sql@test.local'"
                                                                  o.Attachments.Add(Path.Combine(Dir, "annexe.txt"))
                                                                  ' The SQL returns a path to attach, here the model
                                                                  ' file itself, which appears in the mail as
                                                                  ' name=ventes.rpt.
                                                                  o.AttachmentsSQL = "SELECT '" & Path.Combine(Dir, "ventes.rpt") & "'"
                                                                  o.MailSubject = "Ventes de $[Client]"
                                                                  o.ScriptAfterSuccess = "INSERT INTO journal(txt) VALUES ('ok ' || $[0])"
                                                              End Sub)
            Run(iCode)
            Dim sFile As String = Path.Combine(Dir, "ventes_C1_" & Now.ToString("yyyyMMdd") & ".pdf")
            ' Despite the .pdf name, the export writes semicolon-separated text with a header
            ' line. Only C1 rows appear, in ORDER BY montant.
            Assert.Equal({"client;montant", "C1;10", "C1;25"}, File.ReadAllLines(sFile))
            ' NumOfPrint 2 gives two spooled copies, each equal to the exported file.
            Assert.Equal({File.ReadAllText(sFile), File.ReadAllText(sFile)}, Spool("Compta"))
            Dim sMail As String = smtp.Messages.Single
            For Each s As String In {"RCPT TO:<bcc@test.local>", "To: user1@example.com, sql@test.local", "Cc: cc@test.local", "Subject: Ventes de C1",
                                     "name=ventes_C1_" & Now.ToString("yyyyMMdd") & ".pdf", "name=annexe.txt", "name=ventes.rpt"}
                Assert.Contains(s, sMail)
            Next
            ' The BCC address may appear in the SMTP envelope but nowhere from the headers onward.
            Assert.DoesNotContain("bcc@test.local", sMail.Substring(sMail.IndexOf("From:")))
            Assert.Equal("Ventes de C1|2", Sql("SELECT a.""Subject"" || '|' || i.""UserSign"" FROM ""OALR"" a JOIN ""OAIB"" i ON i.""AlertCode"" = a.""Code"" ORDER BY a.""Code"" DESC LIMIT 1"))
            Dim sLog As String = Sql("SELECT ""Commande"" || '|' || ""Details"" FROM ""Logs"" WHERE ""CRExportCode"" = ?", iCode)
            ' The logged command masks the password as ******** and quotes parameter values,
            ' unlike the command typed in CommandLineExportsMailsPrintsOrPreviews.
            Assert.StartsWith("EXE MANUELLE : """ & Rpt & """ /mode:B1H /setserver:127.0.0.1:" & Port & " /setdb:b1runtests /setlogin:b1 /setpassword:******** /setparm:Client=""C1"" /exportto:", sLog)
            Assert.Contains("|Export réalisé : " & sFile, sLog)
            Assert.Equal("ok C1", Journal())
        End Using

        ' The model path uses backslashes, like Rpt, because it leads a viewer command.
        Dim iBroken As Integer = NewExport(NewFile(NewTask({})(0), Path.Combine(Dir, "casse.rpt").Replace("/", "\")), "Casse",
                                           Sub(o) o.ScriptAfterError = "INSERT INTO journal(txt) VALUES ('erreur ' || $[Client])")
        ' The failure surfaces as a plain Exception. The error script and log row are asserted
        ' after it.
        Dim ex = Assert.Throws(Of Exception)(Sub() Run(iBroken))
        Assert.StartsWith("ExecuteExport : Erreur lors de l'export du rapport : ", ex.Message)
        Assert.Contains("absente", ex.Message)
        ' ScriptAfterError resolves $[Client] to C1, and its text follows the earlier "ok C1".
        Assert.Equal("ok C1,erreur C1", Journal())
        Assert.Contains("absente", Sql("SELECT ""Details"" FROM ""Logs"" WHERE ""CRExportCode"" = ?", iBroken).ToString)
    End Sub

    <Fact>
    Public Sub ParametersFromSqlGiveOneFilePerRowAndIfRowSkipsAnEmptyReport()
        Using smtp As New SmtpReceiver
            SetSmtp(smtp.Port)
            Dim iCode As Integer = NewExport(NewFile(NewTask({})(0)), "Lot", Sub(o)
                                                                                  ' Each row yields one run with its Client. ZZ
                                                                                  ' matches no sales, so IfRow skips its empty report:
                                                                                  ' no file, no mail and no journal entry.
                                                                                  o.ParamsRPTSQL = "SELECT x AS ""Client"" FROM (VALUES ('C1'), ('ZZ'), ('C2')) v(x)"
                                                                                  o.IfRow = True
                                                                                  o.Receivers.Add("to@test.local", False, True, False, False)
                                                                              End Sub)
            Run(iCode)
            Assert.Equal({"Lot_C1.pdf", "Lot_C2.pdf"}, Directory.GetFiles(Dir, "Lot_*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            ' Skip(1) drops the header line.
            Assert.Equal({"C2;99"}, File.ReadAllLines(Path.Combine(Dir, "Lot_C2.pdf")).Skip(1))
            Assert.Equal(2, smtp.Messages.Count)
            Assert.Equal("Lot,Lot", Journal())
        End Using
    End Sub

    <Fact>
    Public Sub AReportFileRunsItsExportsExceptThoseInASequence()
        ' E3 and E2 are in the schedule's sequence, so executing the report file runs only E1.
        Dim c = NewTask({"E1", "E2", "E3"}, {"E3", "E2"})
        Dim oFile As New clsFileRPT(c(1).ToString, AdocnParams, Win)
        oFile.Load()
        oFile.Execute()
        Assert.Equal("E1", Journal())
        Assert.Equal({"E1_C1.pdf"}, Directory.GetFiles(Dir, "E*").Select(Function(f) Path.GetFileName(f)))
        ' An export built with only its code loads itself before it runs.
        Call New clsExport(c(3).ToString, AdocnParams, Win).Execute()
        ' Executed directly, E2 runs even though it belongs to a sequence.
        Assert.Equal("E1,E2", Journal())
    End Sub

    <Fact>
    Public Sub ADueScheduleRunsItsSequenceInOrderAndANotDueOneNothing()
        Dim c = NewTask({"E1", "E2", "E3"}, {"E3", "E2"})
        ' c(4) is E3, the first step. Its two-second delay must hold E2 back.
        Sql("UPDATE ""Sequences"" SET ""Delays"" = 2 WHERE ""CRExportCode"" = ?", c(4))
        Dim Planif = Function()
                         Dim p As New clsPlanif(c(5).ToString, AdocnParams, Win)
                         p.Load()
                         p.Execute()
                         ' Each call returns LastExecution and DateRunningExecution as text, with
                         ' 'NULL' when the latter is empty, so two runs can be compared.
                         Return Sql("SELECT CAST(""LastExecution"" AS varchar) || '|' || COALESCE(CAST(""DateRunningExecution"" AS varchar), 'NULL') FROM ""Planifications"" WHERE ""Code"" = ?", c(5)).ToString
                     End Function
        Dim sRun As String = Planif()
        Assert.Equal("E3,E2", Journal())
        ' E2 starts after E3's delay: its log comes at least 2 s after E3's.
        Assert.True(CDbl(Sql("SELECT EXTRACT(EPOCH FROM MAX(""ExportDateTime"") - MIN(""ExportDateTime"")) FROM ""Logs"" WHERE ""CRExportCode"" IN (?, ?)", c(3), c(4))) >= 2)
        ' DateRunningExecution is cleared once the run ends.
        Assert.EndsWith("|NULL", sRun)
        Assert.InRange(CDate(sRun.Split("|"c)(0)), Now.AddMinutes(-1), Now)
        ' A second run within the five-minute interval changes neither timestamp nor the journal.
        Assert.Equal(sRun, Planif())
        Assert.Equal("E3,E2", Journal())
    End Sub

    <Fact>
    Public Sub TasksRunInLineAndAllOnThreads()
        ' Removing all tasks leaves only the two below for executeAll.
        Sql("DELETE FROM ""Tasks""")
        Dim c1 = NewTask({"T1"}), c2 = NewTask({"T2"})
        Dim oTask As New clsTask(c1(0).ToString, AdocnParams, Win)
        oTask.Load()
        oTask.Execute()
        Assert.Equal("T1", Journal())
        executeAll(enExecMode.ExecAll, AdocnParams)
        ' After the inline run, executeAll adds only T2, so T1 is not run twice.
        Assert.Equal("T1,T2", Journal())

        ' Clearing LastExecution makes both schedules due again. ExeInThread 1 makes executeAll
        ' return before they finish.
        Sql("UPDATE ""Planifications"" SET ""LastExecution"" = NULL; UPDATE ""Config"" SET ""ExeInThread"" = 1; DELETE FROM journal")
        executeAll(enExecMode.ExecAll, AdocnParams)
        ' The loop polls up to 300 times at 100 ms, about 30 s, until every schedule has run and
        ' none is marked running.
        For i As Integer = 1 To 300
            If CLng(Sql("SELECT COUNT(*) FROM ""Planifications"" WHERE ""LastExecution"" IS NULL OR ""DateRunningExecution"" IS NOT NULL")) = 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Sorting is needed because threaded tasks may finish in either order.
        Assert.Equal({"T1", "T2"}, Journal().Split(","c).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub CommandLineExportsMailsPrintsOrPreviews()
        ' This is the logged command with the real password. Each case appends one destination
        ' switch.
        Dim sCmd As String = """" & Rpt & """ /mode:B1H /setserver:127.0.0.1:" & Port & " /setdb:b1runtests /setlogin:b1 /setpassword:b1 /setparm:Client=C1"
        Dim sOut As String = Path.Combine(Dir, "ligne.pdf")
        Dim said As List(Of String) = Nothing
        Dim Main = Function(pCommand As String)
                       Dim eRet As modMaster.enRetourMain
                       ' said collects the dialogs shown while main runs.
                       said = AnswerDialogs(Sub() eRet = modMaster.main(pCommand))
                       Return eRet
                   End Function
        Assert.Equal(modMaster.enRetourMain.NeedToStopApp, Main(sCmd & " /exportto:""" & sOut & """"))
        Assert.Equal({"client;montant", "C1;10", "C1;25"}, File.ReadAllLines(sOut))
        Using smtp As New SmtpReceiver
            SetSmtp(smtp.Port)
            Assert.Equal(modMaster.enRetourMain.NeedToStopApp, Main(sCmd & " /mailto:ligne@test.local"))
            Assert.Contains("RCPT TO:<ligne@test.local>", smtp.Messages.Single)
        End Using
        Assert.Equal(modMaster.enRetourMain.NeedToStopApp, Main(sCmd & " /printto:Ligne /nb:3"))
        Assert.Equal(3, Spool("Ligne").Length)

        ' An unknown parameter returns NeedFrmMaster and shows exactly one dialog, equal to
        ' LastErrorString.
        Assert.Equal(modMaster.enRetourMain.NeedFrmMaster, Main(sCmd & " /setparm:Inconnu=1 /exportto:""" & sOut & """"))
        Assert.Equal({CrystalBox_Viewer.LastErrorString}, said)
        Assert.StartsWith("Impossible d'attribuer la valeur '1' au paramètre Inconnu", said(0))

        ' With no destination, the command opens a preview: DontNeedFrmMaster and no dialog.
        ' PreviewRows sets f and counts C1's two rows, and the form is closed on its own thread
        ' through Invoke.
        Assert.Equal(modMaster.enRetourMain.DontNeedFrmMaster, Main(sCmd))
        Assert.Empty(said)
        Dim f As Form = Nothing
        Assert.Equal(2, PreviewRows(f))
        f.Invoke(Sub() f.Close())
    End Sub

    <Fact>
    Public Sub FormattedSearchesAreInstalledOnce()
        ' The test requires Connect on the RUNTESTS company to return 0 before installing.
        Dim oComp As SAPbobsCOM.Company = GetGeneralSetting.DBItem("RUNTESTS").GetDICompany
        Assert.Equal(0, oComp.Connect)
        LorriNo.SBOTools.SBOcomp = oComp
        ' The state lists categories, queries and their form/item/column links as name=key,
        ' sorted, so two installs can be compared as one string.
        Dim State = Function() Sql("SELECT string_agg(x, ' ; ' ORDER BY x) FROM (SELECT ""CatName"" || '=' || ""CategoryId"" x FROM ""OQCN"" UNION ALL SELECT ""QCategory"" || ':' || ""QName"" || '=' || ""IntrnalKey"" FROM ""OUQR"" " &
                                    "UNION ALL SELECT ""FormID"" || '/' || ""ItemID"" || '/' || ""ColID"" || '=' || ""QueryId"" FROM ""CSHS"") t").ToString
        Assert.Empty(AnswerDialogs(Sub() CheckRFInstall(oComp)))
        Dim sFirst As String = State()
        Assert.Equal("1:ALERTE -> Erreurs d'exports du jour=2 ; 1:Planification \ Sequences \ Code=1 ; MG2S_B1CB_PA/gSeq/Export=1 ; SYMETIX_B1-CrystalBox=1", sFirst)
        ' A second install shows no dialog and leaves the state unchanged, so nothing is
        ' duplicated.
        Assert.Empty(AnswerDialogs(Sub() CheckRFInstall(oComp)))
        Assert.Equal(sFirst, State())
    End Sub

End Class
