Imports System.Data.Odbc
Imports System.IO
Imports B1CrystalBox_Viewer
Imports Xunit

Public Class ViewerTests
    Private Const App As String = "B1-CrystalBox-ViewerTests"
    ''' <summary>
    ''' The folder is deleted and rebuilt by the constructor, so each test starts with only the two
    ''' report files written there.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath, "b1viewertests")
    ''' <summary>
    ''' The B1_PGPORT environment variable overrides the default; the same port serves the ODBC
    ''' setup below and the viewer's /setserver switch.
    ''' </summary>
    Private Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329")
    ' The model file comes before the first "/", so it is named with backslashes (MONO_IOMAP=all).
    Private Shared ReadOnly Rpt As String = """" & Path.Combine(Dir, "ventes.rpt").Replace("/", "\") & """ "
    ''' <summary>
    ''' The switches follow the quoted report path; each starts with a space so they can be appended
    ''' to Rpt or to another path string.
    ''' </summary>
    Private Shared ReadOnly Logon As String = " /mode:B1H /setserver:127.0.0.1:" & Port & " /setdb:viewertests /setlogin:b1 /setpassword:b1"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test: it resets the
    ''' folder, rewrites the reports, rebuilds the viewertests schema with rows C1/10, C1/25 and
    ''' C2/99, and puts the viewer in DLL mode.
    ''' </summary>
    Public Sub New()
        CrystalBox_Viewer.AppName = App
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        ' Each PARAM line declares a report parameter by name and type. The last line is the
        ' query, and {?Client} takes the /setparm:Client value, so C1 gives two rows ordered 10,
        ' then 25.
        File.WriteAllText(Path.Combine(Dir, "ventes.rpt"), "PARAM Client;String;0" & vbLf & "SELECT client, montant FROM ventes WHERE client = {?Client} ORDER BY montant")
        File.WriteAllText(Path.Combine(Dir, "regles.rpt"), "PARAM A;String;0" & vbLf & "PARAM B;String;0" & vbLf & "PARAM C;String;0" & vbLf &
                          "SELECT CAST({?A} AS varchar) AS a, CAST({?B} AS varchar) AS b, CAST({?C} AS varchar) AS c")
        ' DROP SCHEMA IF EXISTS ... CASCADE makes the setup repeatable. The table goes into schema
        ' viewertests, the name the tests pass as /setdb.
        Using cn As New OdbcConnection("Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=" & Port & ";Database=b1;Uid=b1;Pwd=b1;"), cmd As New OdbcCommand("DROP SCHEMA IF EXISTS viewertests CASCADE; CREATE SCHEMA viewertests; " &
                "CREATE TABLE viewertests.ventes (client varchar(10), montant int); INSERT INTO viewertests.ventes VALUES ('C1', 10), ('C1', 25), ('C2', 99)", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' Init runs after the report files and the data exist; later tests switch to ModeAuto and
        ' ModeService through the same call.
        CrystalBox_Viewer.Init(CrystalBox_Viewer.enRunMode.ModeDLL)
    End Sub

    ''' <summary>
    ''' Find with searchAll True also reaches controls nested in tab pages; indexing (0) throws if
    ''' the name is missing. The result is Object, so callers set Checked, Text or PerformClick
    ''' late-bound.
    ''' </summary>
    Private Shared Function Ctl(ByVal f As Form, ByVal pName As String) As Object
        Return f.Controls.Find(pName, True)(0)
    End Function

    <Fact>
    Public Sub SettingsWindowShowsAgainWhatWasSaved()
        Dim seenAgain As New List(Of String)
        ' The first opening fills every field and clicks OK, which saves them; the second opening
        ' starts a fresh window to read back what it shows.
        AnswerDialogs(Sub() frmParams.ShowFrmParams(),
                      Sub(f)
                          Ctl(f, "cReplaceLogin").Checked = True
                          Ctl(f, "tServer").Text = "127.0.0.1:" & Port
                          Ctl(f, "tBase").Text = "viewertests"
                          Ctl(f, "tLogin").Text = "b1"
                          Ctl(f, "tPassword").Text = "b1"
                          Ctl(f, "cDefaultMode").Text = "B1H"
                          Ctl(f, "tServeurSMTP").Text = "127.0.0.1"
                          ' The accented character and the slash check that the stored SMTP
                          ' password round-trips beyond plain ASCII.
                          Ctl(f, "tPasswordSMTP").Text = "sécret/1"
                          Ctl(f, "tExpediteur").Text = "viewer@test.local"
                          Ctl(f, "cFormatMail").Text = "PDF"
                          Ctl(f, "bOk").PerformClick()
                      End Sub)
        Dim p As CrystalBox_Viewer.clsParams = Nothing
        AnswerDialogs(Sub() p = frmParams.ShowFrmParams(),
                      Sub(f)
                          For Each s As String In {"tServer", "tBase", "tPassword", "cDefaultMode", "tPasswordSMTP", "tExpediteur", "cFormatMail"}
                              seenAgain.Add(Ctl(f, s).Text)
                          Next
                          ' Enabled is a Boolean added to a List(Of String), so it becomes "True";
                          ' it is enabled because cReplaceLogin was checked in the first pass.
                          seenAgain.Add(Ctl(f, "tLogin").Enabled)
                          f.Close()
                      End Sub)
        Assert.Equal({"127.0.0.1:" & Port, "viewertests", "b1", "B1H", "sécret/1", "viewer@test.local", "PDF", "True"}, seenAgain)
        ' The password is read through the accessor with the key argument App & "K.²", the same
        ' argument StoredLogon uses to write it.
        Assert.Equal("sécret/1", p.Mail_PasswordSMTP(App & "K.²"))
        Assert.True(p.SQL_REPLACECON)
        Assert.Equal("PDF", p.Mail_Format)
    End Sub

    <Fact>
    Public Sub TestMailFromSettingsWindowReachesTheServerOrWarns()
        ' The receiver listens on a loopback port that the system picks. The first pass points the
        ' settings at it, and the second pass leaves the server empty.
        Using smtp As New SmtpReceiver
            For Each sServer As String In {"127.0.0.1:" & smtp.Port, ""}
                Dim said = AnswerDialogs(Sub() frmParams.ShowFrmParams(),
                                         Sub(f)
                                             If TypeOf f Is frmParams Then
                                                 Ctl(f, "TabControl1").SelectedIndex = 1
                                                 Ctl(f, "tServeurSMTP").Text = sServer
                                                 Ctl(f, "tExpediteur").Text = "viewer@test.local"
                                                 ' BeginInvoke queues the click until pAnswer has
                                                 ' returned, so the timer callback is not held inside
                                                 ' the test-mail flow. The address prompt that
                                                 ' bTestMail opens is answered on a later tick by the
                                                 ' Else branch.
                                                 f.BeginInvoke(Sub()
                                                                   Ctl(f, "bTestMail").PerformClick()
                                                                   f.Close()
                                                               End Sub)
                                             Else
                                                 ' Any window other than frmParams is treated as the
                                                 ' address prompt: its first TextBox gets the
                                                 ' address, and its AcceptButton confirms it.
                                                 f.Controls.OfType(Of TextBox).First.Text = "support@test.local"
                                                 f.AcceptButton.PerformClick()
                                             End If
                                         End Sub)
                ' Each pass raises exactly one message box: the success text with a server, the
                ' warning without one.
                Assert.Equal(If(sServer = "", "Veuillez saisir un serveur SMTP !", "Message de test correctement envoyé à l'adresse de support"), said.Single)
            Next
            ' Only the first pass reaches the receiver, so exactly one message was stored; the
            ' empty-server pass sends nothing.
            Assert.Contains("Ceci est un message de test.", smtp.Messages.Single)
        End Using
    End Sub

    <Fact>
    Public Sub ExportFromCommandWritesTheRowsOrNothingWithIfrow()
        Dim sOut As String = Path.Combine(Dir, "c1.pdf")
        ' Despite the .pdf name, the export is semicolon-separated text: a header line, then the
        ' C1 rows in montant order.
        Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoExport(Rpt & Logon & " /setparm:Client=C1 /exportto:""" & sOut & """", False))
        Assert.Equal({"client;montant", "C1;10", "C1;25"}, File.ReadAllLines(sOut))
        ' ExportedFile keeps the path of the file the last export wrote.
        Assert.Equal(sOut, CrystalBox_Viewer.ExportedFile)
        Dim sNone As String = Path.Combine(Dir, "aucun.pdf")
        ' With /ifrow, a query that returns no rows gives NOROW, and no file is created.
        Assert.Equal(CrystalBox_Viewer.enExportStatut.NOROW, CrystalBox_Viewer.DoExport(Rpt & Logon & " /setparm:Client=ZZ /ifrow /exportto:""" & sNone & """", False))
        Assert.False(File.Exists(sNone))
    End Sub

    <Fact>
    Public Sub MailFromCommandArrivesWithTheReport()
        Using smtp As New SmtpReceiver
            ' The SMTP server, sender and format come from Params, not from the command; the
            ' server is given as host:port.
            CrystalBox_Viewer.Params.Mail_ServeurSMTP = "127.0.0.1:" & smtp.Port
            CrystalBox_Viewer.Params.Mail_Expediteur = "viewer@test.local"
            CrystalBox_Viewer.Params.Mail_Format = "PDF"
            ' /mailto without /exportto still exports to a file, whose path ExportedFile gives,
            ' and attaches that file to the mail.
            Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoExport(Rpt & Logon & " /setparm:Client=C2 /mailto:compta@test.local", False))
            Assert.Equal({"client;montant", "C2;99"}, File.ReadAllLines(CrystalBox_Viewer.ExportedFile))
            Assert.Contains("To: compta@test.local", smtp.Messages.Single)
            ' The attachment is named after the report file, with the extension taken from
            ' Mail_Format.
            Assert.Contains("name=ventes.pdf", smtp.Messages.Single)
            ' The whole Base64 text of the exported file must occur in the message, which ties the
            ' attachment to that file.
            Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(CrystalBox_Viewer.ExportedFile)), smtp.Messages.Single)
            ' Mailed again: the file of the first mail's attachment was closed.
            Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoExport(Rpt & Logon & " /setparm:Client=C2 /mailto:compta@test.local", False))
        End Using
    End Sub

    <Fact>
    Public Sub PrintFromCommandSendsTheCopiesToThePrinter()
        ' PRINTER_SPOOL redirects printing into this folder: each copy becomes a file in a
        ' subfolder named after the /printto printer, so /nb:2 yields two files.
        Environment.SetEnvironmentVariable("PRINTER_SPOOL", Dir)
        Try
            Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoPrint(Rpt & Logon & " /setparm:Client=C1 /printto:Compta /nb:2", False))
        Finally
            ' The variable is reset in Finally so other tests print normally.
            Environment.SetEnvironmentVariable("PRINTER_SPOOL", Nothing)
        End Try
        Dim copies = Directory.GetFiles(Path.Combine(Dir, "Compta"))
        Assert.Equal(2, copies.Length)
        Assert.Equal({"client;montant", "C1;10", "C1;25"}, File.ReadAllLines(copies(0)))
    End Sub

    <Fact>
    Public Sub PreviewShowsTheRowsAndTellsWhenClosedButNotInServiceMode()
        ' Preview_Ended is raised by the viewer, not on this test's call path, so a
        ' ManualResetEvent lets the test wait for it with a timeout.
        Dim ended As New Threading.ManualResetEvent(False)
        Dim h As CrystalBox_Viewer.Preview_EndedEventHandler = Sub() ended.Set()
        AddHandler CrystalBox_Viewer.Preview_Ended, h
        Try
            ' DoPreview returns OK once the preview is started. PreviewRows then polls the open
            ' forms and reads the grid through Invoke, so it finds the C1 rows: two.
            Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoPreview("", Rpt & Logon & " /setparm:Client=C1"))
            Dim f As Form = Nothing
            Assert.Equal(2, PreviewRows(f))
            ' WaitOne(0) tests the event without waiting: it must not be set while the window is
            ' still open.
            Assert.False(ended.WaitOne(0))
            f.Invoke(Sub() f.Close())
            Assert.True(ended.WaitOne(10000))
            ' A report with no logon can't run: the error is shown and the preview still ends.
            ended.Reset()
            ' With SQL_REPLACECON off and no logon switches, the report has no connection. The
            ' error appears as a message box, which AnswerDialogs closes and returns.
            CrystalBox_Viewer.Params.SQL_REPLACECON = False
            Assert.Equal({"DoPreview : Aucune connexion définie pour le rapport"}, AnswerDialogs(Sub()
                                                                                                    CrystalBox_Viewer.DoPreview("", Rpt & " /setparm:Client=C1")
                                                                                                    ' The loop waits up to 200 × 50 ms = 10 s, calling
                                                                                                    ' DoEvents so the AnswerDialogs timer on this thread
                                                                                                    ' can close the message box.
                                                                                                    For i As Integer = 1 To 200
                                                                                                        If ended.WaitOne(50) Then Exit For
                                                                                                        Application.DoEvents()
                                                                                                    Next
                                                                                                End Sub))
            Assert.True(ended.WaitOne(0))
        Finally
            ' Preview_Ended is Shared, so the handler is removed in Finally to keep it from firing
            ' in other tests.
            RemoveHandler CrystalBox_Viewer.Preview_Ended, h
        End Try
        ' In auto mode an empty command stands for the process command line: the file given is previewed with the stored logon.
        CrystalBox_Viewer.Init(CrystalBox_Viewer.enRunMode.ModeAuto)
        ' Sets the stored server, base, login and password to b1, with REPLACECON on, so the file
        ' given alone can connect.
        StoredLogon("b1")
        File.WriteAllText(Path.Combine(Dir, "tous.rpt"), "SELECT client, montant FROM ventes")
        ' tous.rpt declares no parameter and has no WHERE, so all three rows appear.
        Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoPreview(Path.Combine(Dir, "tous.rpt"), ""))
        Dim fAuto As Form = Nothing
        Assert.Equal(3, PreviewRows(fAuto))
        fAuto.Invoke(Sub() fAuto.Close())
        ' In service mode DoPreview is refused: it returns FAILED and sets LastErrorString.
        CrystalBox_Viewer.Init(CrystalBox_Viewer.enRunMode.ModeService)
        Assert.Equal(CrystalBox_Viewer.enExportStatut.FAILED, CrystalBox_Viewer.DoPreview("", Rpt & Logon & " /setparm:Client=C1"))
        Assert.Equal("Appel de DoPreview impossible en mode service.", CrystalBox_Viewer.LastErrorString)
    End Sub

    ''' <summary>Stored server and base (applied with pLogin when pReplace), with pLogin as the stored login.</summary>
    Private Shared Sub StoredLogon(ByVal pLogin As String, Optional ByVal pReplace As Boolean = True)
        ' Params is shared by the viewer, so these values persist into whichever test runs next.
        CrystalBox_Viewer.Params.SQL_REPLACECON = pReplace
        CrystalBox_Viewer.Params.SQL_AuthWin = False
        CrystalBox_Viewer.Params.SQL_SERVER = "127.0.0.1:" & Port
        CrystalBox_Viewer.Params.SQL_DB = "viewertests"
        CrystalBox_Viewer.Params.SQL_LOGIN = pLogin
        ' The password is written through the accessor with the same key argument that the
        ' settings test reads it with.
        CrystalBox_Viewer.Params.SQL_PASSWORD(App & "K.²") = pLogin
    End Sub

    <Fact>
    Public Sub AuthwinAloneLogsOnTrustedToTheStoredServerAndBase()
        ' The stored server and base are not applied by themselves; a stored login (one the server doesn't know) gives way to /authwin.
        For Each sLogin As String In {"", "inconnu"}
            ' pReplace False: the stored values are set but not applied by themselves, and the
            ' command below has no /setserver or /setdb.
            StoredLogon(sLogin, False)
            ' The login is part of the file name, so the two passes write authwin.pdf and
            ' authwininconnu.pdf.
            Dim sOut As String = Path.Combine(Dir, "authwin" & sLogin & ".pdf")
            ' Rpt ends with a space, so /authwin directly follows the quoted path as its own
            ' switch.
            Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoExport(Rpt & "/authwin /setparm:Client=C1 /exportto:""" & sOut & """", False))
            Assert.Equal({"client;montant", "C1;10", "C1;25"}, File.ReadAllLines(sOut))
        Next
    End Sub

    <Fact>
    Public Sub ApplySetReadsQuotedValuesBothSignsAndStopsOnUnknownParameter()
        ' The same logon switches as Rpt, but for regles.rpt, whose three String parameters are
        ' echoed back as columns a, b and c.
        Dim sRules As String = """" & Path.Combine(Dir, "regles.rpt").Replace("/", "\") & """ " & Logon
        Dim sOut As String = Path.Combine(Dir, "regles.txt")
        ' Each value starts after the first ":" or "=" that follows the name, whichever comes
        ' first: B:x=y gives "x=y", C=u:v gives "u:v", and A's quotes are dropped around a value
        ' holding slashes.
        Assert.Equal(CrystalBox_Viewer.enExportStatut.OK, CrystalBox_Viewer.DoExport(sRules & " /setparm:A=""31/12/2024"" /setparm:B:x=y /setparm:C=u:v /exportto:""" & sOut & """", False))
        Assert.Equal("31/12/2024;x=y;u:v", File.ReadAllLines(sOut)(1))
        ' An unknown parameter name stops the export with FAILED before anything is written, and
        ' the error names both the value and the parameter.
        Assert.Equal(CrystalBox_Viewer.enExportStatut.FAILED, CrystalBox_Viewer.DoExport(sRules & " /setparm:A=1 /setparm:Inconnu=2 /exportto:""" & sOut & "2""", False))
        Assert.StartsWith("Impossible d'attribuer la valeur '2' au paramètre Inconnu", CrystalBox_Viewer.LastErrorString)
        Assert.False(File.Exists(sOut & "2"))
    End Sub

End Class
