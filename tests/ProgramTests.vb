Imports System.Data.Odbc
Imports System.IO
Imports System.Runtime.InteropServices
Imports B1_CrystalBox_Tools
Imports B1_CrystalBox_Tools.B1CrystalBox_Tools
Imports B1CrystalBox
Imports B1CrystalBox_Viewer
Imports IXVINOR_ClassLib.Objets
Imports Xunit

Public Class ProgramTests
    ''' <summary>
    ''' The settings key all the program's parts read, so the constructor's settings are the ones
    ''' the program sees.
    ''' </summary>
    Private Const App As String = "B1-CrystalBox"
    Private Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329")
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath, "b1progtests")
    ' A stand-in report of the company's users; the scheduler takes it by a \\server\share path.
    Private Shared ReadOnly Rpt As String = Path.Combine(Dir, "utilisateurs.rpt")
    Private Shared ReadOnly RptUNC As String = "\" & Rpt.Replace("/", "\")
    ''' <summary>
    ''' The same server as the company schema, reached through ODBC to set up and check the
    ''' parameter base directly.
    ''' </summary>
    Private Shared ReadOnly Odbc As String = "Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=" & Port & ";Database=b1;Uid=b1;Pwd=b1"
    ''' <summary>
    ''' Used with reflection to reach non-public instance members of the windows.
    ''' </summary>
    Private Const NP As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this shared flag lets the company schema be
    ''' created only once per run.
    ''' </summary>
    Private Shared _Company As Boolean = False

    ' Settings as after a first start (PostgreSQL as the HANA server), an empty parameter base, the
    ' company b1progtests as connection "PROGTESTS" and as the viewer's logon.
    Public Sub New()
        GlobalSaveSetting(App, "Planification", "SQLServer", "127.0.0.1:" & Port)
        GlobalSaveSetting(App, "Planification", "ServerType", "HANA")
        GlobalSaveSetting(App, "Planification", "SQLShared", False)
        GlobalSaveSetting(App, "Planification", "SQLLogin", "b1")
        GlobalSaveSetting(App, "Planification", "SQLPass", StrCrypt("b1", K))
        ' Each entry is "name=value" split on "=": "tBase=b1progtests" stores b1progtests under
        ' tBase.
        For Each kv As String In {"cReplaceLogin=True", "cDefaultMode=B1H", "tServer=127.0.0.1:" & Port, "tBase=b1progtests", "tLogin=b1", "tPassword=b1"}
            GlobalSaveSetting(App, "Params", kv.Split("="c)(0), kv.Split("="c)(1))
        Next
        ' The parameter schema is dropped and rebuilt for each test, so no test sees another's
        ' tasks or settings.
        Init()
        Sql("DROP SCHEMA IF EXISTS ""MG2S_CrystalParams"" CASCADE")
        CheckInstall()
        Sql("INSERT INTO ""Config""(""Code"", ""EmailSupport"", ""ExeInThread"") VALUES(1, '', 0)")
        ' The menu's init is not run here: it would read the test runner's command line.
        modMaster.Initialized = True
        If Not _Company Then
            Process.Start(New ProcessStartInfo("bash", "stubs/pg.sh company b1progtests") With {.UseShellExecute = False, .WorkingDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..")}).WaitForExit()
            _Company = True
        End If
        ' The connection list holds one company, PROGTESTS, with passwords encrypted by the same
        ' key K the program decrypts with.
        Sql("UPDATE ""Cnx"" SET ""GeneralSettings"" = '<GeneralSettings><DB name=""PROGTESTS"" Server=""127.0.0.1:" & Port & """ ServerType=""dst_HANADB"" CompanyDB=""b1progtests"" DBLogin=""b1"" DBPassword=""" & StrCrypt("b1", K) & """ B1User=""manager"" B1Password=""" & StrCrypt("manager", K) & """ /></GeneralSettings>' WHERE ""Code"" = 1")
        ' The work folder is emptied and recreated with an out folder for exports.
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Path.Combine(Dir, "out"))
        ' The report file has a PARAM line declaring the string Super, then a query that uses
        ' {?Super}. Run with Super=N, it lists the two users who are not superusers.
        File.WriteAllText(Rpt, "PARAM Super;String;0" & vbLf & "SELECT ""USER_CODE"", ""E_Mail"" FROM ""OUSR"" WHERE ""SUPERUSER"" = {?Super} ORDER BY ""USER_CODE""")
        File.WriteAllText(Path.Combine(Dir, "tous.rpt"), "SELECT ""USER_CODE"" FROM ""OUSR""")
        File.WriteAllText(Path.Combine(Dir, "annexe.txt"), "annexe")
        ' Printing writes its copies under this folder, in a subfolder per printer, where the
        ' tests count them.
        Environment.SetEnvironmentVariable("PRINTER_SPOOL", Path.Combine(Dir, "spool"))
    End Sub

    ''' <summary>
    ''' Each call opens its own connection, sets the parameter schema as search_path and returns the
    ''' first column of the first row.
    ''' </summary>
    Private Shared Function Sql(pSQL As String) As Object
        Using cn As New OdbcConnection(Odbc)
            cn.Open()
            Call New OdbcCommand("SET search_path TO ""MG2S_CrystalParams""", cn).ExecuteNonQuery()
            Return New OdbcCommand(pSQL, cn).ExecuteScalar
        End Using
    End Function

    ' A control or menu item of a window by its name (declared Friend).
    Private Shared Function P(f As Object, pName As String) As Object
        ' GetValue throws when no member has that name, so a misspelt control fails the test at
        ' once.
        Return f.GetType.GetProperty(pName, NP).GetValue(f)
    End Function

    ' A handler no visible control reaches (a drop-down opening, a hidden button).
    Private Shared Sub Handler(f As Object, pName As String)
        ' The handler is called with the window as sender and empty event arguments.
        f.GetType.GetMethod(pName, NP).Invoke(f, {f, EventArgs.Empty})
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        ' Flattens the control tree depth-first, each control before its children.
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(AllControls(k)))
    End Function

    ' Mono's file dialog: the file name shown, then pFile typed in and "Open" pressed.
    Private Shared Function OpenInDialog(f As Form, pFile As String) As String
        ' The first drop-down style combo box is taken as the file name box. Its text is returned
        ' before the new name is typed over it.
        Dim cb As ComboBox = AllControls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
        OpenInDialog = cb.Text
        cb.Text = pFile
        AllControls(f).OfType(Of Button).First(Function(b) b.Text.Contains("Open")).PerformClick()
    End Function

    ' The main window as the start shows it with no command (the init reveals it).
    Private Shared Function ShowMenu() As frmMenuPrincipal
        Dim f As New frmMenuPrincipal
        Assert.Empty(AnswerDialogs(Sub() f.Show()))
        f.ShowInTaskbar = True
        Return f
    End Function


    <Fact>
    Public Sub FirstStartCreatesTheParameterBaseThenGoesStraightToTheMenu()
        ' The parameter schema and the stored connection are removed, as on a machine where the
        ' program has never run.
        Sql("DROP SCHEMA ""MG2S_CrystalParams"" CASCADE")
        DeleteSetting(App, "Planification")
        Dim f As New frmMenuPrincipal, seen As New List(Of String)
        ' Every message box is answered Yes, which accepts creating the base. The connection
        ' window is filled with the PostgreSQL server as HANA and confirmed, after the server name
        ' it first proposes is recorded.
        Dim said = AnswerDialogs(Sub() f.Show(),
            Sub(w)
                If Not TypeOf w Is frmPlanifCnxSQL Then Return
                seen.Add(P(w, "tServerName").Text)
                P(w, "tServerName").Text = "127.0.0.1:" & Port
                P(w, "cbServerType").Text = "HANA"
                P(w, "cbCnxSec").Checked = False
                P(w, "tbLog").Text = "b1"
                P(w, "tbPass").Text = "b1"
                P(w, "Button1").PerformClick()
            End Sub, DialogResult.Yes)
        f.ShowInTaskbar = True
        Assert.Equal({"localhost"}, seen)
        ' The question, then the confirmation; no other message appears.
        Assert.Equal({"La base de paramétrage pour le planificateur de Crystal Report n'est pas créée." & vbCrLf & "Voulez-vous la créer ?", "La base de paramétrage a été créée."}, said)
        Assert.Equal("HANA", GlobalGetSetting(App, "Planification", "ServerType", ""))
        Dim g As frmMenuPrincipal = ShowMenu()
        ' RunMode is saved and restored around main, so later tests start with the mode the
        ' constructor left.
        Dim m As CrystalBox_Viewer.enRunMode = modMaster.RunMode
        ' A blank command in automatic mode asks for the main window.
        Assert.Equal(modMaster.enRetourMain.NeedFrmMaster, modMaster.main(" ", CrystalBox_Viewer.enRunMode.ModeAuto))
        modMaster.RunMode = m
        f.Hide() : g.Hide()
    End Sub

    <Fact>
    Public Sub OpenReportRemembersTheLastFileAndPreviewsItsRows()
        ' Stored last folder and file, so the open dialog first shows utilisateurs.rpt; the test
        ' then opens tous.rpt instead.
        GlobalSaveSetting(App, "Last", "InitialDirectory", Dir)
        GlobalSaveSetting(App, "Last", "FileName", Rpt)
        Dim f As frmMenuPrincipal = ShowMenu(), shown As String = "", rows As Integer = -1, closed As Boolean = False
        Dim said = AnswerDialogs(Sub()
                P(f, "bOuvrir").PerformClick()
                ' Messages are pumped for up to 20 seconds until the preview has been read and
                ' closed.
                Dim t As Date = Now.AddSeconds(20)
                While Not closed AndAlso Now < t : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
            End Sub,
            Sub(w)
                If w.GetType.Name = "DialogForm" Then
                    shown = OpenInDialog(w, Path.Combine(Dir, "tous.rpt"))
                ElseIf w.Text = "Aperçu" Then
                    ' The grid is read and the window closed through Invoke, on the thread that
                    ' owns the preview.
                    w.Invoke(Sub()
                                 rows = CType(AllControls(w).OfType(Of DataGridView).First.DataSource, DataTable).Rows.Count
                                 w.Close()
                             End Sub)
                    closed = True
                End If
            End Sub)
        Assert.Empty(said)
        Assert.Equal("utilisateurs.rpt", shown)
        ' tous.rpt has no parameter, so every OUSR user is listed: manager, user1 and user2.
        Assert.Equal(3, rows)
        ' The file just opened becomes the remembered last file.
        Assert.Equal(Path.Combine(Dir, "tous.rpt"), GlobalGetSetting(App, "Last", "FileName", ""))
        f.Hide()
    End Sub

    ' The window a menu button opens (a T), read by pRead while it is open, then closed.
    Private Shared Function FromMenu(Of T As Form)(pButton As String, pRead As Func(Of Form, String)) As String
        Dim f As frmMenuPrincipal = ShowMenu(), s As String = Nothing
        ' Only a window of type T is read and then closed; any other window is left alone.
        Assert.Empty(AnswerDialogs(Sub() P(f, pButton).PerformClick(), Sub(w) If TypeOf w Is T Then s = pRead(w) : w.Close()))
        ' Only hidden: under Mono a disposed window whose handle was recreated still gets messages.
        f.Hide()
        Return s
    End Function

    <Fact>
    Public Sub SettingsWindowOkAlsoStoresTheSmtpSettingsInParamsSMTP()
        FromMenu(Of frmParams)("bParametres", Function(w)
                P(w, "tServeurSMTP").Text = "smtp.progtests:2525"
                P(w, "tExpediteur").Text = "menu@test.local"
                P(w, "bOk").PerformClick()
                Return ""
            End Function)
        ' The settings window writes its SMTP server and sender into row 1 of ParamsSMTP.
        Assert.Equal("smtp.progtests:2525|menu@test.local", Sql("SELECT ""Server"" || '|' || ""Sender"" FROM ""ParamsSMTP"" WHERE ""Code"" = 1"))
    End Sub

    <Fact>
    Public Sub AboutShowsTheReportRuntimeFound()
        Dim s As String = FromMenu(Of frmAPropos)("bAPropos", Function(w) w.Text & "|" & P(w, "TextBoxDescription").Text)
        Assert.StartsWith("À propos de B1-CrystalBox|", s)
        Assert.Contains("RunTime CrystalReports installé : Version 13", s)
    End Sub

    <Fact>
    Public Sub GuideOpens()
        Assert.Equal("Guide d'utilisation", FromMenu(Of frmGuide)("bGuide", Function(w) w.Text))
    End Sub

    <Fact>
    Public Sub OdbcConnectionListAddsReadsAndDeletesByKey()
        Assert.Equal(ConnectionState.Open, New clsConnexion(Odbc).getStateCnx)
        Dim l As New clsConnexions
        ' A key that is already present is refused, and deleting a key that is gone returns False.
        Assert.True(l.Add("pg", Odbc))
        Assert.False(l.Add("pg", Odbc))
        Assert.True(l.Delete("pg"))
        Assert.False(l.Delete("pg"))
    End Sub

    ' The program started from a command line (same settings); its exit code.
    Private Shared Function RunProgram(pArgs As String, ParamArray pCloseWindows() As String) As Integer
        ' The program's own assembly runs under mono with the given arguments, in a separate
        ' process.
        Using pr As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(frmPlanif).Assembly.Location & """ " & pArgs) With {.UseShellExecute = False})
            ' Each named window must be found and asked to close before the exit is awaited.
            For Each w As String In pCloseWindows : Assert.True(CloseXWindow(w)) : Next
            ' After 60 seconds the process is killed, and -1 stands for a program that never
            ' ended.
            If Not pr.WaitForExit(60000) Then pr.Kill()
            Return If(pr.HasExited, pr.ExitCode, -1)
        End Using
    End Function

    <Fact>
    Public Sub CommandLineExportsMailsPrintsOrPreviewsThenEnds()
        ' The report path in backslash form, quoted, followed by the value N for its Super
        ' parameter.
        Dim sRpt As String = """" & Rpt.Replace("/", "\") & """ /setparm:Super=N ", sOut As String = Path.Combine(Dir, "out", "cmd.pdf")
        Using smtp As New SmtpReceiver
            ' Exports and mails take the SMTP settings stored by the settings window.
            Sql("DELETE FROM ""ParamsSMTP""; INSERT INTO ""ParamsSMTP""(""Code"", ""Server"", ""UseSSL"", ""Auth"", ""Login"", ""Password"", ""Sender"") VALUES(1, '127.0.0.1:" & smtp.Port & "', 0, 0, '', '', 'cmd@test.local')")
            Assert.Equal(0, RunProgram(sRpt & "/exportto:""" & sOut.Replace("/", "\") & """"))
            ' The export holds a header line, then the two users who are not superusers.
            Assert.Equal({"USER_CODE;E_Mail", "user1;user1@example.com", "user2;user2@example.com"}, File.ReadAllLines(sOut))
            Assert.Equal(0, RunProgram(sRpt & "/mailto:compta@test.local"))
            ' Exactly one message reached the receiver, addressed to the recipient given.
            Assert.Contains("To: compta@test.local", smtp.Messages.Single)
        End Using
        ' /nb:2 prints two copies, which become two files in the Bureau spool folder.
        Assert.Equal(0, RunProgram(sRpt & "/printto:Bureau /nb:2"))
        Assert.Equal(2, Directory.GetFiles(Path.Combine(Dir, "spool", "Bureau")).Length)
        ' Only a report: its preview shows, and closing it ends the program.
        Assert.Equal(0, RunProgram(sRpt, "Aper"))
    End Sub

    <Fact>
    Public Sub WithoutTheParameterBaseTheSchedulerAndTheMenuCloseAtOnce()
        ' The scheduler, opened while the connection already made is still at hand: nothing more runs.
        Assert.NotNull(AdocnParams)
        ' Nothing listens on port 1, so the parameter base can't be reached.
        GlobalSaveSetting(App, "Planification", "SQLServer", "127.0.0.1:1")
        Dim f As New frmPlanif
        ' The licence warning, the offer to create the base (answered by default), then the report
        ' that creation failed.
        Assert.Equal({"Veuillez vérifier votre licence B1-CrystalBox", "La base de paramétrage pour le planificateur de Crystal Report n'est pas créée." & vbCrLf & "Voulez-vous la créer ?", "La base de données ne s'est pas créée !"}, AnswerDialogs(Sub() f.Show()))
        ' The parameter base stays untouched: no SMTP settings were written.
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM ""ParamsSMTP""")))
        ' The program with a command: the same two answers, then it ends without running the command.
        Assert.Equal(0, RunProgram("""" & Rpt.Replace("/", "") & """ /setparm:Super=N /exportto:""" & Path.Combine(Dir, "out", "cmd.pdf").Replace("/", "") & """", "Installation", "B1CrystalBoxTools"))
    End Sub

    ' Closes another process's window (title starting with pTitle) as a window manager does.
    Private Declare Function XOpenDisplay Lib "libX11" (s As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11" (d As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11" (d As IntPtr, w As IntPtr, ByRef r As IntPtr, ByRef p As IntPtr, ByRef c As IntPtr, ByRef n As Integer) As Integer
    Private Declare Function XFetchName Lib "libX11" (d As IntPtr, w As IntPtr, ByRef s As IntPtr) As Integer
    Private Declare Function XInternAtom Lib "libX11" (d As IntPtr, s As String, b As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11" (d As IntPtr, w As IntPtr, b As Boolean, m As IntPtr, ByRef e As XClientMessageEvent) As Integer
    Private Declare Function XFlush Lib "libX11" (d As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11" (d As IntPtr) As Integer
    ''' <summary>
    ''' Seven header fields, each taking 8 bytes on 64-bit with padding, plus 17 pointer slots make
    ''' 192 bytes. That is the size of X's 24-long event union, which XSendEvent reads in full.
    ''' </summary>
    Private Structure XClientMessageEvent
        Public type As Integer, serial As IntPtr, send_event As Integer, display As IntPtr, window As IntPtr, message_type As IntPtr, format As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Public data As IntPtr()
    End Structure

    Private Shared Function CloseXWindow(pTitle As String) As Boolean
        Dim d As IntPtr = XOpenDisplay(IntPtr.Zero), r, pa, ch, s As IntPtr, n As Integer
        Try
            ' The window is sought up to 300 times, 100 ms apart, about 30 seconds, since the
            ' other process may still be starting.
            For i As Integer = 1 To 300
                ' Only the root window's direct children, the top-level windows, are searched.
                XQueryTree(d, XDefaultRootWindow(d), r, pa, ch, n)
                For j As Integer = 0 To n - 1
                    Dim w As IntPtr = Marshal.ReadIntPtr(ch, j * IntPtr.Size)
                    If XFetchName(d, w, s) = 0 OrElse Not Marshal.PtrToStringAnsi(s).StartsWith(pTitle) Then Continue For
                    ' Type 33 is X's ClientMessage event; format 32 makes the data read as longs.
                    Dim e As New XClientMessageEvent With {.type = 33, .window = w, .message_type = XInternAtom(d, "WM_PROTOCOLS", False), .format = 32, .data = New IntPtr(16) {}}
                    ' WM_DELETE_WINDOW in the first long is the close request a window manager
                    ' sends when its close button is pressed.
                    e.data(0) = XInternAtom(d, "WM_DELETE_WINDOW", False)
                    XSendEvent(d, w, False, IntPtr.Zero, e)
                    XFlush(d)
                    Return True
                Next
                Threading.Thread.Sleep(100)
            Next
            Return False
        Finally
            XCloseDisplay(d)
        End Try
    End Function

    ' A click on a button (its tab brought to the front first); what the messages said.
    Private Shared Function Click(f As Object, pName As String, Optional pAnswer As Action(Of Form) = Nothing) As List(Of String)
        ' The button's parents are walked up to its tab page, which is brought to the front.
        ' PerformClick does nothing on a button that can't be selected, as on a hidden tab.
        Dim pg As Control = TryCast(P(f, pName), Control)
        While pg IsNot Nothing AndAlso Not TypeOf pg Is TabPage : pg = pg.Parent : End While
        If pg IsNot Nothing Then CType(pg.Parent, TabControl).SelectedTab = pg
        Return AnswerDialogs(Sub() P(f, pName).PerformClick(), pAnswer)
    End Function

    ' Selecting a node first saves what the window shows (as a user leaving it does).
    Private Shared Function Sel(tv As TreeView, pKey As String) As List(Of String)
        ' Find searches all levels and the first match is taken; a key with no node throws.
        ' Changing the selection runs the window's selection handlers, whose messages are
        ' returned.
        Return AnswerDialogs(Sub() tv.SelectedNode = tv.Nodes.Find(pKey, True)(0))
    End Function

    Private Shared Function Dlg(pFile As String) As Action(Of Form)
        Return Sub(w) If w.GetType.Name = "DialogForm" Then OpenInDialog(w, pFile)
    End Function

    Private Shared Function CountNodes(pNodes As TreeNodeCollection, pKind As String) As Integer
        ' A node's kind is the first letter of its name, so counting by that letter counts the
        ' tasks, files, exports or schedules at every depth.
        Return pNodes.Cast(Of TreeNode).Sum(Function(n) If(n.Name.StartsWith(pKind), 1, 0) + CountNodes(n.Nodes, pKind))
    End Function

    Private Shared Sub CloseScheduler(f As frmPlanif)
        ' The timer is stopped first, so no tick runs against the closing window.
        P(f, "Timer1").Enabled = False
        f.Close()
    End Sub

    <Fact>
    Public Sub SchedulerOpensUnderTheRefusedLicenceAndKeepsServiceAndConnectionSettings()
        ' The task and its schedule are saved with their own objects; setting DateRunningExecution
        ' marks the schedule as running.
        Dim iTask As Integer = New clsTask("", AdocnParams, enExecMode.Win) With {.Name = "En cours"}.Save()
        Call New clsPlanif("", AdocnParams, enExecMode.Win) With {.TaskCode = iTask, .ExecMode = 1, .Value1 = 5, .UnitValue1 = "Minutes"}.Save()
        Sql("UPDATE ""Planifications"" SET ""DateRunningExecution"" = now()")
        Dim f As New frmPlanif
        ' Only the licence warning is shown; the window still opens.
        Assert.Equal({"Veuillez vérifier votre licence B1-CrystalBox"}, AnswerDialogs(Sub() f.Show()))
        Assert.False(P(f, "cbCnxType").Enabled)
        ' A task's node is named "T" followed by its code; its first child shows the 5-minute
        ' schedule.
        Assert.Equal("Toutes les 5 Minutes", CType(P(f, "tvTache"), TreeView).Nodes("T" & iTask).Nodes(0).Text)
        ' Service: status unknown here, start refused by the licence, stop clears the running marks then finds no service.
        f.MajEtatService()
        Assert.NotNull(P(f, "StatutService").Image)
        ' The start button yields a single message reading "1".
        Assert.Equal({"1"}, Click(f, "bDemarrer"))
        Assert.StartsWith("ERREUR : ", Click(f, "bArreter").Single)
        ' Stopping clears every running mark even though no service is found.
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM ""Planifications"" WHERE ""DateRunningExecution"" IS NOT NULL")))
        P(f, "cbService_ExeInThread").Checked = True
        Assert.Empty(Click(f, "bParamsService", Sub(w)
                If w.Text <> "Paramètres du service" Then Return
                w.Controls.OfType(Of TextBox).First.Text = "support@test.local"
                CType(w.AcceptButton, Button).PerformClick()
            End Sub))
        ' The service settings window stores the support address, and the checked box is stored as
        ' ExeInThread 1.
        Assert.Equal("support@test.local|1", Sql("SELECT ""EmailSupport"" || '|' || ""ExeInThread"" FROM ""Config"" WHERE ""Code"" = 1"))
        ' A connection added in the connection settings window is offered to exports.
        Assert.Empty(Click(f, "ParamétrageDesConnexionsToolStripMenuItem", Sub(w)
                If w.Text <> "Paramétrage des connexions" Then Return
                ' The row holds the name, server, server type, company, database login and
                ' password, then the B1 user and password.
                w.Controls.OfType(Of DataGridView).First.Rows.Add("AUTRE", "127.0.0.1:" & Port, "dst_HANADB", "b1progtests", "b1", "b1", "manager", "manager")
                CType(w.AcceptButton, Button).PerformClick()
            End Sub))
        Assert.Equal({"PROGTESTS", "AUTRE"}, CType(P(f, "cbDatabase"), ComboBox).Items.Cast(Of String))
        CloseScheduler(f)
    End Sub

    <Fact>
    Public Sub SchedulerTreeStaysUsableAfterAFailedRebuildSelectionOrConnection()
        Dim iA As Integer = New clsTask("", AdocnParams, enExecMode.Win) With {.Name = "A"}.Save()
        Dim iB As Integer = New clsTask("", AdocnParams, enExecMode.Win) With {.Name = "B"}.Save()
        Dim iC As Integer = New clsTask("", AdocnParams, enExecMode.Win) With {.Name = "C"}.Save()
        ' The schedule's date is 31/02/2030, which does not exist, so loading the tree fails.
        Sql("INSERT INTO ""Planifications""(""TaskCode"", ""ExecMode"", ""Value1"", ""EachMode"", ""Value2"", ""Hour2"") VALUES(" & iB & ", 2, -1, 0, '31/02/2030', '07:45')")
        ' The only connection now points at port 1, where nothing answers.
        Sql("UPDATE ""Cnx"" SET ""GeneralSettings"" = '<GeneralSettings><DB name=""ABSENTE"" Server=""127.0.0.1:1"" ServerType=""dst_HANADB"" CompanyDB=""absente"" DBLogin=""b1"" DBPassword=""" & StrCrypt("b1", K) & """ B1User=""manager"" B1Password=""" & StrCrypt("manager", K) & """ /></GeneralSettings>' WHERE ""Code"" = 1")
        Dim f As New frmPlanif, tv As TreeView = P(f, "tvTache")
        ' A schedule with a date that is no date: the rebuild fails, the tree still shows.
        Assert.Contains(AnswerDialogs(Sub() f.Show()), Function(m) m.StartsWith("LoadParams : "))
        Assert.True(tv.Visible)
        ' The tree shown while loading is hidden again after the failure.
        Assert.False(CType(P(f, "tvTacheWait"), TreeView).Visible)
        ' The bad schedule is removed so the following rebuilds succeed.
        Sql("DELETE FROM ""Planifications""")
        Assert.Empty(Sel(tv, "T" & iA))
        ' A task deleted meanwhile (by another user): its node is gone after the rebuild.
        Sql("DELETE FROM ""Tasks"" WHERE ""Code"" = " & iC)
        ' Task C's node is still in the tree but its row is gone, so selecting it reports an error
        ' from the selection handler.
        Assert.StartsWith("tvTache_AfterSelect : ", Sel(tv, "T" & iC).Single)
        Sel(tv, "T" & iB)
        Assert.Equal("B", P(f, "tbTasksName").Text)
        ' A company that can't be reached: the error shows, the tree can still be left.
        Assert.StartsWith("cbDatabase_SelectedIndexChanged : ", AnswerDialogs(Sub() P(f, "cbDatabase").SelectedItem = "ABSENTE").Single)
        Assert.Empty(Sel(tv, "T" & iA))
        ' After the error, the selection can still move to task A.
        Assert.Equal("T" & iA, tv.SelectedNode.Name)
        CloseScheduler(f)
    End Sub

    <Fact>
    Public Sub SchedulerCreatesRunsDuplicatesAndDeletesEachKind()
        Using smtp As New SmtpReceiver
            ' The window copies the viewer's SMTP settings into ParamsSMTP as it opens.
            GlobalSaveSetting(App, "Params", "tServeurSMTP", "127.0.0.1:" & smtp.Port)
            ' A second task, below the one made here: saves under the first must not load it.
            Call New clsTask("", AdocnParams, enExecMode.Win) With {.Name = "Tache B"}.Save()
            Dim f As New frmPlanif
            AnswerDialogs(Sub() f.Show())
            Dim tv As TreeView = P(f, "tvTache")
            Assert.Empty(Click(f, "bNewTache"))
            P(f, "tbTasksName").Text = "Envoi des utilisateurs"
            P(f, "mtbTimeOut").Text = "60"
            Assert.Empty(Click(f, "bEnr"))
            ' Node names are kept so each item can be selected again later.
            Dim sTask As String = tv.SelectedNode.Name
            ' A report file: only a \\server\share path that exists is taken.
            Assert.Empty(Click(f, "bNewFichier"))
            ' The dialog gives a local path, which is refused for not being a network path.
            Assert.StartsWith("Le chemin spécifié n'est pas un chemin vers un dossier réseau", Click(f, "bParRPT", Dlg(Rpt)).Single)
            ' A network-form path to a file that does not exist is refused, and the box turns red.
            P(f, "tbCRFile").Text = RptUNC.Replace("utilisateurs", "absent")
            Assert.Equal({"Veuillez renseigner un chemin de fichier valide."}, Click(f, "bEnr"))
            Assert.Equal(Color.Red, P(f, "tbCRFile").BackColor)
            P(f, "tbCRFile").Text = RptUNC
            Assert.Empty(Click(f, "bEnr"))
            Dim sFile As String = tv.SelectedNode.Name
            ' Its export: connection, SAP users (OUSR), parameters, recipients, mail, file, printing, attachment, script.
            Assert.Empty(Click(f, "bNewExport"))
            P(f, "tbExportName").Text = "Utilisateurs"
            Assert.Equal({"Veuillez saisir la connexion de l'export."}, Click(f, "bEnr"))
            Assert.Equal(Color.Red, P(f, "cbDatabase").BackColor)
            ' Choosing the connection fills the SAP users and the report's parameters; no message
            ' is expected.
            Assert.Empty(AnswerDialogs(Sub() P(f, "cbDatabase").SelectedItem = "PROGTESTS"))
            Dim gUsers As DataGridView = P(f, "dgvUsersSAP"), gParams As DataGridView = P(f, "dgvParams"), gMails As DataGridView = P(f, "dgvemail")
            Assert.Equal({"manager", "user1", "user2"}, gUsers.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value)))
            ' Row 1 is user1, in the order the previous assert checked; its fourth cell is ticked.
            gUsers.Rows(1).Cells(3).Value = True
            Assert.Equal("Super", gParams.Rows(0).Cells(0).Value)
            gParams.Rows(0).Cells(1).Value = "N"
            P(f, "tbEmail").Text = "externe@test.local"
            Assert.Empty(Click(f, "bAddEmail"))
            ' The external address is ticked as a recipient in its second cell.
            gMails.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "externe@test.local").Cells(1).Value = True
            P(f, "tbMailSubject").Text = "Utilisateurs"
            P(f, "tbFicPath").Text = Path.Combine(Dir, "absent")
            Assert.Equal({"Veuillez saisir un chemin de dossier valide pour l'export."}, Click(f, "bEnr"))
            P(f, "tbFicPath").Text = Path.Combine(Dir, "out")
            P(f, "tbFicName").Text = "utilisateurs.pdf"
            P(f, "cbPrint").Checked = True
            P(f, "cbPrinter").Text = "Bureau"
            P(f, "mtbNbPrint").Text = "2"
            Assert.Empty(Click(f, "bAttachmentAdd", Dlg(Path.Combine(Dir, "annexe.txt"))))
            P(f, "cbIfRow").Checked = True
            P(f, "cbScriptOnSuccess").Checked = True
            ' The script run on success locks user2, which the OUSR check below reads back.
            P(f, "tbScriptOnSuccess").Text = "UPDATE ""OUSR"" SET ""Locked"" = 'Y' WHERE ""USER_CODE"" = 'user2'"
            Assert.Empty(Click(f, "bEnr"))
            Dim sExport As String = tv.SelectedNode.Name
            ' Leaving the export and coming back reloads it, so the values compared below are the
            ' saved ones.
            Assert.Empty(Sel(tv, sTask))
            Assert.Empty(Sel(tv, sExport))
            Assert.Equal({"utilisateurs.pdf", "N", "True", "True", "1"}, {P(f, "tbFicName").Text, gParams.Rows(0).Cells(1).Value, CStr(gUsers.Rows(1).Cells(3).Value), CStr(P(f, "cbIfRow").Checked), CStr(CType(P(f, "lvExpAttachment"), ListView).Items.Count)})
            Assert.Equal({"Exécution terminée"}, Click(f, "bExe"))
            Assert.Equal({"USER_CODE;E_Mail", "user1;user1@example.com", "user2;user2@example.com"}, File.ReadAllLines(Path.Combine(Dir, "out", "utilisateurs.pdf")))
            ' The single mail names user1's address and the external address and carries the
            ' attachment.
            Assert.True({"user1@example.com", "externe@test.local", "annexe.txt"}.All(AddressOf smtp.Messages.Single.Contains))
            Assert.Equal(2, Directory.GetFiles(Path.Combine(Dir, "spool", "Bureau")).Length)
            Assert.Equal("Y", Sql("SELECT ""Locked"" FROM b1progtests.""OUSR"" WHERE ""USER_CODE"" = 'user2'"))
            ' Schedules: an interval, then once / daily / weekly (with a sequence) / monthly.
            Assert.Empty(Sel(tv, sTask))
            Assert.Empty(Click(f, "bNewPlanif"))
            ' An empty interval is refused and its box turns red.
            Assert.Equal({"Veuillez saisir un nombre dans l'intervalle régulier."}, Click(f, "bEnr"))
            Assert.Equal(Color.Red, P(f, "mtbValue1").BackColor)
            P(f, "mtbValue1").Text = "15"
            ' The drop-down handler fills the units, which must exist before one is chosen.
            Handler(f, "cbUnitValue1_DropDown")
            P(f, "cbUnitValue1").SelectedItem = "Minutes"
            Assert.Empty(Click(f, "bEnr"))
            Assert.Equal("Toutes les 15 Minutes", tv.SelectedNode.Text)
            Dim sPlanif As String = tv.SelectedNode.Name
            ' The same fields are filled for every kind; each kind reads only its own. The
            ' expected node text follows: 14/07/2030 for once, and day 15 for monthly, all at
            ' 07h45.
            For Each m As String() In {({"Une fois", "Le 14/07/2030 à 07h45"}), ({"Chaque jour", "Tous les jours à 07h45"}), ({"Chaque semaine", "Toutes les semaines à 07h45"}), ({"Chaque mois", "Tous les mois le 15 à 07h45"})}
                Assert.Empty(Sel(tv, sTask))
                Assert.Empty(Click(f, "bNewPlanif"))
                P(f, "rbPlanif").Checked = True
                Handler(f, "cbEachMode_DropDown")
                P(f, "cbEachMode").SelectedItem = m(0)
                P(f, "dtpOneShot").Value = New Date(2030, 7, 14)
                P(f, "mtbHour2").Text = "07:45"
                P(f, "cbValue2").Text = "15"
                P(f, "cbMardi").Checked = True
                If m(0) = "Chaque semaine" Then
                    P(f, "cbSeq").Checked = True
                    ' A sequence row gets the file, the export and a delay of 5.
                    Dim g As DataGridView = P(f, "dgvSeq"), r As DataGridViewRow = g.Rows(g.Rows.Add())
                    ' As Mono's grid leaves a file and an export picked: the names shown.
                    Assert.Empty(AnswerDialogs(Sub()
                                                   r.Cells(0).Value = "utilisateurs.rpt"
                                                   r.Cells(1).Value = "Utilisateurs"
                                               End Sub))
                    r.Cells(2).Value = "5"
                End If
                Assert.Empty(Click(f, "bEnr"))
                Assert.Contains(m(1), tv.Nodes(sTask).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Next
            ' The single sequence stores the export's code, its node name without the first
            ' letter, with the delay: a code of 12 would give "12|5".
            Assert.Equal(sExport.Substring(1) & "|5", Sql("SELECT string_agg(""CRExportCode"" || '|' || ""Delays"", ',') FROM ""Sequences"""))
            ' Update, run, "Exécuter tous" (a hidden button).
            Assert.Empty(Sel(tv, sTask))
            P(f, "tbTasksName").Text = "Envoi des utilisateurs (modifiée)"
            Assert.Empty(Click(f, "bEnr"))
            Assert.Equal("Envoi des utilisateurs (modifiée)", tv.Nodes(sTask).Text)
            For Each k As String In {sTask, sPlanif, sFile}
                Assert.Empty(Sel(tv, k))
                Assert.Equal({"Exécution terminée"}, Click(f, "bExe"))
            Next
            ' The hidden button's handler is called directly and must show no message.
            Assert.Empty(AnswerDialogs(Sub() Handler(f, "bExeAll_Click")))
            ' Duplicate, then delete the copy, of each kind.
            For Each k As String In {sExport, sPlanif, sFile, sTask}
                Dim n As Integer = CountNodes(tv.Nodes, k.Substring(0, 1))
                Assert.Empty(Sel(tv, k))
                Assert.Empty(Click(f, "bDup"))
                Assert.Equal(n + 1, CountNodes(tv.Nodes, k.Substring(0, 1)))
                Assert.Empty(Click(f, "bSup"))
                Assert.Equal(n, CountNodes(tv.Nodes, k.Substring(0, 1)))
            Next
            CloseScheduler(f)
        End Using
    End Sub

End Class
