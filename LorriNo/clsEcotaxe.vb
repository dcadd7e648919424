' Installs and queries the ecotaxe rule system of a SAPbobsCOM company database. CheckInstall is
' the only public entry point for installation and runs its private steps in a fixed order: user
' tables and fields, the OPT1_ECOTAXE object, migration of the older DEEE/SORECOP tables, the
' three rule fields on OITM, SQL functions and procedures, then formatted searches. Those steps
' share the company and ADO connection held by SBOTools, and they build each rule as one header
' with one OPT1_ECOTAXEL child line, either copied from the old tables or read from bundled CSV
' files. The public lookup functions fill the same query resources the formatted searches use,
' replacing form-field tokens with quoted literals and running the result through
' SBOTools.GetSelect.
Imports System.Runtime.InteropServices
Imports IXVINOR_ClassLib

''' <summary>
''' Gestion de l'Ecotaxe sur Opti-One
''' </summary>
''' <remarks></remarks>
Public Class clsEcotaxe
    ''' <summary>
    ''' Used both as the category under which every formatted search is registered and as the prefix
    ''' of the OITM rule fields (OPT1_Ecotaxe1 to OPT1_Ecotaxe3). The UPDATE in SwitchParams and the
    ''' queries in GetFretLineNum spell those column names out, so changing this value also means
    ''' changing those queries.
    ''' </summary>
    Private Const CategoryFMS As String = "OPT1_Ecotaxe"

    ''' <summary>
    ''' Verifie si les conditions d'utilisation sont réunies
    ''' </summary>
    ''' <param name="pOverridesFMS">Force la réinstallation de l'ensemble des FMS OPT1_Ecotaxe</param>
    ''' <returns>'true' si les composants de l'installation ont été modifiés</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckInstall(Optional ByVal pOverridesFMS As Boolean = False) As Boolean
        Dim lResult As Boolean

        ' Returns True when the user fields, user tables or the object were changed by pass 1, the
        ' object step or pass 2. The migration, SQL and search steps can only throw, so they never
        ' change the result.
        Call SBOTools.AddLog("Installation de la gestion de l'Ecotaxe", 3)
        Call SBOTools.ADO.VerifCnx()

        ' Installation des UMDs => la passe 1 ss rep OPT1
        Call SBOTools.AddLog("Installation des TUs / ZUs (1ère passe)", 4)
        ' Pass 1 must run before the object is created, so that the user tables described in the
        ' .o1umd file exist when the object definition refers to them.
        lResult = clsEcotaxe.CheckInstallUMD(1)

        ' Installation de l'UDO
        Call SBOTools.AddLog("Installation de l'UDO", 4)
        ' VB's Or evaluates both operands, so CheckInstallUDO runs even when lResult is already
        ' True. OrElse here would skip the step.
        lResult = lResult Or clsEcotaxe.CheckInstallUDO()

        ' Récupération du paramétrage antérieur à V9.4 (si DEEE/SORECOP présents)
        Call SBOTools.AddLog("Récupération des règles d'ecotaxe (ancien système vers le nouveau)", 4)
        ' Pass 1 of SwitchParams needs the OPT1_ECOTAXE object from the step above, because it
        ' writes rules through its general service.
        Call clsEcotaxe.SwitchParams(SBOTools.ADO.ADOcnSBO, 1)

        ' Re-Installation des UMDs => la passe 2 ss rep OPT1
        Call SBOTools.AddLog("Installation des TUs / ZUs (2ème passe)", 4)
        ' The OITM rule fields are created only after the object exists, because on recent
        ' versions they are linked to it through LinkedUDO.
        lResult = lResult Or clsEcotaxe.CheckInstallUMD(2)

        ' Réplication du paramétrage de la DEEE et la SORECOP dans le champ U_OPT1_Ecotaxe1
        Call SBOTools.AddLog("Réplication du paramétrage DEEE/SORECOP dans les articles avec les règles d'Ecotaxe", 4)
        ' This copy reads U_OPT1_Ecotaxe1 to 3, so it needs the fields created by pass 2 just
        ' above.
        Call clsEcotaxe.SwitchParams(SBOTools.ADO.ADOcnSBO, 2)

        ' Installations des fonctions SQL
        Call SBOTools.AddLog("Installation des fonctions SQL", 4)
        Call clsEcotaxe.CheckInstallSQL(SBOTools.ADO.ADOcnSBO)

        ' Installations des FMS
        Call SBOTools.AddLog("Installation des FMS", 4)
        ' Without pOverridesFMS the formatted searches are not touched at all, even on a first
        ' install.
        If pOverridesFMS Then Call clsEcotaxe.CheckInstallFMS()

        Return lResult
    End Function

    ''' <summary>
    ''' Installation des zones utilisateur côté système
    ''' </summary>
    ''' <returns>True si des modifications ont été effectuées</returns>
    ''' <remarks></remarks>
    Private Shared Function CheckInstallUMD(ByVal pNumPasse As Integer, _
                                            Optional ByRef pPBWinForm As System.Windows.Forms.ProgressBar = Nothing, _
                                            Optional ByRef pLabelWinForm As System.Windows.Forms.Label = Nothing) As Boolean
        ' Pass 1 delegates to SBOTools.CheckInstall with the definition file and passes the
        ' optional progress bar and label to it. Pass 2 creates the three OITM rule fields itself.
        ' Any pass number other than 1 is treated as pass 2. The result is True only if something
        ' was added.
        Dim lResult As Boolean
        Dim lNum As Integer
        Dim lOITM_Ecotaxe As SAPbobsCOM.UserFieldsMD

        Try
            ' The .o1umd file is read from the Ecotaxe folder under the application path.
            If pNumPasse = 1 Then
                ' Controle d'installation situationnelle => 1re passe

                lResult = SBOTools.CheckInstall(IXVINOR_ClassLib.Objets.AppPath(True) & "Ecotaxe\Ecotaxes.o1umd", True, False, False, False, pPBWinForm, pLabelWinForm)
            Else
                ' 2eme  passe

                lNum = 1
                ' Runs for lNum = 1, 2 and 3 (do-while, so the body always runs at least once) and
                ' creates only the fields that are still missing. A rerun therefore adds nothing
                ' and leaves lResult False.
                Do
                    If Not SBOTools.UDFExists("OITM", clsEcotaxe.CategoryFMS & lNum.ToString) Then
                        ' Le champs OITM.U_OPT1_Ecotaxe1 n'existe pas => on le crée et que si on le crée, on évoluera le paramétrage le cas échéant

                        lOITM_Ecotaxe = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                        lOITM_Ecotaxe.TableName = "OITM"
                        lOITM_Ecotaxe.Name = clsEcotaxe.CategoryFMS & lNum.ToString
                        lOITM_Ecotaxe.Description = "Règle Ecotaxe " & lNum.ToString
                        ' Alphanumeric of size 30, holding the Code of an OPT1_ECOTAXE rule;
                        ' GetFretLineNum joins on it against "@OPT1_ECOTAXE".Code.
                        lOITM_Ecotaxe.Type = SAPbobsCOM.BoFieldTypes.db_Alpha
                        lOITM_Ecotaxe.Size = 30
                        ' For versions above 920000 the field is linked to the object directly.
                        ' For versions below, the user is asked to link it by hand by the warning
                        ' shown after the loop.
                        If SBOTools.SBOcomp.Version > 920000 Then
                            lOITM_Ecotaxe.LinkedUDO = "OPT1_ECOTAXE"
                        End If

                        ' Add returns 0 on success. Any other value aborts the pass, and the
                        ' company's last error text goes into the message.
                        If lOITM_Ecotaxe.Add <> 0 Then Throw New Exception("Impossible de créer le champ '" & clsEcotaxe.CategoryFMS & lNum.ToString & "' pour la table 'OITM' : " & SBOTools.SBOcomp.GetLastErrorDescription)

                        ' Each iteration gets a new UserFieldsMD object, so the COM reference is
                        ' released before the next field is created.
                        If Marshal.IsComObject(lOITM_Ecotaxe) Then Call Runtime.InteropServices.Marshal.ReleaseComObject(lOITM_Ecotaxe)

                        lResult = True
                    End If

                    lNum += 1
                Loop While lNum <= 3

                ' The warning is shown only if at least one field was created in this run.
                If lResult AndAlso SBOTools.SBOcomp.Version < 920000 Then Call MsgBox("ATTENTION : Pour les ZUs OITM.U_OPT1_Ecotaxe1 (2 et 3), vous devez faire le lien avec l'UDO OPT1_ECOTAXE", MsgBoxStyle.Exclamation, "Installation manuelle")
            End If

            Return lResult
        Catch ex As Exception
            ' The pass number chooses the ordinal suffix in the message: 1 gives "ère", any other
            ' value gives "ème". The stack trace is appended to the message and the original
            ' exception stays as InnerException.
            Throw New Exception("Erreur lors de l'installation des TUs / ZUs (" & pNumPasse.ToString & IIf(pNumPasse = 1, "ère", "ème") & " passe) : " & ex.Message & vbNewLine & ex.StackTrace, ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates the OPT1_ECOTAXE object from an XML resource if the company does not have it yet,
    ''' and in every case registers the search for the object's expense code. Returns True only when
    ''' the object was created.
    ''' </summary>
    Private Shared Function CheckInstallUDO() As Boolean
        Try
            Dim lFMSName As String
            Dim lResult As Boolean
            Dim lOPT1_EcotaxeUDO As SAPbobsCOM.UserObjectsMD
            Dim lxmlDoc As Xml.XmlDocument

            lResult = False
            lOPT1_EcotaxeUDO = SBOTools.SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)
            ' GetByKey returns False when no object with this code is registered, and only then is
            ' the XML import attempted.
            If Not lOPT1_EcotaxeUDO.GetByKey("OPT1_ECOTAXE") Then
                ' These two settings make GetBusinessObjectFromXML below read the definition as an
                ' XML string in import/export format.
                SBOTools.SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
                SBOTools.SBOcomp.XMLAsString = True

                lxmlDoc = New Xml.XmlDocument

                ' Versions above 910200 use the v9_1 definition and all other versions use v9_0.
                ' The XmlDocument load also checks that the resource is well-formed before it is
                ' passed on.
                If SBOTools.SBOcomp.Version > 910200 Then
                    lxmlDoc.InnerXml = My.Resources.resEcotaxes.XML_UDO_v9_1
                Else
                    lxmlDoc.InnerXml = My.Resources.resEcotaxes.XML_UDO_v9_0
                End If
                ' The metadata object used for the lookup is released before the variable is
                ' pointed at the object built from XML.
                If Marshal.IsComObject(lOPT1_EcotaxeUDO) Then Call Runtime.InteropServices.Marshal.ReleaseComObject(lOPT1_EcotaxeUDO)
                lOPT1_EcotaxeUDO = SBOTools.SBOcomp.GetBusinessObjectFromXML(lxmlDoc.InnerXml, 0)

                If lOPT1_EcotaxeUDO.Add <> 0 Then Throw New Exception("Impossible de créer l'UDO OPT1_ECOTAXE : " & SBOTools.SBOcomp.GetLastErrorDescription)

                lResult = True
            End If
            ' Runs on both branches, so the object from GetByKey or from the XML import is
            ' released before the search is registered.
            If Marshal.IsComObject(lOPT1_EcotaxeUDO) Then Call Runtime.InteropServices.Marshal.ReleaseComObject(lOPT1_EcotaxeUDO)

            lOPT1_EcotaxeUDO = Nothing

            ' Récuperation du Frais de port associé
            lFMSName = "UDO \ Fret SAP associé"
            ' Registered even when the object already existed, so a rerun also restores this
            ' search. Any non-zero return counts as a failure and is reported with the company's
            ' last error text.
            If SBOTools.CheckFormatedSearch(clsEcotaxe.CategoryFMS, lFMSName, My.Resources.resEcotaxes.FMS_UDOExpnsCode, "UDO_FT_OPT1_ECOTAXE", "18_U_E", "-1", Nothing, True) <> 0 Then
                Throw New Exception("Erreur sur " & lFMSName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)
            End If

            Return lResult
        Catch ex As Exception
            Throw New Exception("Erreur lors de l'installation de l'UDO : " & ex.Message & vbNewLine & ex.StackTrace, ex)
        End Try
    End Function

    ''' <summary>
    ''' Installation des UDOs pour la DEEE et la SORECOP à partir du paramétrage actuel
    ''' </summary>
    ''' <param name="ADOcomp"></param>
    ''' <remarks></remarks>
    Private Shared Sub SwitchParams(ByRef ADOcomp As ADODB.Connection, _
                                    ByVal pNumPasse As Integer)
        ' Pass 1 copies the old DEEE and SORECOP tables into OPT1_ECOTAXE rules, or loads default
        ' rules from CSV when an old table is absent. It does nothing when OPT1_ECOTAXE already
        ' holds rows. Pass 2 fills the new OITM rule fields from the old DEEE/SORECOP item fields.
        Dim lGS As SAPbobsCOM.GeneralService
        Dim lDT As DataTable
        Dim lSQL As String
        Dim lExpnsCodeDEEE As Integer
        Dim lGD As SAPbobsCOM.GeneralData
        Dim lGD_Linked As SAPbobsCOM.GeneralData
        Dim lGDC_Linked As SAPbobsCOM.GeneralDataCollection

        If pNumPasse = 1 Then
            Try
                ' Vérification de la mise en place de l'Ecotaxe via les UDTs ; si elles existent => récupération du paramétrage
                lGS = SBOTools.SBOcomp.GetCompanyService.GetGeneralService("OPT1_ECOTAXE")

                ' The count guard makes pass 1 run once only: as soon as any rule exists, the
                ' whole migration, including the expense-code dialogs, is skipped.
                lSQL = "SELECT COUNT(""Code"") AS ""Nb"" FROM ""@OPT1_ECOTAXE"""
                lDT = ADOTools.QueryToDataTable(lSQL, ADOcomp, "")
                If lDT.Rows(0).Item(0) = 0 Then
                    ' Stays 0 when the DEEE expense code cannot be read, because the lookup error
                    ' is swallowed below and 0 is then written into every copied DEEE rule.
                    lExpnsCodeDEEE = 0

                    ' Récupération du paramétrage DEEE
                    Try
                        ' Save code sap pour DEEE
                        Try
                            lExpnsCodeDEEE = SBOTools.ParamsStdO1.GetFretCode(SBOTools.ParamsStdO1.en_ParamStdO1Type.DEEE)
                        Catch ex As Exception
                        End Try

                        lSQL = "SELECT * FROM ""@OPT1_DEEE"""
                        Try
                            ' Any failure of this query is replaced by the exact text "Pas de
                            ' table DEEE". The outer handler compares that text to tell a missing
                            ' table from a real copy error, so both strings must stay identical.
                            lDT = ADOTools.QueryToDataTable(lSQL, ADOcomp, "DEEE")
                        Catch ex As Exception
                            Throw New Exception("Pas de table DEEE")
                        End Try

                        ' Each DEEE row becomes one rule header with one child line. Code, name,
                        ' description, thresholds, category and flow come from the row, and all
                        ' rows share lExpnsCodeDEEE.
                        For Each lDR As DataRow In lDT.Rows
                            ' Crée des entêtes de l'ODT ECOTAXE à partir des entêtes de l'UDT DEEE
                            lGD = lGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                            clsEcotaxe.GeneralDataSetProperty(lGD, "Code", lDR.Item("Code"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "Name", lDR.Item("Name"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_Description", lDR.Item("U_Description"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierBas", lDR.Item("U_PallierBas"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierHaut", lDR.Item("U_PallierHaut"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_Categorie", lDR.Item("U_Categorie"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_Flux", lDR.Item("U_Flux"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_ExpnsCode", lExpnsCodeDEEE)

                            ' Récupération des lignes
                            lGDC_Linked = lGD.Child("OPT1_ECOTAXEL")
                            ' The price type and amount go into the single OPT1_ECOTAXEL child
                            ' line, not into the header.
                            lGD_Linked = lGDC_Linked.Add
                            clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_TypePrix", lDR.Item("U_TypePrix"))
                            clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_MontantS", lDR.Item("U_MontantS"))

                            ' Each row is added on its own. If a later row fails, the rules
                            ' already added stay in the table, and the count guard above then
                            ' stops pass 1 from running again.
                            lGS.Add(lGD)
                        Next
                    Catch ex As Exception
                        ' Only the "no table" text leads to the fallback. Any other error,
                        ' including a failed Add, is wrapped and rethrown, and the SORECOP part is
                        ' then skipped.
                        If ex.Message <> "Pas de table DEEE" Then Throw New Exception("Erreur sur la copie de la DEEE : " & ex.Message & vbNewLine & ex.StackTrace, ex)

                        ' Pas de table DEEE => Monte une boite de droite pour que l'utilisateur puisse associé le Frais SAP à utiliser
                        Dim lForm As New frmEcotaxe_FretChoice("DEEE")
                        Call lForm.ShowDialog()

                        ' The dialog's ExpnsCode is read after it closes. The defaults are loaded
                        ' only for a positive code, so 0 or a negative value leaves DEEE without
                        ' rules.
                        lExpnsCodeDEEE = lForm.ExpnsCode

                        If lExpnsCodeDEEE > 0 Then clsEcotaxe.CheckInstallDEEE(lGS, lExpnsCodeDEEE)
                    End Try

                    ' Récupération du paramétrage SORECOP
                    Dim lExpnsCodeSORECOP As Integer
                    ' Unlike DEEE, copied SORECOP rules get expense code 0, because this variable
                    ' is set only in the fallback path below.
                    lExpnsCodeSORECOP = 0
                    Try
                        lSQL = "SELECT * FROM ""@OPT1_SORECOP"""
                        Try
                            lDT = ADOTools.QueryToDataTable(lSQL, ADOcomp, "SORECOP")
                        Catch ex As Exception
                            Throw New Exception("Pas de table SORECOP")
                        End Try

                        For Each lDR As DataRow In lDT.Rows
                            ' Crée des entêtes de l'ODT ECOTAXE à partir des entêtes de l'UDT SORECOP
                            lGD = lGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                            clsEcotaxe.GeneralDataSetProperty(lGD, "Code", lDR.Item("Code"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "Name", lDR.Item("Name"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_Description", lDR.Item("U_Description"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierBas", lDR.Item("U_PallierBas"))
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierHaut", lDR.Item("U_PallierHaut"))
                            ' The SORECOP table has no category or flow columns, so both are fixed
                            ' to "SORECOP". CheckInstallSORECOP does the same for the CSV
                            ' defaults.
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_Categorie", "SORECOP")
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_Flux", "SORECOP")
                            clsEcotaxe.GeneralDataSetProperty(lGD, "U_ExpnsCode", lExpnsCodeSORECOP)

                            ' Récupération des lignes
                            lGDC_Linked = lGD.Child("OPT1_ECOTAXEL")
                            lGD_Linked = lGDC_Linked.Add
                            clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_TypePrix", lDR.Item("U_TypePrix"))
                            clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_MontantS", lDR.Item("U_MontantS"))

                            lGS.Add(lGD)
                        Next
                    Catch ex As Exception
                        ' Same message test as for DEEE: only "Pas de table SORECOP" leads to the
                        ' dialog, and any other error is wrapped and rethrown.
                        If ex.Message <> "Pas de table SORECOP" Then Throw New Exception("Erreur sur la copie de la SORECOP : " & ex.Message & vbNewLine & ex.StackTrace, ex)

                        ' Pas de table SORECOP => Monte une boite de droite pour que l'utilisateur puisse associé le Frais SAP à utiliser
                        Dim lForm As New frmEcotaxe_FretChoice("SORECOP")
                        Call lForm.ShowDialog()

                        lExpnsCodeSORECOP = lForm.ExpnsCode

                        ' The defaults are loaded only for a positive expense code chosen by the
                        ' user.
                        If lExpnsCodeSORECOP > 0 Then clsEcotaxe.CheckInstallSORECOP(lGS, lExpnsCodeSORECOP)
                    End Try
                End If

                ' The general service is released only when this point is reached. When an
                ' exception leaves the block early, the release is skipped.
                If Marshal.IsComObject(lGS) Then Runtime.InteropServices.Marshal.ReleaseComObject(lGS)
            Catch ex As Exception
                Throw New Exception("Erreur lors de la récupération des règles d'ecotaxe (ancien système vers le nouveau) : " & ex.Message, ex)
            End Try
        Else
            Try
                ' Recopie des paramétrages standards DEEE/SORECOP dans la ZU "U_OPT1_Ecotaxe1"
                If SBOTools.UDFExists("OITM", "OPT1_DEEE") AndAlso SBOTools.UDFExists("OITM", "OPT1_SORECOP") Then
                    ' Only items whose three rule fields are all NULL are changed, so items
                    ' already set up are never overwritten and a second run changes nothing. DEEE
                    ' goes into slot 1, SORECOP into slot 2, and slot 3 stays NULL.
                    lSQL = "UPDATE ""OITM"" SET ""U_OPT1_Ecotaxe1"" = ""U_OPT1_DEEE"", ""U_OPT1_Ecotaxe2"" = ""U_OPT1_SORECOP"" WHERE ""U_OPT1_Ecotaxe1"" IS NULL AND ""U_OPT1_Ecotaxe2"" IS NULL AND ""U_OPT1_Ecotaxe3"" IS NULL"

                    ' Runs only when both old OITM fields exist. If either is missing the copy is
                    ' skipped without a message.
                    ADOcomp.Execute(lSQL)
                End If
            Catch ex As Exception
                Throw New Exception("Erreur lors de la réplication du paramétrage DEEE/SORECOP dans les articles avec les règles d'Ecotaxe : " & ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Installation des fonctions SQL
    ''' </summary>
    ''' <param name="pADOComp"></param>
    ''' <remarks></remarks>
    Private Shared Sub CheckInstallSQL(ByRef pADOComp As ADODB.Connection)
        Dim lFNName As String
        Dim lFNDefinition As String
        Dim lFN1ParamName As String
        Dim lFN1ParamDef As String
        Dim lFN1ParamNameNew As String

        ' lFNName always holds the object being installed, so each inner handler can put it at the
        ' start of its error message.
        lFNName = ""
        Try
            Try
                ' Installation des fonctions SQL et actions nécessaires à l'installation des FMS Ecotaxe2
                lFNName = "OPT1_Ecotaxe_fnGetUnitPrice_Weight"
                Call SBOTools.AddLog("Création de la fonction " & lFNName, 5)
                ' Each object is created only when missing. An existing function is never compared
                ' with the resource, except for the two archive cases below.
                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, lFNName, SBOTools.SBOcomp.DbServerType) Then
                    ' IsB1HVersion chooses the HANA or MSSQL script for every object in this
                    ' method.
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_Weight_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_Weight_MSSQL))
                End If

                lFNName = "OPT1_Ecotaxe_fnGetUnitPrice_CapStockage"
                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, lFNName, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_CapStockage_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_CapStockage_MSSQL))
                End If

                ' Lancement du FMS "OPT1_Ecotaxe_fnGetExpnsCode" pour exploiter le code Frais du paramétrage de la DEEE/SORECOP (si la fonction existe déjà, elle est archivée avec un suffixe de date)
                lFN1ParamNameNew = ""
                lFN1ParamName = ""

                lFNName = "OPT1_Ecotaxe_fnGetExpnsCode"
                lFN1ParamName = lFNName

                ' Three outcomes: missing, so it is created; present with exactly two parameters,
                ' so it is archived and replaced; present with any other parameter count, so it is
                ' left as it is.
                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, lFNName, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_HANA, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_MSSQL))
                ElseIf ADOTools.GetParametersOfFunction(pADOComp, , lFNName).Count = 2 Then
                    ' The current definition is read before anything is dropped, so the archive
                    ' copy keeps its body.
                    lFN1ParamDef = ADOTools.ObjectDefinition(pADOComp, , lFNName)

                    ' The suffix is "_" followed by today's year, month and day as eight digits.
                    ' Archiving twice on the same day therefore tries to create the same name
                    ' twice.
                    lFN1ParamNameNew = lFNName & "_" & Format(Now, "yyyyMMdd")

                    ' String.Replace changes every occurrence of the name in the definition,
                    ' including the header and any call of itself. The archive is created before
                    ' the drop, so if it fails the original function stays in place.
                    pADOComp.Execute(lFN1ParamDef.Replace(lFNName, lFN1ParamNameNew))
                    ' The drop comes before the new script runs, so the new definition can reuse
                    ' the name.
                    ADOTools.DropFunction(pADOComp, , lFNName, ADOTools.en_DataServerTypes.RelSQL)
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_HANA, My.Resources.resEcotaxes.SQL_fnGetExpnsCode_MSSQL))
                End If
            Catch ex As Exception
                Throw New Exception(lFNName & " : " & ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try

            Try
                ' Lancement du FMS "OPT1_Ecotaxe_fnGetUnitPrice" pour exploiter le code Frais du paramétrage de la DEEE/SORECOP (si la fonction existe déjà, elle est archivée avec un suffixe de date)
                lFNName = "OPT1_Ecotaxe_fnGetUnitPrice"

                ' Same three outcomes as fnGetExpnsCode, except that the archive case is a
                ' function with exactly three parameters.
                If Not ADOTools.FunctionExists(pADOComp, SBOTools.SBOcomp.CompanyDB, lFNName, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_MSSQL))
                ElseIf ADOTools.GetParametersOfFunction(pADOComp, , lFNName).Count = 3 Then
                    lFNDefinition = ADOTools.ObjectDefinition(pADOComp, , lFNName)

                    ' The second Replace points the archived copy at the archived fnGetExpnsCode.
                    ' This block must therefore run after the previous one, which is the only
                    ' place lFN1ParamNameNew is set; when that one was not archived in this run,
                    ' the copy keeps calling fnGetExpnsCode.
                    pADOComp.Execute(lFNDefinition.Replace(lFNName, lFNName & "_" & Format(Now, "yyyyMMdd")).Replace(lFN1ParamName, If(lFN1ParamNameNew = "", lFN1ParamName, lFN1ParamNameNew)))
                    ADOTools.DropFunction(pADOComp, , lFNName, ADOTools.en_DataServerTypes.RelSQL)
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_HANA, My.Resources.resEcotaxes.SQL_fnGetUnitPrice_MSSQL))
                End If
            Catch ex As Exception
                Throw New Exception(lFNName & " : " & ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try

            Try
                lFNName = "OPT1_Ecotaxe_spCheckDocument"
                ' Procedures are also created only when missing. The instructions about the
                ' TransactionNotification are therefore shown once, right after creation, and
                ' never on a rerun.
                If Not ADOTools.ProcedureExists(pADOComp, SBOTools.SBOcomp.CompanyDB, lFNName, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_spCheckDocument_HANA, My.Resources.resEcotaxes.SQL_spCheckDocument_MSSQL))

                    Dim lMsg As String
                    Dim lTitle As String

                    ' lMsg is used only when the user declines the clipboard copy. It is then
                    ' shown together with the snippet so the text can be copied by hand.
                    lMsg = "ATTENTION : L'appel de la procédure """ & lFNName & """ doit être ajouté la TransactionNotification avec le script suivant :" & vbNewLine
                    Dim lSQL As String
                    lSQL = "-- OPT1_Ecotaxe : Blocage des documents non conformes (montant de fret en ligne avec exclusion)" & vbNewLine
                    ' The snippet is written in the dialect of the server in use: HANA syntax uses
                    ' CALL with :parameters, MSSQL uses EXEC with @parameters. It covers object
                    ' types 23 and 17.
                    If SBOTools.IsB1HVersion Then
                        lSQL &= "IF LEFT(:object_type, 20) = '23' OR LEFT(:object_type, 20) = '17' THEN" & vbNewLine & vbTab & "CALL """ & lFNName & """ (CAST(:list_of_cols_val_tab_del AS INTEGER), LEFT(:object_type, 20), :error, :error_message);" & vbNewLine & "END IF;"
                    Else
                        lSQL &= "IF @object_type IN ('23', '17')" & vbNewLine & "BEGIN" & vbNewLine & vbTab & "EXEC """ & lFNName & """ @list_of_cols_val_tab_del, @object_type, @error, @error_message" & vbNewLine & "END"
                    End If
                    lTitle = "Installation de la procédure " & lFNName
                    ' Yes copies only the snippet, without lMsg, to the clipboard. The next
                    ' message box then blocks the install until the user confirms.
                    If MsgBox("Voulez-vous mettre la partie d'instruction SQL dans votre presse papier pour procéder à la modification de la TransactionNotification ?", MsgBoxStyle.YesNo, lTitle) = MsgBoxResult.Yes Then
                        My.Computer.Clipboard.SetText(lSQL, TextDataFormat.Text)
                        MsgBox("Une fois la TransactionNotification modifiée, veuillez cliquer sur le bouton ""OK"" pour continuer.", MsgBoxStyle.Information, lTitle)
                    Else
                        MsgBox(lMsg & lSQL, MsgBoxStyle.Information, lTitle)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(lFNName & " : " & ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try

            Try
                lFNName = "OPT1_Ecotaxe_spCheckItem"
                ' Same pattern as spCheckDocument, but the snippet applies to object type 4.
                If Not ADOTools.ProcedureExists(pADOComp, SBOTools.SBOcomp.CompanyDB, lFNName, SBOTools.SBOcomp.DbServerType) Then
                    pADOComp.Execute(IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.SQL_spCheckItem_HANA, My.Resources.resEcotaxes.SQL_spCheckItem_MSSQL))

                    Dim lMsg As String
                    Dim lTitle As String

                    lMsg = "ATTENTION : L'appel de la procédure """ & lFNName & """ doit être ajouté la TransactionNotification avec le script suivant :" & vbNewLine
                    Dim lSQL As String
                    lSQL = "-- OPT1_Ecotaxe : Blocage des articles non conformes (Au moins 2 Ecotaxes sur frets non cumulables)" & vbNewLine
                    If SBOTools.IsB1HVersion Then
                        lSQL &= "IF LEFT(:object_type, 20) = '4' THEN" & vbNewLine & vbTab & "CALL """ & lFNName & """ (CAST(:list_of_cols_val_tab_del AS INTEGER), LEFT(:object_type, 20), :error, :error_message);" & vbNewLine & "END IF;"
                    Else
                        lSQL &= "IF @object_type = '4'" & vbNewLine & "BEGIN" & vbNewLine & vbTab & "EXEC """ & lFNName & """ @list_of_cols_val_tab_del, @object_type, @error, @error_message" & vbNewLine & "END"
                    End If
                    lTitle = "Installation de la procédure " & lFNName
                    If MsgBox("Voulez-vous mettre la partie d'instruction SQL dans votre presse papier pour procéder à la modification de la TransactionNotification ?", MsgBoxStyle.YesNo, lTitle) = MsgBoxResult.Yes Then
                        My.Computer.Clipboard.SetText(lSQL, TextDataFormat.Text)
                        MsgBox("Une fois la TransactionNotification modifiée, veuillez cliquer sur le bouton ""OK"" pour continuer.", MsgBoxStyle.Information, lTitle)
                    Else
                        MsgBox(lMsg & lSQL, MsgBoxStyle.Information, lTitle)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(lFNName & " : " & ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        Catch ex As Exception
            ' The inner message already starts with the object name. This handler adds the step
            ' name but, unlike the inner ones, no stack trace.
            Throw New Exception("Erreur lors de l'installation des fonctions SQL : " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each document form, registers three searches for each of the three freight slots
    ''' (expense code, unit price, VAT code) and one exclusion search, then two searches on the
    ''' OPT1_ECOTAXEP user-table form. Any non-zero return from SBOTools.CheckFormatedSearch stops
    ''' the install.
    ''' </summary>
    Private Shared Sub CheckInstallFMS()
        Try
            Dim lNbFrets As Integer
            Dim lOBJECTS As Collection
            Dim lExpnsCodeCols As Collection
            Dim lVatCodeCols As Collection
            Dim lAmountCols As Collection
            Dim lObject As Duplet
            Dim lNum As Integer
            Dim lFMSName As String

            ' Construction de la collection des FMS à installer
            ' - Cela permet de définir des constantes dans de la collection et de souplifier la construction des FMS
            lNbFrets = 3

            ' The three collections are indexed by freight number: for slot n they give the matrix
            ' column for the expense code, the amount and the VAT code, and the VAT search reuses
            ' the expense-code column of the same slot.
            lExpnsCodeCols = New Collection
            ' Keys are strings, so a lookup like lExpnsCodeCols(lNum.ToString) goes by key. Passing an
            ' Integer to a Collection would index by 1-based position instead. Freight numbers 1
            ' to 3 must keep the same key in all three collections.
            lExpnsCodeCols.Add("111", "1")
            lExpnsCodeCols.Add("115", "2")
            lExpnsCodeCols.Add("119", "3")

            lAmountCols = New Collection
            lAmountCols.Add("112", "1")
            lAmountCols.Add("116", "2")
            lAmountCols.Add("120", "3")

            lVatCodeCols = New Collection
            lVatCodeCols.Add("127", "1")
            lVatCodeCols.Add("133", "2")
            lVatCodeCols.Add("145", "3")

            ' Each Duplet pairs a form identifier (Code) with the document header table (Value).
            ' Value fills the @[Table] token and also gives the derived @[Table12] name.
            lOBJECTS = New Collection
            lOBJECTS.Add(New Duplet("149", "OQUT")) ' Marketing doc
            lOBJECTS.Add(New Duplet("139", "ORDR")) ' Marketing doc

            lFMSName = ""
            For Each lObject In lOBJECTS
                For lNum = 1 To lNbFrets
                    ' The expense-code search is named per table and slot, for example "ORDR /
                    ' Fret 2".
                    lFMSName = lObject.Value & " / Fret " & lNum.ToString
                    ' @[Table12] is the table name without its first letter, followed by "12":
                    ' "OQUT" gives "QUT12" and "ORDR" gives "RDR12". "@[Table]" does not match
                    ' inside "@[Table12]", so the order of the replacements does not matter.
                    If SBOTools.CheckFormatedSearch(clsEcotaxe.CategoryFMS, lFMSName, _
                                                    My.Resources.resEcotaxes.FMS_GetExpnsCode.Replace("@[FretNum]", lNum.ToString).Replace("@[Table]", lObject.Value).Replace("@[Table12]", Microsoft.VisualBasic.Right(lObject.Value, lObject.Value.Length - 1) & "12"), _
                                                    lObject.Code, _
                                                    "38", lExpnsCodeCols(lNum.ToString), "1", True) <> 0 Then Throw New Exception("Erreur sur " & lFMSName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

                    ' The unit-price search uses the same tokens but the amount column of the
                    ' slot, and the suffix "(DI)" keeps its name apart from the expense-code
                    ' search.
                    lFMSName = lObject.Value & " / Fret " & lNum.ToString & " (DI)"

                    If SBOTools.CheckFormatedSearch(clsEcotaxe.CategoryFMS, lFMSName, _
                                                    My.Resources.resEcotaxes.FMS_GetUnitPrice.Replace("@[FretNum]", lNum.ToString).Replace("@[Table]", lObject.Value).Replace("@[Table12]", Microsoft.VisualBasic.Right(lObject.Value, lObject.Value.Length - 1) & "12"), _
                                                    lObject.Code, _
                                                    "38", lAmountCols(lNum.ToString), "21", True) <> 0 Then Throw New Exception("Erreur sur " & lFMSName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

                    lFMSName = lObject.Value & " / Fret" & lNum.ToString & " - code TVA"

                    ' Removing the slot digit from the name gives all three slots one search name,
                    ' for example "ORDR / Fret - code TVA", registered three times with different
                    ' columns. The error message still shows the name with the digit.
                    If SBOTools.CheckFormatedSearch(clsEcotaxe.CategoryFMS, lFMSName.Replace(lNum.ToString, ""), _
                                                    IIf(SBOTools.IsB1HVersion, My.Resources.resEcotaxes.FMS_GetVATCode_HANA, My.Resources.resEcotaxes.FMS_GetVATCode_MSSQL).Replace("@[Table]", lObject.Value), _
                                                    lObject.Code, _
                                                    "38", lVatCodeCols(lNum.ToString), lExpnsCodeCols(lNum.ToString), True) <> 0 Then Throw New Exception("Erreur sur " & lFMSName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)
                Next

                ' Registered once for each document form under the same name, on the header field
                ' U_OPT1_EcoExclusion.
                lFMSName = "Doc / Exclusion Ecotaxe"
                If SBOTools.CheckFormatedSearch(clsEcotaxe.CategoryFMS, lFMSName, _
                                                My.Resources.resEcotaxes.FMS_CardIsExclusion, _
                                                lObject.Code, _
                                                "U_OPT1_EcoExclusion", "-1", "4", True) <> 0 Then Throw New Exception("Erreur sur " & lFMSName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)
            Next

            lFMSName = "Pays d'application / FretSAP"
            ' These two searches target the form of the OPT1_ECOTAXEP user table, found through
            ' SBOTools.GetUserTableFormID, on the U_FretSAP and U_Pays columns, and pass False as
            ' the last argument, where every document-form search above passes True.
            If SBOTools.CheckFormatedSearch(clsEcotaxe.CategoryFMS, lFMSName, _
                                            My.Resources.resEcotaxes.FMS_UDOExpnsCode, _
                                            SBOTools.GetUserTableFormID("OPT1_ECOTAXEP"), _
                                            "3", "U_FretSAP", Nothing, False) <> 0 Then Throw New Exception("Erreur sur " & lFMSName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)

            lFMSName = "Pays d'application / Pays"
            If SBOTools.CheckFormatedSearch(clsEcotaxe.CategoryFMS, lFMSName, _
                                            My.Resources.resEcotaxes.FMS_CountryList, _
                                            SBOTools.GetUserTableFormID("OPT1_ECOTAXEP"), _
                                            "3", "U_Pays", Nothing, False) <> 0 Then Throw New Exception("Erreur sur " & lFMSName & " : " & SBOTools.SBOcomp.GetLastErrorDescription)
        Catch ex As Exception
            ' Errors thrown above already name the search. This wrapper adds the step name and
            ' keeps the original as InnerException.
            Throw New Exception("Erreur lors de l'installation des FMS : " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Affecte une valeur à une propriété d'un GeneralData (les Decimal sont convertis en Double, les valeurs nulles sont ignorées)
    ''' </summary>
    ''' <param name="pGD">Ptr sur le GeneralData à renseigner</param>
    ''' <remarks></remarks>
    Private Shared Sub GeneralDataSetProperty(ByRef pGD As SAPbobsCOM.GeneralData, ByVal pPropertyName As String, ByVal pNewValue As Object)
        ' Used for every header and line value in the migration and the CSV loads. A DBNull value
        ' leaves the property unset instead of failing, and a Decimal coming from ADO is converted
        ' to Double before it is passed to SetProperty.
        Dim lObjectType As Type

        lObjectType = pNewValue.GetType
        ' Only Decimal is converted. Strings from the CSV files and integers pass through
        ' unchanged, and any conversion is left to SetProperty.
        If lObjectType Is GetType(Decimal) Then
            pNewValue = CDbl(pNewValue)
        End If

        ' The type is read before this check, so a DBNull value still reaches it and is simply
        ' skipped.
        If pNewValue IsNot DBNull.Value Then pGD.SetProperty(pPropertyName, pNewValue)
    End Sub

    Private Shared Sub CheckInstallDEEE(ByRef pGS As SAPbobsCOM.GeneralService, _
                                        ByVal pExpnsCode As Integer)
        ' Loads the default DEEE rules from a tab-separated file, one rule per line, each with one
        ' child line. It runs only while "@OPT1_DEEE" is empty or unreadable.
        Try
            Dim lDataCount As Integer
            Try
                ' A missing table makes this query throw. That case is treated like an empty
                ' table, so the defaults are loaded.
                lDataCount = SBOTools.GetSelect("SELECT COUNT(""Code"") FROM ""@OPT1_DEEE""")
            Catch ex As Exception
                ' Une erreur est générée si la table par défaut n'existe pas
                lDataCount = 0
            End Try

            If lDataCount = 0 Then
                Dim lCSVData As String
                ' The file is read from the Ecotaxe folder next to the executable, a different
                ' folder from the one used for the .o1umd file in CheckInstallUMD.
                lCSVData = IXVINOR_ClassLib.Objets.FileRead(My.Application.Info.DirectoryPath & "\Ecotaxe\ParamsStdO1_DEEE.csv", False, True, Nothing, True)

                Dim lInputReader As System.IO.StringReader
                Dim lLineData As String
                Dim lDatas As String()

                lInputReader = New System.IO.StringReader(lCSVData)

                ' The first line is a header and is discarded. The second line is the first rule
                ' and is split before the loop starts.
                lLineData = lInputReader.ReadLine
                lLineData = lInputReader.ReadLine
                lDatas = lLineData.Split(vbTab)
                ' The loop stops at the first blank line or, through the Exit Do below, at the end
                ' of the text. Lines after a blank line are never read.
                Do Until lLineData = ""
                    ' Crée des entêtes de l'ODT ECOTAXE à partir des entêtes de l'UDT DEEE
                    Dim lGD As SAPbobsCOM.GeneralData
                    lGD = pGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                    ' Columns by index: 0 code, 1 name, 2 description, 3 and 4 lower and upper
                    ' thresholds, 5 price type, 6 amount, 7 category, 8 flow. A line with fewer
                    ' than nine columns makes the index throw.
                    clsEcotaxe.GeneralDataSetProperty(lGD, "Code", lDatas(0))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "Name", lDatas(1))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_Description", lDatas(2))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierBas", lDatas(3))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierHaut", lDatas(4))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_Categorie", lDatas(7))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_Flux", lDatas(8))
                    ' Every default rule gets the expense code chosen by the user in SwitchParams.
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_ExpnsCode", pExpnsCode)

                    ' Récupération des lignes
                    Dim lGDC_Linked As SAPbobsCOM.GeneralDataCollection
                    Dim lGD_Linked As SAPbobsCOM.GeneralData

                    lGDC_Linked = lGD.Child("OPT1_ECOTAXEL")
                    lGD_Linked = lGDC_Linked.Add
                    clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_TypePrix", lDatas(5))
                    clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_MontantS", lDatas(6))

                    Try
                        ' The failing line is quoted in the message. Rules added from earlier
                        ' lines stay in the table.
                        pGS.Add(lGD)
                    Catch ex As Exception
                        Throw New Exception("Erreur lors de l'ajout de la ligne suivante dans l'UDO 'OPT1_ECOTAXE' : '" & lLineData & "'" & vbNewLine & "Avec le message suivant : " & ex.Message, ex)
                    End Try

                    lLineData = lInputReader.ReadLine
                    ' ReadLine returns Nothing after the last line. The loop then ends here,
                    ' before the releases below, so the COM objects of the last rule are not
                    ' released by this code.
                    If lLineData Is Nothing Then Exit Do

                    lDatas = lLineData.Split(vbTab)

                    ' Each rule uses new header, collection and line objects, so they are released
                    ' before the next iteration.
                    If Marshal.IsComObject(lGD_Linked) Then Call System.Runtime.InteropServices.Marshal.ReleaseComObject(lGD_Linked)
                    If Marshal.IsComObject(lGDC_Linked) Then Call System.Runtime.InteropServices.Marshal.ReleaseComObject(lGDC_Linked)
                    If Marshal.IsComObject(lGD) Then Call System.Runtime.InteropServices.Marshal.ReleaseComObject(lGD)
                Loop
            End If
        Catch ex As Exception
            Throw New Exception("Erreur lors de l'installation du paramétrage standard Opti-One de la DEEE via le message suivant : " & ex.Message, ex)
        End Try
    End Sub

    Private Shared Sub CheckInstallSORECOP(ByRef pGS As SAPbobsCOM.GeneralService, _
                                            ByVal pExpnsCode As Integer)
        ' Same flow as CheckInstallDEEE but on the SORECOP file. Columns 7 and 8 are not read,
        ' because category and flow are fixed to "SORECOP".
        Try
            Dim lDataCount As Integer
            Try
                lDataCount = SBOTools.GetSelect("SELECT COUNT(""Code"") FROM ""@OPT1_SORECOP""")
            Catch ex As Exception
                ' Une erreur est générée si la table par défaut n'existe pas
                lDataCount = 0
            End Try

            If lDataCount = 0 Then
                Dim lCSVData As String
                lCSVData = IXVINOR_ClassLib.Objets.FileRead(My.Application.Info.DirectoryPath & "\Ecotaxe\ParamsStdO1_SORECOP.csv", False, True, Nothing, True)

                Dim lInputReader As System.IO.StringReader
                Dim lLineData As String
                Dim lDatas As String()

                lInputReader = New System.IO.StringReader(lCSVData)

                lLineData = lInputReader.ReadLine
                lLineData = lInputReader.ReadLine
                lDatas = lLineData.Split(vbTab)
                Do Until lLineData = ""
                    ' Crée des entêtes de l'ODT ECOTAXE à partir des entêtes de l'UDT SORECOP
                    Dim lGD As SAPbobsCOM.GeneralData
                    lGD = pGS.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

                    clsEcotaxe.GeneralDataSetProperty(lGD, "Code", lDatas(0))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "Name", lDatas(1))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_Description", lDatas(2))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierBas", lDatas(3))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_PallierHaut", lDatas(4))
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_Categorie", "SORECOP")
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_Flux", "SORECOP")
                    clsEcotaxe.GeneralDataSetProperty(lGD, "U_ExpnsCode", pExpnsCode)

                    ' Récupération des lignes
                    Dim lGDC_Linked As SAPbobsCOM.GeneralDataCollection
                    Dim lGD_Linked As SAPbobsCOM.GeneralData

                    lGDC_Linked = lGD.Child("OPT1_ECOTAXEL")
                    lGD_Linked = lGDC_Linked.Add
                    clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_TypePrix", lDatas(5))
                    clsEcotaxe.GeneralDataSetProperty(lGD_Linked, "U_MontantS", lDatas(6))

                    Try
                        pGS.Add(lGD)
                    Catch ex As Exception
                        Throw New Exception("Erreur lors de l'ajout de la ligne suivante dans l'UDO 'OPT1_ECOTAXE' : '" & lLineData & "'" & vbNewLine & "Avec le message suivant : " & ex.Message, ex)
                    End Try

                    lLineData = lInputReader.ReadLine
                    If lLineData Is Nothing Then Exit Do

                    lDatas = lLineData.Split(vbTab)

                    If Marshal.IsComObject(lGD_Linked) Then Call System.Runtime.InteropServices.Marshal.ReleaseComObject(lGD_Linked)
                    If Marshal.IsComObject(lGDC_Linked) Then Call System.Runtime.InteropServices.Marshal.ReleaseComObject(lGDC_Linked)
                    If Marshal.IsComObject(lGD) Then Call System.Runtime.InteropServices.Marshal.ReleaseComObject(lGD)
                Loop
            End If
        Catch ex As Exception
            Throw New Exception("Erreur lors de l'installation du paramétrage standard Opti-One de la SORECOP via le message suivant : " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Result of GetEcotaxeManagementInCompany and PromptEcotaxeManagement: no ecotaxe setup, the
    ''' older DEEE/SORECOP user tables, or the OPT1_ECOTAXE object.
    ''' </summary>
    Public Enum en_EcotaxeManagement
        None = 0
        DEEE_SORECOP_UDT = 1
        Ecotaxe_UDO = 2
    End Enum

    ''' <summary>
    ''' Récupération du code de frais correspondant aux paramètres fournis en entrée
    ''' </summary>
    ''' <param name="pItemCode">Code de l'article dont on souhaite connaître le code de frais</param>
    ''' <param name="pFretNum">Numéro du frais à renvoyer en fonction de la categoie</param>
    ''' <returns>Renvoie le code du frais à appliquer (-1 si pas de frais)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFretCode(ByVal pItemCode As String, _
                                       ByVal pFretNum As Integer, _
                                       ByVal pCountryS As String, _
                                       ByVal pCountryB As String, _
                                       ByVal pU_OPT1_EcoExclu As Boolean) As Integer
        Dim lSQL As String

        ' Uses the same query resource as the expense-code searches, but replaces whole form
        ' tokens with quoted literals, so the query can run outside a form. For example, item X1,
        ' slot 2, countries A and B and exclusion True give 'X1', 2, 'A', 'B' and 'Y'.
        lSQL = My.Resources.resEcotaxes.FMS_GetExpnsCode
        ' Each text value goes through StrClean before it is put between single quotes.
        lSQL = lSQL.Replace("$[$38.1.0]", "'" & IXVINOR_ClassLib.Objets.StrClean(pItemCode, False) & "'")
        lSQL = lSQL.Replace("@[FretNum]", pFretNum.ToString)
        lSQL = lSQL.Replace("$[@[Table12].CountryS]", "'" & IXVINOR_ClassLib.Objets.StrClean(pCountryS, False) & "'")
        lSQL = lSQL.Replace("$[@[Table12].CountryB]", "'" & IXVINOR_ClassLib.Objets.StrClean(pCountryB, False) & "'")
        ' The exclusion flag becomes the literal 'Y' or 'N'.
        lSQL = lSQL.Replace("$[@[Table].U_OPT1_EcoExclu]", "'" & IIf(pU_OPT1_EcoExclu, "Y", "N") & "'")

        ' The first value returned by the query is converted to a number by xVal, and that number
        ' is the result.
        Return IXVINOR_ClassLib.Objets.xVal(SBOTools.GetSelect(lSQL))
    End Function

    ''' <summary>
    ''' Récupération du prix unitaire de l'Ecotaxe en fonction du montant fret associé dans le système
    ''' </summary>
    ''' <param name="pItemCode">Code de l'article dont on souhaite connaître le prix Ecotaxe</param>
    ''' <returns>Renvoie le prix unitaire de l'Ecotaxe à appliquer (0 sinon)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetUnitPrice(ByVal pItemCode As String, _
                                        ByVal pFretNum As Integer, _
                                        ByVal pDocDate As Date, _
                                        ByVal pCountryS As String, _
                                        ByVal pCountryB As String, _
                                        ByVal pU_OPT1_EcoExclu As Boolean) As Double
        Dim lSQL As String

        ' The resource is filled with literals in the same way as in GetFretCode, with the
        ' document date added.
        lSQL = My.Resources.resEcotaxes.FMS_GetUnitPrice
        ' Both quantity tokens are set to 1, so the query gives the price of a single unit.
        ' GetAmount multiplies it by the real quantity.
        lSQL = lSQL.Replace("$[$38.11.NUMBER]", "1")
        lSQL = lSQL.Replace("$[$38.213.NUMBER]", "1")
        lSQL = lSQL.Replace("$[$38.1.0]", "'" & IXVINOR_ClassLib.Objets.StrClean(pItemCode, False) & "'")
        lSQL = lSQL.Replace("@[FretNum]", pFretNum.ToString)
        ' The date is formatted by SBOTools.Date2Str before it is quoted.
        lSQL = lSQL.Replace("$[$10.0.DATE]", "'" & SBOTools.Date2Str(pDocDate) & "'")
        lSQL = lSQL.Replace("$[@[Table12].CountryS]", "'" & IXVINOR_ClassLib.Objets.StrClean(pCountryS, False) & "'")
        lSQL = lSQL.Replace("$[@[Table12].CountryB]", "'" & IXVINOR_ClassLib.Objets.StrClean(pCountryB, False) & "'")
        lSQL = lSQL.Replace("$[@[Table].U_OPT1_EcoExclu]", "'" & IIf(pU_OPT1_EcoExclu, "Y", "N") & "'")

        ' Log level 6 writes the complete query with all values filled in.
        SBOTools.AddLog("clsEcotaxe.GetUnitPrice : Requête : " & lSQL, 6)

        Return IXVINOR_ClassLib.Objets.xVal(SBOTools.GetSelect(lSQL))
    End Function

    ''' <summary>
    ''' Calcul du montant Ecotaxe suivant le montant unitaire et la quantite fourrnis en entrée
    ''' </summary>
    ''' <param name="pItemCode">Code de l'article dont on souhaite connaître le prix Ecotaxe</param>
    ''' <param name="pQuantity">Quantité à utiliser pour le calcul du montant</param>
    ''' <returns>Renvoie le montant Ecotaxe à appliquer (0 sinon)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAmount(ByVal pItemCode As String, _
                                     ByVal pFretNum As Integer, _
                                     ByVal pDocDate As Date, _
                                     ByVal pCountryS As String, _
                                     ByVal pCountryB As String, _
                                     ByVal pU_OPT1_EcoExclu As Boolean, _
                                     ByVal pQuantity As Double) As Double
        ' Math.Round with two digits uses banker's rounding: a unit price of 0.0625 for quantity 2
        ' gives 0.125, which rounds to 0.12, not 0.13.
        Return Math.Round(GetUnitPrice(pItemCode, pFretNum, pDocDate, pCountryS, pCountryB, pU_OPT1_EcoExclu) * pQuantity, 2)
    End Function

    ''' <summary>
    ''' Récupération du code de la TVA pour l'Ecotaxe (il n'existe pas de code fiscal pour l'Ecotaxe)
    ''' </summary>
    ''' <param name="pCardCode">Code du tiers client pour la vente</param>
    ''' <returns>Renvoie le code de la TVA à utiliser pour l'Ecotaxe</returns>
    ''' <remarks></remarks>
    Public Shared Function GetVatCode(ByVal pCardCode As String) As String
        Dim lSQL As String

        ' The code comes from the customer's ECVatGroup column in OCRD. Whatever GetSelect returns
        ' is passed on unchanged.
        lSQL = "SELECT ""ECVatGroup"" FROM OCRD WHERE ""CardCode"" = '" & IXVINOR_ClassLib.Objets.StrClean(pCardCode, False) & "'"

        Return SBOTools.GetSelect(lSQL)
    End Function

    ''' <summary>
    ''' Indique si le client est exclu du système d'Ecotaxe d'Opti-One (ecotaxe et associés forcés à zéros)
    ''' </summary>
    ''' <param name="pCardCode">Code du client à contrôler</param>
    ''' <returns>True = Exclus du système d'Ecotaxe</returns>
    ''' <remarks></remarks>
    Public Shared Function CardCodeIsExclude(ByVal pCardCode As String) As Boolean
        Dim lSQL As String

        ' Uses the query resource of the exclusion search, with the card-code token replaced by
        ' the quoted code.
        lSQL = My.Resources.resEcotaxes.FMS_CardIsExclusion
        lSQL = lSQL.Replace("$[$4.0.0]", "'" & IXVINOR_ClassLib.Objets.StrClean(pCardCode, False) & "'")

        ' True only for the exact text "Y". Any other result, including an empty one, means the
        ' customer is not excluded.
        Return SBOTools.GetSelect(lSQL) = "Y"
    End Function

    ''' <summary>
    ''' Prompt la saisie par l'utilisateur du système de gestion d'Ecotaxe
    ''' </summary>
    ''' <returns>Retourne le système de gestion d'Ecotaxe choisi par l'utilisateur</returns>
    ''' <remarks></remarks>
    Public Shared Function PromptEcotaxeManagement(ByVal pDBName As String) As en_EcotaxeManagement
        Dim lFrmPrmp As frmEcotaxePromptManagement

        ' The dialog is modal. ReturnValue is read after it closes, so the result is whatever the
        ' form holds at that point.
        lFrmPrmp = New frmEcotaxePromptManagement(pDBName)
        Call lFrmPrmp.ShowDialog()
        Return lFrmPrmp.ReturnValue
    End Function


    ''' <summary>
    ''' Checks the company passed in, not SBOTools.SBOcomp. The object takes priority: when both the
    ''' object and the old table exist, the result is Ecotaxe_UDO.
    ''' </summary>
    Public Shared Function GetEcotaxeManagementInCompany(ByRef pComp As SAPbobsCOM.Company) As en_EcotaxeManagement
        Dim lComp_UdoOPT1_ECOTAXE As SAPbobsCOM.UserObjectsMD

        Call SBOTools.AddLog("Vérification du système d'Ecotaxe Opti-One embarqué dans la base", 6)

        lComp_UdoOPT1_ECOTAXE = pComp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

        Call SBOTools.AddLog("Vérification par présence de l'UDO ""OPT1_ECOTAXE""", 6)
        ' The metadata object is released on both branches before the method returns.
        If Not lComp_UdoOPT1_ECOTAXE.GetByKey("OPT1_ECOTAXE") Then
            Call SBOTools.AddLog("L'UDO ""OPT1_ECOTAXE"" n'existe pas => vérification par présence de l'UDT ""OPT1_DEEE""", 6)

            If Marshal.IsComObject(lComp_UdoOPT1_ECOTAXE) Then Call Runtime.InteropServices.Marshal.ReleaseComObject(lComp_UdoOPT1_ECOTAXE)
            ' Only the DEEE table is checked. A database with only the SORECOP table gives None.
            If SBOTools.UDTExists("OPT1_DEEE", pComp) Then
                ' Si l'UDT OPT1_DEEE existe => Passage en gestion via DEEE/SORECOP
                Call SBOTools.AddLog("L'UDT ""OPT1_DEEE"" existe => mode de gestion = " & clsEcotaxe.en_EcotaxeManagement.DEEE_SORECOP_UDT.ToString, 6)
                Return clsEcotaxe.en_EcotaxeManagement.DEEE_SORECOP_UDT
            Else
                Call SBOTools.AddLog("L'UDT ""OPT1_DEEE"" n'existe pas => nothing", 6)
                Return clsEcotaxe.en_EcotaxeManagement.None
            End If
        Else
            Call SBOTools.AddLog("L'UDO ""OPT1_ECOTAXE"" existe => mode de gestion = " & clsEcotaxe.en_EcotaxeManagement.Ecotaxe_UDO.ToString, 6)

            If Marshal.IsComObject(lComp_UdoOPT1_ECOTAXE) Then Call Runtime.InteropServices.Marshal.ReleaseComObject(lComp_UdoOPT1_ECOTAXE)
            Return clsEcotaxe.en_EcotaxeManagement.Ecotaxe_UDO
        End If
    End Function

    ''' <summary>
    ''' Monte le formulaire de paramétrage de saisie des Frais SAP/Pays
    ''' </summary>
    ''' <param name="pADOcn">Connection ADO ptr sur la base DB</param>
    ''' <remarks></remarks>
    Public Shared Sub ShowApplicationCountryParams(ByRef pADOcn As ADODB.Connection)
        ' Opens the dialog for the expense-code/country settings with the caller's connection and
        ' blocks until it is closed.
        Dim lForm As New frmEcotaxeFretApplicationCountry(pADOcn)

        Call lForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Récupération de la liste des frais classées par nom
    ''' </summary>
    ''' <param name="pADOcn">Connection ADO ptr sur la base DB</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFretsSAPList(ByRef pADOcn As ADODB.Connection) As Generic.Dictionary(Of Integer, String)
        Dim lSQL As String
        Dim lDT As DataTable
        Dim lDR As DataRow
        Dim lReturn As Generic.Dictionary(Of Integer, String)

        lReturn = New Generic.Dictionary(Of Integer, String)
        ' In SQL a NULL U_OPT1_EcoTypeCalc does not pass "<> '-'", so expense codes with no
        ' calculation type are left out as well as those set to '-'.
        lSQL = "SELECT ""ExpnsCode"", ""ExpnsName"" " & _
               "FROM OEXD " & _
               "WHERE ""U_OPT1_EcoTypeCalc"" <> '-' " & _
               "ORDER BY ""ExpnsName"""
        lDT = ADOTools.QueryToDataTable(lSQL, pADOcn, "")
        For Each lDR In lDT.Rows
            ' The expense code is the key and the name is the value. Dictionary.Add throws if the
            ' same code comes back twice.
            lReturn.Add(lDR.Item("ExpnsCode"), lDR.Item("ExpnsName"))
        Next

        Return lReturn
    End Function


    ''' <summary>
    ''' Récupération du numéro de ligne de l'Ecotaxe d'un article à partir du code Frais SAP (dans l'UMD OITM)
    ''' </summary>
    ''' <param name="pItemCode">Code de l'article concerné</param>
    ''' <param name="pFretSAP">Code SAP du frais</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFretLineNum(ByVal pItemCode As String, _
                                          ByVal pFretSAP As Integer) As Integer
        Dim lDT As DataTable
        Dim lDR As DataRow
        Dim lSQL As String

        ' Gives one row for each filled rule slot (1, 2 or 3) of the item, together with the
        ' expense code of its rule. The INNER JOIN drops empty slots and codes that do not match
        ' any rule.
        lSQL = "SELECT 1 AS ""FretNum"", ""U_ExpnsCode"" " & _
               "FROM OITM art " & _
               "INNER JOIN ""@OPT1_ECOTAXE"" eco ON eco.""Code"" = art.""U_OPT1_Ecotaxe1"" " & _
               "WHERE art.""ItemCode"" = '" & IXVINOR_ClassLib.Objets.StrClean(pItemCode, False) & "' " & _
               "UNION ALL " & _
               "SELECT 2 AS ""FretNum"", ""U_ExpnsCode"" " & _
               "FROM OITM art " & _
               "INNER JOIN ""@OPT1_ECOTAXE"" eco ON eco.""Code"" = art.""U_OPT1_Ecotaxe2"" " & _
               "WHERE art.""ItemCode"" = '" & IXVINOR_ClassLib.Objets.StrClean(pItemCode, False) & "'" & _
               "UNION ALL " & _
               "SELECT 3 AS ""FretNum"", ""U_ExpnsCode"" " & _
               "FROM OITM art " & _
               "INNER JOIN ""@OPT1_ECOTAXE"" eco ON eco.""Code"" = art.""U_OPT1_Ecotaxe3"" " & _
               "WHERE art.""ItemCode"" = '" & IXVINOR_ClassLib.Objets.StrClean(pItemCode, False) & "'"
        lDT = ADOTools.QueryToDataTable(SBOTools.ADO.ADOcnSBO, lSQL, "")
        ' Returns the first slot whose rule uses pFretSAP. For example, slot 1 with code 5 and
        ' slot 3 with code 7 give 3 for pFretSAP = 7. There is no ORDER BY, so if two slots share
        ' a code, the row order of the result decides which one is returned.
        For Each lDR In lDT.Rows
            If lDR.Item("U_ExpnsCode") = pFretSAP Then Return lDR.Item("FretNum")
        Next

        ' 0 means the item has no rule that uses this expense code.
        Return 0
    End Function

End Class
