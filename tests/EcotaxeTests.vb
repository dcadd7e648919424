Imports System.IO
Imports LorriNo
Imports Xunit

' clsEcotaxe on a company schema of its own (recreated by each test), through the DI API and ADO stand-ins.
Public Class EcotaxeTests
    ''' <summary>
    ''' Sql sets this schema as psql's search_path, and NewCompany recreates the schema for each
    ''' test, so unqualified table names resolve in this company only.
    ''' </summary>
    Private Const Schema As String = "LORRINO_ECO"
    ''' <summary>
    ''' Three folders up from the test binaries, where stubs/pg.sh is run from.
    ''' </summary>
    Private Shared ReadOnly sRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../.."))
    Private Shared ReadOnly dDoc As New Date(2026, 12, 15)

    ''' <summary>
    ''' The script is piped to psql on stdin behind a search_path line; closing stdin ends the
    ''' input. With ON_ERROR_STOP=1, psql exits non-zero at the first failing statement, and the
    ''' ExitCode assert then fails the test. The port comes from B1_PGPORT, or 54329 when that is
    ''' unset.
    ''' </summary>
    Private Shared Sub Sql(ByVal pSql As String)
        Dim psi As New ProcessStartInfo("psql", "-h 127.0.0.1 -p " & If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329") & " -U b1 -q -v ON_ERROR_STOP=1 b1") With
            {.UseShellExecute = False, .RedirectStandardInput = True}
        psi.EnvironmentVariables("PGPASSWORD") = "b1"
        Using p As Process = Process.Start(psi)
            p.StandardInput.Write("SET search_path TO """ & Schema & """;" & pSql)
            p.StandardInput.Close()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    Private Shared Function Rows(ByVal pSql As String) As String
        ' The query goes through the program's own ADO connection. Each row's values are joined
        ' with "|" and rows with a space; for example, two rows (ITEM1, D1, S1) and (ITEM2, D2,
        ' S1) give "ITEM1|D1|S1 ITEM2|D2|S1".
        Return String.Join(" ", IXVINOR_ClassLib.ADOTools.QueryToDataTable(pSql, SBOTools.ADO.ADOcnSBO, "").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Function

    ' A company where the eco-tax SQL functions and procedures exist (names and parameters only: PostgreSQL reads
    ' neither HANA's nor SQL Server's), with freights (1 and 2 eco-tax, 3 not), items, customers; pLegacy: the
    ' former DEEE / SORECOP tables, item fields and freight setting.
    Private Shared Sub NewCompany(ByVal pLegacy As Boolean)
        ' The schema is rebuilt before anything is inserted; the test waits for the script to
        ' finish.
        Process.Start(New ProcessStartInfo("bash", "stubs/pg.sh company " & Schema) With {.UseShellExecute = False, .WorkingDirectory = sRoot}).WaitForExit()
        ' Unquoted identifiers fold to lower case in PostgreSQL, so the oexd and oitm views let
        ' queries written without quotes reach the quoted tables. Expenses 1 and 2 carry the
        ' calculation type 'E' and expense 3 carries '-'. ITEM1 weighs 40 and ITEM2 weighs 1.25.
        Sql("CREATE FUNCTION ""OPT1_Ecotaxe_fnGetUnitPrice_Weight""(varchar, numeric) RETURNS numeric LANGUAGE sql AS 'SELECT 0';
             CREATE FUNCTION ""OPT1_Ecotaxe_fnGetUnitPrice_CapStockage""(varchar, numeric) RETURNS numeric LANGUAGE sql AS 'SELECT 0';
             CREATE FUNCTION ""OPT1_Ecotaxe_fnGetExpnsCode""(varchar, int, varchar, varchar, varchar) RETURNS int LANGUAGE sql AS 'SELECT -1';
             CREATE FUNCTION ""OPT1_Ecotaxe_fnGetUnitPrice""(varchar, int, date, varchar, varchar, varchar) RETURNS numeric LANGUAGE sql AS 'SELECT 0';
             CREATE PROCEDURE ""OPT1_Ecotaxe_spCheckDocument""(int, varchar, INOUT int, INOUT varchar) LANGUAGE plpgsql AS 'BEGIN END';
             CREATE PROCEDURE ""OPT1_Ecotaxe_spCheckItem""(varchar, varchar, INOUT int, INOUT varchar) LANGUAGE plpgsql AS 'BEGIN END';
             ALTER TABLE ""OEXD"" ADD ""U_OPT1_EcoTypeCalc"" varchar(1);
             CREATE OR REPLACE VIEW oexd AS SELECT * FROM ""OEXD"";
             INSERT INTO ""CUFD"" (""TableID"", ""FieldID"", ""AliasID"") VALUES ('OEXD', 0, 'OPT1_EcoTypeCalc');
             INSERT INTO ""OEXD"" VALUES (1, 'DEEE', 'E'), (2, 'SORECOP', 'E'), (3, 'Port', '-');
             INSERT INTO ""OITM"" VALUES ('ITEM1', 'Réfrigérateur', 40), ('ITEM2', 'Bouilloire', 1.25);
             INSERT INTO ""OCRD"" VALUES ('C1', 'Client', 'FR20'), ('C2', 'Client exclu', 'FR20');")
        If pLegacy Then
            ' Rule D1 is a unit price of 2.5 ('U') and D2 is 0.5 by weight ('P'), so ITEM2 at 1.25
            ' gives 0.5 × 1.25 = 0.625. The standard settings map DEEE to expense 1. ITEM1 gets
            ' D1, ITEM2 gets D2, and both get SORECOP rule S1.
            Sql("CREATE TABLE ""@OPT1_DEEE"" (""Code"" varchar(50) PRIMARY KEY, ""Name"" varchar(100), ""U_Description"" varchar(100), ""U_PallierBas"" numeric(19,6),
                   ""U_PallierHaut"" numeric(19,6), ""U_TypePrix"" varchar(1), ""U_MontantS"" numeric(19,6), ""U_Categorie"" varchar(30), ""U_Flux"" varchar(30));
                 CREATE TABLE ""@OPT1_SORECOP"" AS SELECT ""Code"", ""Name"", ""U_Description"", ""U_PallierBas"", ""U_PallierHaut"", ""U_TypePrix"", ""U_MontantS"" FROM ""@OPT1_DEEE"";
                 CREATE TABLE ""@OPT1_PARAMSSTD"" (""Code"" varchar(50) PRIMARY KEY, ""Name"" varchar(100), ""U_ExpnsCode"" integer);
                 INSERT INTO ""OUTB"" VALUES ('OPT1_DEEE', 'DEEE', 0), ('OPT1_SORECOP', 'SORECOP', 0), ('OPT1_PARAMSSTD', 'Paramètres', 0);
                 INSERT INTO ""@OPT1_DEEE"" VALUES ('D1', 'Froid', 'Froid', 0, 999, 'U', 2.5, 'GEM', 'Froid'), ('D2', 'PAM', 'PAM', 0, 999, 'P', 0.5, 'PAM', 'PAM');
                 INSERT INTO ""@OPT1_SORECOP"" VALUES ('S1', 'USB', 'USB', 0, 999, 'C', 0.1);
                 INSERT INTO ""@OPT1_PARAMSSTD"" VALUES ('DEEE', 'DEEE', 1);
                 ALTER TABLE ""OITM"" ADD ""U_OPT1_DEEE"" varchar(50), ADD ""U_OPT1_SORECOP"" varchar(50);
                 CREATE OR REPLACE VIEW oitm AS SELECT * FROM ""OITM"";
                 INSERT INTO ""CUFD"" (""TableID"", ""FieldID"", ""AliasID"") VALUES ('OITM', 0, 'OPT1_DEEE'), ('OITM', 1, 'OPT1_SORECOP');
                 UPDATE ""OITM"" SET ""U_OPT1_DEEE"" = CASE ""ItemCode"" WHEN 'ITEM1' THEN 'D1' ELSE 'D2' END, ""U_OPT1_SORECOP"" = 'S1';")
        End If
        ' SBOcomp is shared by everything the code under test calls, so it is pointed at the
        ' freshly built schema before any call.
        SBOTools.SBOcomp = New SAPbobsCOM.Company With {.Server = "127.0.0.1:" & If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329"),
                                                        .CompanyDB = Schema, .DbUserName = "b1", .DbPassword = "b1"}
        Assert.Equal(0, SBOTools.SBOcomp.Connect())
        ' Any ADO connection still open from an earlier test is closed before VerifCnx runs.
        If SBOTools.ADO.ADOcnSBO IsNot Nothing AndAlso SBOTools.ADO.ADOcnSBO.State = ADODB.ObjectStateEnum.adStateOpen Then SBOTools.ADO.ADOcnSBO.Close()
        SBOTools.ADO.VerifCnx()
    End Sub

    ' A legacy company once installed, with freight 1 applying in France and a later price of rule D1.
    Private Shared Sub InstalledCompany()
        ' CheckInstall must finish without showing a message; it creates the tables the inserts
        ' below fill.
        NewCompany(True)
        Assert.Empty(AnswerDialogs(Sub() clsEcotaxe.CheckInstall()))
        ' The extra price line makes D1 worth 3 per unit from 01/01/2027 (it was 2.5 before).
        ' Customer C2 is marked as excluded and C1 is not.
        Sql("INSERT INTO ""@OPT1_ECOTAXEP"" VALUES ('1', '1', 1, 'FR');
             INSERT INTO ""@OPT1_ECOTAXEL"" (""Code"", ""LineId"", ""U_DateDebut"", ""U_TypePrix"", ""U_MontantS"") VALUES ('D1', 2, '2027-01-01', 'U', 3);
             UPDATE ""OCRD"" SET ""U_OPT1_EcoExclu"" = CASE ""CardCode"" WHEN 'C2' THEN 'Y' ELSE 'N' END;")
    End Sub

    <Fact>
    Public Sub CheckInstallCreatesFieldsObjectRulesAndSearchesThenHasNothingToDo()
        NewCompany(True)
        Dim bFirst As Boolean
        ' AnswerDialogs returns the texts of the messages shown, so an empty result means the
        ' install ran silently.
        Assert.Empty(AnswerDialogs(Sub() bFirst = clsEcotaxe.CheckInstall(True)))
        Assert.True(bFirst)
        Assert.True({"OPT1_Ecotaxe1", "OPT1_Ecotaxe2", "OPT1_Ecotaxe3", "OPT1_CapStockage"}.All(Function(f) SBOTools.UDFExists("OITM", f)))
        ' One user-defined object, OPT1_ECOTAXE, with OPT1_ECOTAXEL as its child table.
        Assert.Equal("OPT1_ECOTAXE|OPT1_ECOTAXE OPT1_ECOTAXEL|", Rows("SELECT ""Code"", ""TableName"" FROM ""OUDO"" UNION ALL SELECT ""TableName"", NULL FROM ""UDO1"""))
        ' The legacy rows are carried over: DEEE rules keep their category and expense 1, SORECOP
        ' rule S1 gets expense 0, and each keeps its price type and amount.
        Assert.Equal("D1|GEM|1|U|2.500000 D2|PAM|1|P|0.500000 S1|SORECOP|0|C|0.100000",
                     Rows("SELECT E.""Code"", ""U_Categorie"", ""U_ExpnsCode"", ""U_TypePrix"", CAST(""U_MontantS"" AS varchar) FROM ""@OPT1_ECOTAXE"" E JOIN ""@OPT1_ECOTAXEL"" L ON L.""Code"" = E.""Code"" ORDER BY 1"))
        ' The item links move from the former DEEE / SORECOP fields into the new eco-tax fields.
        Assert.Equal("ITEM1|D1|S1 ITEM2|D2|S1", Rows("SELECT ""ItemCode"", ""U_OPT1_Ecotaxe1"", ""U_OPT1_Ecotaxe2"" FROM OITM ORDER BY 1"))
        Assert.Equal("23|18", Rows("SELECT (SELECT COUNT(*) FROM CSHS) AS a, (SELECT COUNT(*) FROM OUQR) AS b"))
        ' One formatted search sits on form 149, item 38, column 111, and uses a query named "OQUT
        ' / Fret 1". Its text refers to the customer's exclusion field and the ship-to country.
        Assert.Equal("149|38|111|OQUT / Fret 1", Rows("SELECT ""FormID"", ""ItemID"", ""ColID"", ""QName"" FROM CSHS JOIN OUQR ON ""IntrnalKey"" = ""QueryId"" WHERE ""QString"" LIKE '%$[OQUT.U_OPT1_EcoExclu]%QUT12.CountryS%' AND ""ColID"" = '111'"))

        ' Starting at True means the False assert proves the second call really returned False.
        Dim bSecond As Boolean = True
        Assert.Empty(AnswerDialogs(Sub() bSecond = clsEcotaxe.CheckInstall(False)))
        Assert.False(bSecond)
        ' Still 3 headers and 3 lines: the second run copies nothing again.
        Assert.Equal("3|3", Rows("SELECT (SELECT COUNT(*) FROM ""@OPT1_ECOTAXE"") AS a, (SELECT COUNT(*) FROM ""@OPT1_ECOTAXEL"") AS b"))
    End Sub

    <Fact>
    Public Sub WithoutLegacyTablesTheFreightIsAskedAndStandardRulesLoaded()
        NewCompany(False)
        Dim lAsked As New List(Of String)
        ' Without legacy tables, one window per eco-tax kind asks for the SAP freight. The answer
        ' picks 1 for the DEEE question and 2 for the SORECOP one.
        AnswerDialogs(Sub() clsEcotaxe.CheckInstall(),
                      Sub(f)
                          lAsked.Add(f.Text)
                          Dim cb As ComboBox = f.Controls("cbFret")
                          cb.SelectedValue = If(f.Text.Contains("DEEE"), 1, 2)
                          CType(f.Controls("btnOK"), Button).PerformClick()
                      End Sub)
        Assert.Equal({"Ecotaxe DEEE : frais SAP", "Ecotaxe SORECOP : frais SAP"}, lAsked)
        ' Expense 1 gets 5 standard rules, none of them SORECOP; expense 2 gets 3, all of them
        ' SORECOP.
        Assert.Equal("1|5|0 2|3|3", Rows("SELECT ""U_ExpnsCode"", COUNT(*), SUM(CASE WHEN ""U_Flux"" = 'SORECOP' THEN 1 ELSE 0 END) FROM ""@OPT1_ECOTAXE"" GROUP BY 1 ORDER BY 1"))
        Assert.Equal("P|0.250000", Rows("SELECT ""U_TypePrix"", CAST(""U_MontantS"" AS varchar) FROM ""@OPT1_ECOTAXEL"" WHERE ""Code"" = 'DEEE_PAM_2'"))
    End Sub

    <Fact>
    Public Sub ManagementSystemIsFoundInTheCompanyOrAsked()
        NewCompany(False)
        ' Detection reads the company's tables: with neither table it is None; the OUTB row for
        ' OPT1_DEEE gives the legacy mode.
        Assert.Equal(clsEcotaxe.en_EcotaxeManagement.None, clsEcotaxe.GetEcotaxeManagementInCompany(SBOTools.SBOcomp))
        Sql("INSERT INTO ""OUTB"" VALUES ('OPT1_DEEE', 'DEEE', 0);")
        Assert.Equal(clsEcotaxe.en_EcotaxeManagement.DEEE_SORECOP_UDT, clsEcotaxe.GetEcotaxeManagementInCompany(SBOTools.SBOcomp))
        ' Once the OUDO object exists, the UDO mode wins even though the legacy table row is still
        ' there.
        Sql("INSERT INTO ""OUDO"" VALUES ('OPT1_ECOTAXE', 'Règles Ecotaxe', 'OPT1_ECOTAXE', 1);")
        Assert.Equal(clsEcotaxe.en_EcotaxeManagement.Ecotaxe_UDO, clsEcotaxe.GetEcotaxeManagementInCompany(SBOTools.SBOcomp))

        Dim eChoice As clsEcotaxe.en_EcotaxeManagement
        ' The prompt returns the mode whose radio button is checked when OK is pressed.
        AnswerDialogs(Sub() eChoice = clsEcotaxe.PromptEcotaxeManagement("SBODEMOFR"),
                      Sub(f)
                          CType(f.Controls("rbDEEE_SORECOP_UDT"), RadioButton).Checked = True
                          CType(f.Controls("btnOK"), Button).PerformClick()
                      End Sub)
        Assert.Equal(clsEcotaxe.en_EcotaxeManagement.DEEE_SORECOP_UDT, eChoice)

        ' Another company, with neither: its own mode is reported, not the connected one's.
        Process.Start(New ProcessStartInfo("bash", "stubs/pg.sh company " & Schema & "_2") With {.UseShellExecute = False, .WorkingDirectory = sRoot}).WaitForExit()
        Dim oOther As New SAPbobsCOM.Company With {.Server = SBOTools.SBOcomp.Server, .CompanyDB = Schema & "_2", .DbUserName = "b1", .DbPassword = "b1"}
        Assert.Equal(0, oOther.Connect())
        Assert.Equal(clsEcotaxe.en_EcotaxeManagement.None, clsEcotaxe.GetEcotaxeManagementInCompany(oOther))
        oOther.Disconnect()
    End Sub

    <Fact>
    Public Sub PricesFollowTheItemRuleCustomerExclusionCountryAndDate()
        InstalledCompany()
        ' Freight 1 applies in France only, so the item gets freight 1 when France is given. When
        ' the customer is excluded, or when neither country is FR, the result is -1.
        Assert.Equal(1, clsEcotaxe.GetFretCode("ITEM1", 1, "FR", "", False))
        Assert.Equal(-1, clsEcotaxe.GetFretCode("ITEM1", 1, "FR", "FR", True))
        Assert.Equal(-1, clsEcotaxe.GetFretCode("ITEM1", 1, "DE", "BE", False))
        Assert.Equal(2.5, clsEcotaxe.GetUnitPrice("ITEM1", 1, dDoc, "DE", "FR", False))
        ' A document dated 01/02/2027 falls after the 01/01/2027 price line, so the unit price is
        ' 3 instead of 2.5.
        Assert.Equal(3, clsEcotaxe.GetUnitPrice("ITEM1", 1, New Date(2027, 2, 1), "FR", "FR", False))
        ' ITEM2 follows D2, a price by weight: 0.5 × 1.25 = 0.625.
        Assert.Equal(0.625, clsEcotaxe.GetUnitPrice("ITEM2", 1, dDoc, "FR", "FR", False))
        ' For one unit, 0.625 comes back as 0.62; for three units of ITEM1 the amount is 2.5 × 3 =
        ' 7.5.
        Assert.Equal(0.62, clsEcotaxe.GetAmount("ITEM2", 1, dDoc, "FR", "FR", False, 1))
        Assert.Equal(7.5, clsEcotaxe.GetAmount("ITEM1", 1, dDoc, "FR", "FR", False, 3))
        ' An excluded customer, or countries without the freight, give an amount of 0.
        Assert.Equal(0, clsEcotaxe.GetAmount("ITEM1", 1, dDoc, "FR", "FR", True, 3))
        Assert.Equal(0, clsEcotaxe.GetAmount("ITEM1", 1, dDoc, "DE", "DE", False, 3))
        Assert.Equal({1, 2, 0}, {1, 0, 5}.Select(Function(f) clsEcotaxe.GetFretLineNum("ITEM1", f)))
        ' Only expenses whose calculation type is 'E' are listed, so freight 3 is left out.
        Assert.Equal({"1=DEEE", "2=SORECOP"}, clsEcotaxe.GetFretsSAPList(SBOTools.ADO.ADOcnSBO).Select(Function(kv) kv.Key & "=" & kv.Value))
    End Sub

    <Fact>
    Public Sub CustomerGivesTheVatCodeAndTheExclusion()
        InstalledCompany()
        ' The VAT code is the customer's VAT group from OCRD.
        Assert.Equal("FR20", clsEcotaxe.GetVatCode("C1"))
        Assert.False(clsEcotaxe.CardCodeIsExclude("C1"))
        Assert.True(clsEcotaxe.CardCodeIsExclude("C2"))
    End Sub

    <Fact>
    Public Sub ApplicationCountryRowAddedInTheWindowIsStored()
        InstalledCompany()
        AnswerDialogs(Sub() clsEcotaxe.ShowApplicationCountryParams(SBOTools.ADO.ADOcnSBO),
                      Sub(f)
                          ' The row is added straight to the grid's data source, as a freight
                          ' shown as "code - name" with a country in lower case.
                          CType(CType(f.Controls("dgvPays"), DataGridView).DataSource, DataTable).Rows.Add("2 - SORECOP", "be")
                          CType(f.Controls("btnOK"), Button).PerformClick()
                      End Sub)
        ' The new row is stored as freight 2 with the country in upper case, after the France row.
        Assert.Equal("1|FR 2|BE", Rows("SELECT ""U_FretSAP"", ""U_Pays"" FROM ""@OPT1_ECOTAXEP"" ORDER BY ""Code"""))
    End Sub

End Class
