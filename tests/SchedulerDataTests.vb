Imports System.IO
Imports B1_CrystalBox_Tools
Imports B1_CrystalBox_Tools.B1CrystalBox_Tools
Imports IXVINOR_ClassLib.Objets
Imports Xunit

Public Class SchedulerDataTests
    ''' <summary>
    ''' Read once per process: the environment variable wins, otherwise 54329. The same value feeds
    ''' both the saved SQLServer setting and the direct ODBC string in the first test.
    ''' </summary>
    Private Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329")
    Private Shared ReadOnly Win As enExecMode = enExecMode.Win

    ' The connection settings as the connection window saves them: PostgreSQL answers as the HANA server.
    Public Sub New()
        ' All five values are rewritten before each test, so a login or server type left by an
        ' earlier test does not carry over.
        GlobalSaveSetting(AppName, "Planification", "SQLServer", "127.0.0.1:" & Port, Nothing)
        GlobalSaveSetting(AppName, "Planification", "ServerType", "HANA", Nothing)
        GlobalSaveSetting(AppName, "Planification", "SQLShared", False, Nothing)
        GlobalSaveSetting(AppName, "Planification", "SQLLogin", "b1", Nothing)
        GlobalSaveSetting(AppName, "Planification", "SQLPass", StrCrypt("b1", K), Nothing)
    End Sub

    ''' <summary>
    ''' Shared by all instances. It becomes True only when CheckInstall returns True, so a failed
    ''' check is run again on the next Cn() call instead of being remembered.
    ''' </summary>
    Private Shared _Ready As Boolean = False
    Private Shared Function Cn() As ADODB.Connection
        If Not _Ready Then _Ready = CheckInstall()
        ' AdocnParams is returned whatever CheckInstall answered.
        Return AdocnParams
    End Function

    ''' <summary>
    ''' Reads the first column of the first row through a static cursor on AdocnParams. It does not
    ''' call Cn itself; every use below follows a Cn() or ConnectDBParams() call.
    ''' </summary>
    Private Shared Function Scalar(ByVal pSQL As String) As Object
        Dim rs As New ADODB.Recordset
        rs.Open(pSQL, AdocnParams, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The value is copied into the result before Close, so callers can still use it after the
        ' recordset is closed.
        Scalar = rs.Fields(0).Value
        rs.Close()
    End Function

    Private Shared Function NewTask() As Integer
        ' The GUID keeps task names unique across runs, because Save refuses a second task with an
        ' existing name.
        Dim o As New clsTask("", Cn(), Win) With {.Name = "Tâche " & Guid.NewGuid.ToString}
        Return o.Save()
    End Function

    Private Shared Function NewFile(ByVal pTaskCode As Integer) As Integer
        ' Every file gets the same path. The duplication test checks that " (bis)" is appended to
        ' it.
        Dim o As New clsFileRPT("", Cn(), Win) With {.TaskCode = pTaskCode, .Path = "\\srv\etats\ventes.rpt"}
        Return o.Save()
    End Function

    ''' <summary>
    ''' Passing "" as pCnxName produces the missing-database message checked at the end of the
    ''' exports test.
    ''' </summary>
    Private Shared Function NewExport(ByVal pFileCode As Integer, ByVal pName As String, Optional ByVal pCnxName As String = "SBODEMO") As Integer
        Dim o As New clsExport("", Cn(), Win) With {.Name = pName, .FileCode = pFileCode, .CnxName = pCnxName}
        Return o.Save()
    End Function

    ' A grid of the UI stand-in: columns named by pColumns (comma-separated), one row per array.
    Private Shared Function SapGrid(ByVal pColumns As String, ByVal ParamArray pRows()() As String) As SAPbouiCOM.Grid
        ' Column names are split on commas without trimming, and every column is alphanumeric.
        ' With no rows given, the grid has columns but no rows, as the tree test below uses.
        Dim g As New SAPbouiCOM.Grid With {.DataTable = New SAPbouiCOM.DataTable}
        For Each sColumn As String In pColumns.Split(","c)
            g.DataTable.Columns.Add(sColumn, SAPbouiCOM.BoFieldsType.ft_AlphaNumeric)
        Next
        For Each r As String() In pRows
            g.DataTable.Rows.Add()
            For c As Integer = 0 To r.Length - 1
                ' Each value goes into the row just added: for instance, the second array lands at
                ' row index 1, with its cells at columns 0, 1 and so on.
                g.DataTable.SetValue(c, g.DataTable.Rows.Count - 1, r(c))
            Next
        Next
        Return g
    End Function

    <Fact>
    Public Sub FirstStartCreatesTheParameterSchemaThenFindsItUpToDate()
        ' The parameter schema is dropped with CASCADE over a separate HANA ODBC connection, so
        ' the first ConnectDBParams below always finds it missing.
        Dim oCn As New ADODB.Connection
        oCn.Open("Driver={HDBODBC};ServerNode=127.0.0.1:" & Port & ";UID=b1;PWD=b1")
        oCn.Execute("DROP SCHEMA IF EXISTS ""MG2S_CrystalParams"" CASCADE")
        oCn.Close()

        ' "inconnu" is a login the server refuses. It is swapped for "b1" before the second
        ' attempt.
        Dim first As ADODB.Connection = Nothing, second As ADODB.Connection = Nothing, sLogin As String = "inconnu"
        ' Only the SQL connection form is answered: the login is typed into tbLog and Button1 is
        ' clicked. Message boxes get the DialogResult passed to AnswerDialogs.
        Dim Answer As Action(Of Form) = Sub(f)
                                            If Not TypeOf f Is frmPlanifCnxSQL Then Return
                                            f.Controls.Find("tbLog", True)(0).Text = sLogin
                                            CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()
                                        End Sub
        ' A login the server refuses: nothing is created, and the start says so.
        Dim said = AnswerDialogs(Sub() first = ConnectDBParams(), Answer, DialogResult.Yes)
        Assert.Equal({"La base de paramétrage pour le planificateur de Crystal Report n'est pas créée." & vbCrLf & "Voulez-vous la créer ?",
                      "La base de données ne s'est pas créée !"}, said)
        Assert.Null(first)
        sLogin = "b1"
        ' The same Yes answer with the valid login now creates the schema and reports success.
        said = AnswerDialogs(Sub() first = ConnectDBParams(), Answer, DialogResult.Yes)
        Assert.Equal({"La base de paramétrage pour le planificateur de Crystal Report n'est pas créée." & vbCrLf & "Voulez-vous la créer ?",
                      "La base de paramétrage a été créée."}, said)
        Assert.NotNull(first)
        ' Creating the schema leaves the saved server type as HANA.
        Assert.Equal("HANA", GlobalGetSetting(AppName, "Planification", "ServerType", ""))
        ' A second start raises no dialog at all: the schema is found and considered up to date.
        Assert.Empty(AnswerDialogs(Sub() second = ConnectDBParams()))
        Assert.NotNull(second)
        ' After creation, the schema holds exactly 13 tables.
        Assert.Equal(13L, CLng(Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = 'MG2S_CrystalParams'")))
    End Sub

    <Fact>
    Public Sub TasksAreSavedLoadedRenamedDuplicatedAndRemoved()
        Dim sName As String = "Tâche " & Guid.NewGuid.ToString
        Dim oTask As New clsTask("", Cn(), Win) With {.Name = sName, .TimeOut = 30}
        Dim iCode As Integer = oTask.Save()
        ' The message shows that the second Save took the INSERT path again: an object built with
        ' an empty code keeps inserting, and the duplicate-name check rejects it.
        Dim ex = Assert.Throws(Of Exception)(Sub() oTask.Save())
        Assert.Equal("SaveTask : INSERT : La tâche avec le nom '" & sName & "' existe déjà dans la base de données!", ex.Message)

        ' Building with the code as a string makes Save update that row, and it returns the same
        ' code.
        oTask = New clsTask(iCode.ToString, Cn(), Win) With {.Name = sName & " renommée", .TimeOut = 45}
        Assert.Equal(iCode, oTask.Save())
        oTask = New clsTask(iCode.ToString, Cn(), Win)
        oTask.Load()
        Assert.Equal({sName & " renommée", "45"}, {oTask.Name, oTask.TimeOut.ToString})

        ' ExecMode 1 with Value1 and UnitValue1 is the interval form: every 5 minutes here.
        Dim oPlanif As New clsPlanif("", Cn(), Win) With {.TaskCode = iCode, .ExecMode = 1, .Value1 = 5, .UnitValue1 = "Minutes"}
        oPlanif.Save()
        Dim iFile As Integer = NewFile(iCode)
        NewExport(iFile, "Export 1")
        Dim iDup As Integer
        ' DuplicationTask raises no dialog. It names the copy with " (bis)" and copies the
        ' schedule, the file and the file's export, as the three checks below show.
        Assert.Empty(AnswerDialogs(Sub() iDup = DuplicationTask(oTask, Cn())))
        Dim oDup As New clsTask(iDup.ToString, Cn(), Win)
        oDup.Load()
        Assert.Equal(sName & " renommée (bis)", oDup.Name)
        Assert.Equal("5", Scalar("SELECT ""Value1"" FROM ""Planifications"" WHERE ""TaskCode"" = " & iDup).ToString)
        Assert.Equal("\\srv\etats\ventes.rpt|Export 1", Scalar("SELECT f.""Name"" || '|' || e.""Name"" FROM ""CRFiles"" f JOIN ""CRExports"" e ON e.""CRFileCode"" = f.""Code"" WHERE f.""TaskCode"" = " & iDup))

        ' Removing the original deletes its file's exports, while the copy's schedule is
        ' untouched.
        oTask.Remove()
        Assert.Throws(Of Exception)(Sub() oTask.Load())
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM ""CRExports"" WHERE ""CRFileCode"" = " & iFile)))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM ""Planifications"" WHERE ""TaskCode"" = " & iDup)))
    End Sub

    <Fact>
    Public Sub SchedulesAreSavedLoadedUpdatedDuplicatedAndRemoved()
        Dim iTask As Integer = NewTask()
        Dim iExport As Integer = NewExport(NewFile(iTask), "Export séquencé")
        Dim oSeq As New DataTable
        oSeq.Columns.Add("Fichier") : oSeq.Columns.Add("Export") : oSeq.Columns.Add("Delais")
        ' The Fichier cell is saved empty. After loading, it holds the export's CRFileCode
        ' (sFile), so the file is resolved from the export.
        oSeq.Rows.Add("", iExport, 30)
        Dim lPlanifs As New List(Of clsPlanif) From {
            New clsPlanif("", Cn(), Win) With {.ExecMode = 1, .Value1 = 2, .UnitValue1 = "Heures"},
            New clsPlanif("", Cn(), Win) With {.ExecMode = 2, .EachMode = clsPlanif.enPlanifEachMode.OneShot, .Value2 = "05/03/2027", .Hour2 = #8:15:00 AM#},
            New clsPlanif("", Cn(), Win) With {.ExecMode = 2, .EachMode = clsPlanif.enPlanifEachMode.Day, .Hour2 = #11:00:00 PM#},
            New clsPlanif("", Cn(), Win) With {.ExecMode = 2, .EachMode = clsPlanif.enPlanifEachMode.Week, .Monday = True, .Friday = True, .Hour2 = #6:30:00 AM#},
            New clsPlanif("", Cn(), Win) With {.ExecMode = 2, .EachMode = clsPlanif.enPlanifEachMode.Month, .Value2 = "15", .Hour2 = #12:00:00 PM#, .Seq = oSeq}}
        ' Flattens the fields compared below. An unset Hour2 prints as empty, and only the first
        ' sequence row is shown, with its cells joined by commas.
        Dim Show = Function(p As clsPlanif) String.Join("|", p.TaskCode, p.ExecMode, p.Value1, p.UnitValue1, CInt(p.EachMode), p.Value2, p.Monday, p.Tuesday, p.Friday, p.Sunday,
                                                        If(p.Hour2 = Nothing, "", p.Hour2.ToString("HH:mm")), If(p.Seq Is Nothing OrElse p.Seq.Rows.Count = 0, "", String.Join(",", p.Seq.Rows(0).ItemArray)))
        Dim lCodes As New List(Of Integer)
        For Each p As clsPlanif In lPlanifs
            p.TaskCode = iTask
            ' Each schedule is attached to the same task before Save, and the codes are kept in
            ' creation order.
            lCodes.Add(p.Save())
        Next
        Dim Loaded = Function(pCode As Integer)
                         Dim p As New clsPlanif(pCode.ToString, Cn(), Win)
                         p.Load()
                         Return p
                     End Function
        Dim sFile As String = Scalar("SELECT ""CRFileCode"" FROM ""CRExports"" WHERE ""Code"" = " & iExport).ToString
        ' Worked: EachMode loads as OneShot=0, Day=1, Week=2 and Month=3. Value1 is 0 wherever it
        ' was not set. Only the monthly schedule, which was saved with oSeq, comes back with a
        ' sequence row: file, export and delay 30.
        Assert.Equal({iTask & "|1|2|Heures|0||False|False|False|False||",
                      iTask & "|2|0||0|05/03/2027|False|False|False|False|08:15|",
                      iTask & "|2|0||1||False|False|False|False|23:00|",
                      iTask & "|2|0||2||True|False|True|False|06:30|",
                      iTask & "|2|0||3|15|False|False|False|False|12:00|" & sFile & "," & iExport & ",30"}, lCodes.Select(Function(c) Show(Loaded(c))))

        Dim oWeek As clsPlanif = Loaded(lCodes(3))
        oWeek.Monday = False : oWeek.Sunday = True : oWeek.Hour2 = #7:45:00 PM#
        oWeek.Seq = oSeq
        ' Updating the weekly schedule keeps its code. Monday becomes False, Sunday True, the hour
        ' 19:45, and the sequence is now stored too.
        Assert.Equal(lCodes(3), oWeek.Save())
        Assert.Equal(iTask & "|2|0||2||False|False|True|True|19:45|" & sFile & "," & iExport & ",30", Show(Loaded(lCodes(3))))

        ' The copy made by DuplicationPlanification shows the same fields as the source, including
        ' TaskCode, so it stays on the same task.
        Dim iDup As Integer = DuplicationPlanification(Loaded(lCodes(1)), Cn())
        Assert.Equal(Show(Loaded(lCodes(1))), Show(Loaded(iDup)))

        Loaded(lCodes(4)).Remove()
        ' Loading a removed schedule throws. The message carries the schedule number, and the
        ' sequence rows are deleted with it.
        Dim ex = Assert.Throws(Of Exception)(Sub() Loaded.Invoke(lCodes(4)))
        Assert.Equal("LoadPlanification n°" & lCodes(4) & " : La planification n'existe pas dans la base de données !", ex.Message)
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM ""Sequences"" WHERE ""PlanifCode"" = " & lCodes(4))))
    End Sub

    <Fact>
    Public Sub ReportFilesAreSavedLoadedDuplicatedWithTheirExportsAndRemoved()
        Dim iTask As Integer = NewTask()
        Dim iFile As Integer = NewFile(iTask)
        NewExport(iFile, "Export du fichier")
        Dim oFile As New clsFileRPT(iFile.ToString, Cn(), Win)
        oFile.Load()
        oFile.Path = "\\srv\etats\achats.rpt"
        ' Save on a loaded file updates it in place and returns the same code.
        Assert.Equal(iFile, oFile.Save())
        oFile = New clsFileRPT(iFile.ToString, Cn(), Win)
        oFile.Load()
        Assert.Equal({"\\srv\etats\achats.rpt", iTask.ToString}, {oFile.Path, oFile.TaskCode})

        Dim iDup As Integer
        Assert.Empty(AnswerDialogs(Sub() iDup = DuplicationFileRPT(oFile, Cn())))
        Dim oDup As New clsFileRPT(iDup.ToString, Cn(), Win)
        oDup.Load()
        ' The copy keeps the task, and " (bis)" goes after the whole path, extension included.
        Assert.Equal({"\\srv\etats\achats.rpt (bis)", iTask.ToString}, {oDup.Path, oDup.TaskCode})
        ' The file's export is copied under the new file's code with its name unchanged.
        Assert.Equal("Export du fichier", Scalar("SELECT ""Name"" FROM ""CRExports"" WHERE ""CRFileCode"" = " & iDup))

        ' Removing a file raises no dialog and deletes its exports.
        Assert.Empty(AnswerDialogs(Sub() oFile.Remove()))
        Assert.Throws(Of Exception)(Sub() oFile.Load())
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM ""CRExports"" WHERE ""CRFileCode"" = " & iFile)))
    End Sub

    <Fact>
    Public Sub ExportsAreSavedLoadedWithTheirListsDuplicatedAndRemoved()
        Dim iFile As Integer = NewFile(NewTask())
        Dim sAttachment As String = Path.Combine(Path.GetTempPath, "b1 pièce jointe.txt")
        ' A real file is written so that the attachment path exists on disk.
        File.WriteAllText(sAttachment, "pj")
        Dim oExport As New clsExport("", Cn(), Win) With {.Name = "Relances", .FileCode = iFile, .CnxName = "SBODEMO", .CnxType = clsExport.enCnxType.RemoteReading,
            .IfRow = True, .ParamsRPTSQL = "SELECT ""CardCode"" FROM OCRD", .Emailer = "b1@exemple.fr", .MailSubject = "Relance $date", .MailBody = "Bonjour $0",
            .MailBodyForceHTML = True, .ExportFormatType = clsExport.enExportFormat.HTML, .ExportFilePath = "/tmp", .ExportFileName = "relance_$0_$1.html",
            .ExportHTMLRefresh = 0, .Printer = "PDF", .NumOfPrint = 2, .ScriptAfterSuccess = "UPDATE x SET y = 'ok'"}
        oExport.ParamsRPT.Add("Client", "C'1")
        oExport.Receivers.Add("manager", True, False, True, False)
        oExport.Receivers.Add("compta@exemple.fr", False, True, False, True)
        oExport.Attachments.Add(sAttachment)
        Dim iCode As Integer
        ' Save raises exactly one dialog, strMessageAlias. The old-style aliases $0 and $1 are
        ' rewritten, as the loaded values show.
        Assert.Equal({clsExport.strMessageAlias}, AnswerDialogs(Sub() iCode = oExport.Save()))

        Dim Show = Function(e As clsExport) String.Join("|", e.Name, e.FileCode, e.CnxName, e.CnxType, e.IfRow, e.ParamsRPTSQL, e.Emailer, e.MailSubject, e.MailBody, e.MailBodyForceHTML,
                                                        e.MailBodyEncodingHTML, e.ExportFormatType, e.ExportFilePath, e.ExportFileName, e.ExportHTMLRefresh, e.Printer, e.NumOfPrint, e.ScriptAfterSuccess,
                                                        e.ParamsRPT.GetValue("Client"), e.Receivers.htEmailsValues("manager"), e.Receivers.htEmailsValues("compta@exemple.fr"), String.Join(",", e.Attachments.lAttachments))
        Dim oLoaded As New clsExport(iCode.ToString, Cn(), Win)
        oLoaded.Load()
        ' Worked: "Bonjour $0" loads as "Bonjour $[0]", and relance_$0_$1 as relance_$[0]_$[1].
        ' ExportHTMLRefresh saved as 0 loads as 60. Each receiver's four flags load as 1/0 joined
        ' by backslashes: manager True,False,True,False gives 1\0\1\0.
        Assert.Equal("Relances|" & iFile & "|SBODEMO|RemoteReading|True|SELECT ""CardCode"" FROM OCRD|b1@exemple.fr|Relance $date|Bonjour $[0]|True|False|HTML|/tmp|relance_$[0]_$[1].html|60|PDF|2|UPDATE x SET y = 'ok'|C'1|1\0\1\0|0\1\0\1|" & sAttachment, Show(oLoaded))

        Dim iDup As Integer
        Assert.Empty(AnswerDialogs(Sub() iDup = DuplicationExport(oLoaded, Cn())))
        Dim oDup As New clsExport(iDup.ToString, Cn(), Win)
        oDup.Load()
        ' Only the name differs between the duplicate and the source, which gains " (bis)".
        Assert.Equal(Show(oLoaded).Replace("Relances|", "Relances (bis)|"), Show(oDup))

        Assert.Empty(AnswerDialogs(Sub() oLoaded.Remove()))
        Assert.Throws(Of Exception)(Sub() oLoaded.Load())
        ' Removing the export also deletes its CRUsers rows.
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM ""CRUsers"" WHERE ""CRExportCode"" = " & iCode)))

        ' -1 proves the assignment ran. Both saves fail with their own dialog and return 0, so the
        ' sum is 0.
        Dim iNone As Integer = -1
        Assert.Equal({"insertionExport : La nom de l'export doit être renseigné !", "insertionExport : La base de données doit être renseigné !"},
                     AnswerDialogs(Sub() iNone = NewExport(iFile, "") + NewExport(iFile, "Sans connexion", "")))
        Assert.Equal(0, iNone)
    End Sub

    <Fact>
    Public Sub ExternalAddressesAreAddedOnceAndLoadedIntoTheGrid()
        ' Fresh addresses per run, so the "already exists" message can come only from the second
        ' call below.
        Dim sMail As String = "ext." & Guid.NewGuid.ToString("N") & "@exemple.fr"
        Dim sMail2 As String = "ext2." & Guid.NewGuid.ToString("N") & "@exemple.fr"
        Dim iExport As Integer = NewExport(NewFile(NewTask()), "Export mails")
        ' With -1 the address is saved without any export. The repeated address raises the single
        ' dialog, and the third call links sMail2 to iExport.
        Dim said = AnswerDialogs(Sub()
                                     AddExternalEmail(-1, New TextBox With {.Text = sMail}, Cn(), enFormManager.Win)
                                     AddExternalEmail(-1, New TextBox With {.Text = sMail}, Cn(), enFormManager.Win)
                                     AddExternalEmail(iExport, New TextBox With {.Text = sMail2}, Cn(), enFormManager.Win)
                                 End Sub)
        Assert.Single(said)
        Assert.StartsWith("AddExternalEmail : L'email que vous voulez ajouter existe déjà !", said(0))

        Dim oGrid As New DataGridView
        ' Layout LoadExternalEmail fills: the address, then three check boxes.
        oGrid.Columns.Add(New DataGridViewTextBoxColumn)
        For i As Integer = 1 To 3
            oGrid.Columns.Add(New DataGridViewCheckBoxColumn)
        Next
        ' Joins every cell of the first row whose address cell equals pMail.
        Dim Row = Function(pMail As String) String.Join("|", oGrid.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value = pMail).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))
        LoadExternalEmail(-1, oGrid, Cn(), enFormManager.Win)
        ' With -1, both addresses are listed and every box is clear.
        Assert.Equal({sMail & "|False|False|False", sMail2 & "|False|False|False"}, {Row(sMail), Row(sMail2)})
        LoadExternalEmail(iExport, oGrid, Cn(), enFormManager.Win)
        ' With iExport, only sMail2 gets its first box ticked, matching how it was added to that
        ' export.
        Assert.Equal({sMail & "|False|False|False", sMail2 & "|True|False|False"}, {Row(sMail), Row(sMail2)})
        Dim oReceivers As New clsReceivers("", Cn())
        ' Only rows with at least one ticked box become receivers, so sMail is left out.
        ExternalEmailsToClsReceivers(oGrid, oReceivers, enFormManager.Win)
        Assert.Equal({sMail2}, oReceivers.htEmailsValues.Keys.Cast(Of String))

        ' Saving the address for another export keeps it on the first one.
        Dim iExport2 As Integer = NewExport(NewFile(NewTask()), "Export mails 2")
        Dim gUsers As New DataGridView With {.AllowUserToAddRows = False}
        For i As Integer = 0 To 5
            gUsers.Columns.Add(New DataGridViewTextBoxColumn)
        Next
        ' Six cells per row: the address in the second cell, then four flags. The fourth cell, 1
        ' here, is the one read back as NotifE_MailCC.
        gUsers.Rows.Add("", sMail2, 0, 1, 1, 0)
        Assert.Empty(AnswerDialogs(Sub() SaveExternalEmail(iExport2, gUsers, Cn(), enFormManager.Win)))
        ' string_agg ordered by export code gives one entry per link: iExport keeps CC 0, and
        ' iExport2 gets a new row with CC 1.
        Assert.Equal(iExport & ":0," & iExport2 & ":1", Scalar("SELECT string_agg(""CRExportCode"" || ':' || ""NotifE_MailCC"", ',' ORDER BY ""CRExportCode"") FROM ""CRUsers"" WHERE ""E_Mail"" = '" & sMail2 & "'"))
    End Sub

    <Fact>
    Public Sub AliasesAndParameterValuesAreReplacedAndQuoted()
        ' The time is taken before and after the call, so a minute change in between still passes.
        ' Worked: $date becomes yyyyMMdd and $time becomes HHmm, giving, e.g.,
        ' rapport_20270105_0930.pdf.
        Dim sBefore As String = Now.ToString("yyyyMMdd_HHmm")
        Dim sGot As String = getStrWithAlias("rapport_$date_$time.pdf")
        Assert.Contains(sGot, {"rapport_" & sBefore & ".pdf", "rapport_" & Now.ToString("yyyyMMdd_HHmm") & ".pdf"})
        ' With True, $date becomes the short date form instead of yyyyMMdd.
        Assert.Equal("le " & Now.ToShortDateString, getStrWithAlias("le $date", True))

        ' Keys are "index, separator, name", so $[0] and $[Client] reach the same value. An
        ' unmatched $[2] is left as it is.
        Dim ht As New Hashtable From {{"0" & SeparatorHTKeyParamsRPT & "Client", "C'1"}, {"1" & SeparatorHTKeyParamsRPT & "Date", "01/02/2027"}}
        Assert.Equal("C'1 C'1 01/02/2027 $[2]", getStrViaParamsRPT("$[0] $[Client] $[Date] $[2]", ht))
        ' The query form wraps each value in single quotes and doubles any quote inside it: C'1
        ' becomes 'C''1'.
        Assert.Equal("WHERE a = 'C''1' AND b = 'C''1' AND c = '01/02/2027'", getReqViaParamsRPT("WHERE a = $[0] AND b = $[Client] AND c = $[1]", ht))
        ' A key without the separator makes the replacement throw, and the message is prefixed
        ' with the function name.
        Dim ex = Assert.Throws(Of Exception)(Sub() getStrViaParamsRPT("$[0]", New Hashtable From {{"Client", "C1"}}))
        Assert.StartsWith("getStrViaParamsRPT : ", ex.Message)

        ' Old aliases of an export, with indexes of one and two digits.
        Dim oOld As New clsExport("", Cn(), Win) With {.MailSubject = "Relance $1 du $12", .ExportFileName = "relance_$12_$1.pdf"}
        ' CheckAliasExport returns True and rewrites the old aliases. A two-digit index is taken
        ' whole: $12 becomes $[12], not $[1]2.
        Assert.True(oOld.CheckAliasExport())
        Assert.Equal({"Relance $[1] du $[12]", "relance_$[12]_$[1].pdf"}, {oOld.MailSubject, oOld.ExportFileName})
    End Sub

    <Fact>
    Public Sub SapFormBranchesFillComboBoxesAndReadGrids()
        ' Lists the Value of each valid value in order.
        Dim Values = Function(cb As SAPbouiCOM.ComboBox) String.Join(",", Enumerable.Range(0, cb.ValidValues.Count).Select(Function(i) cb.ValidValues.Item(i).Value))
        Dim cb1 As New SAPbouiCOM.ComboBox, cb2 As New SAPbouiCOM.ComboBox
        cb1.ValidValues.Add("x", "ancien")
        cbUnitValue1_DropDown(cb1, enFormManager.SAP)
        ' The earlier "x" entry is gone: the list is refilled starting with -1.
        Assert.Equal("-1,Heures,Minutes", Values(cb1))
        cbEachMode_DropDown(cb2, enFormManager.SAP)
        Assert.Equal("-1,0,1,2,3", Values(cb2))
        cb2.Select("3", SAPbouiCOM.BoSearchKey.psk_ByValue)
        cbValue2_DropDown(cb1, cb2, enFormManager.SAP)
        ' With Month (3) selected, Value2 offers -1 then the days 1 to 31.
        Assert.Equal("-1," & String.Join(",", Enumerable.Range(1, 31)), Values(cb1))
        LorriNo.SBOTools.SBOcomp = New SAPbobsCOM.Company
        cbCnxType_DropDown(cb1, enFormManager.SAP)
        ' The connection types come as 1 and 2, and the combo shows value and description
        ' together.
        Assert.Equal("1,2|" & SAPbouiCOM.BoExpandType.et_ValueDescription.ToString, Values(cb1) & "|" & cb1.ExpandType.ToString)
        cbPrinter_DropDown(cb2, enFormManager.SAP)
        ' An empty entry comes first, followed by the printers GetPrintersList returns.
        Assert.Equal(String.Join(",", IXVINOR_ClassLib.Printers.GetPrintersList.Prepend("")), Values(cb2))
        ' A mode outside the enum throws, and the message includes its number.
        Dim ex = Assert.Throws(Of Exception)(Sub() cbUnitValue1_DropDown(cb1, CType(7, enFormManager)))
        Assert.Equal("InitUnitValue1 (7) : Le type de système de l'application n'est pas défini !", ex.Message)
        ' A selected node with no export row below it: three empty strings.
        Dim gTree = SapGrid("Tache")
        gTree.Rows.AddTreeRow(0, False)
        gTree.Rows.SelectedRows.Add(0)
        Assert.Equal({"", "", ""}, CodesChildrenSelected(gTree))

        Dim oParams As New clsParamsRPT("", Nothing)
        ' The first column holds the parameter name and the second its value.
        ParamsRPTToClsParams(SapGrid("P,V", {"Client", "C1"}, {"Date", "01/02/2027"}), oParams, enFormManager.SAP)
        Assert.Equal("C1|01/02/2027", oParams.GetValue("Client") & "|" & oParams.GetValue("Date"))
        Dim oReceivers As New clsReceivers("", Nothing)
        ' Y/N flags in the last four columns become 1/0. The stagiaire row, with every flag N, is
        ' left out.
        UsersSAPToClsReceivers(SapGrid("U,M,S,E,C,B", {"manager", "", "Y", "N", "Y", "N"}, {"stagiaire", "", "N", "N", "N", "N"}), oReceivers, enFormManager.SAP)
        ExternalEmailsToClsReceivers(SapGrid("M,E,C,B", {"a@exemple.fr", "N", "N", "Y"}, {"b@exemple.fr", "N", "N", "N"}), oReceivers, enFormManager.SAP)
        Assert.Equal({"a@exemple.fr=0\0\0\1", "manager=1\0\1\0"}, oReceivers.htEmailsValues.Keys.Cast(Of String).OrderBy(Function(k) k).Select(Function(k) k & "=" & oReceivers.htEmailsValues(k)))

        Dim sFile As String = Path.Combine(Path.GetTempPath, "b1 annexe.txt")
        File.WriteAllText(sFile, "annexe")
        Dim gAttachments = SapGrid("FileName,FilePath,LastUpdateDate", {"", "", ""})
        AddAttachmentToListView(gAttachments, sFile, enFormManager.SAP)
        ' The file name, without its folder, lands in the first cell of the first row.
        Assert.Equal("b1 annexe.txt", gAttachments.DataTable.GetValue(0, 0))
        Dim oAttachments As New clsAttachments("", Nothing)
        AttachmentsToClsAttachments(SapGrid("FileName,FilePath", {"b1 annexe.txt", Path.GetTempPath.TrimEnd("/"c)}), oAttachments, enFormManager.SAP)
        ' Folder and name are joined with a backslash, after the trailing "/" has been trimmed
        ' from the temp path.
        Assert.Equal({Path.GetTempPath.TrimEnd("/"c) & "\b1 annexe.txt"}, oAttachments.lAttachments)
    End Sub

End Class
