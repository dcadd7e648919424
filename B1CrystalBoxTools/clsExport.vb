' Holds the settings of one report export (connection, RPT parameter query, mail, output file,
' printing, attachments and post-run scripts) and moves them between its public fields and the
' "CRExports" table through the ADO connection given at construction. Load fills the fields from
' one row and rebuilds the parameter, receiver and attachment collections. Save first rewrites old
' $n aliases in every public string field, then inserts a row when Code is empty or updates it
' otherwise, and saves the three collections under the export's code. Execute loads the row on
' demand before calling ExecuteExport, and ExportAfter runs a SQL script through a DI API
' recordset. Errors are logged, then either shown in a message box or rethrown with context added.
Imports IXVINOR_GeneralServiceSettings
Imports IXVINOR_ClassLib
Imports IXVINOR_ClassLib.Objets

Public Class clsExport

    ''' <summary>
    ''' Key of the "CRExports" row as text; empty means the export has not been inserted yet. It is
    ''' read-only and set only by the constructor, so saving a new export returns the new code
    ''' without storing it here.
    ''' </summary>
    Public ReadOnly Code As String
    Public Name As String = ""
    Public FileCode As String = ""
    Public CnxName As String = ""
    ''' <summary>
    ''' Saved and loaded as the integer value of the enum in the "CnxType" column.
    ''' </summary>
    Public CnxType As enCnxType = enCnxType.Primary
    ''' <summary>
    ''' The one connection used by every query in this class, also handed to the parameter, receiver
    ''' and attachment collections.
    ''' </summary>
    Private cnADO As ADODB.Connection

#Region "Param"
    ''' <summary>
    ''' Written to the database as 1 or 0; read back as True for any nonzero value.
    ''' </summary>
    Public IfRow As Boolean = False
    Public ParamsRPT As clsParamsRPT = Nothing
    ''' <summary>
    ''' Persisted in the "ParamsSQL" column, separately from the ParamsRPT collection, which saves
    ''' itself.
    ''' </summary>
    Public ParamsRPTSQL As String = ""
#End Region

#Region "To"
    Public Receivers As clsReceivers = Nothing
#End Region

    Public EmailSQL As String = ""
    Public Emailer As String = ""
    Public MailSubject As String = ""
    Public MailBody As String = ""

    Public MailBodyForceHTML As Boolean = False
    Public MailBodyEncodingHTML As Boolean = False

#Region "Export"
    ''' <summary>
    ''' These numbers are what the "FileType" column stores, so renumbering them changes the meaning
    ''' of existing rows.
    ''' </summary>
    Public Enum enExportFormat As Integer
        PDF = 1
        Word = 2
        Excel = 3
        RTF = 4
        HTML = 5
    End Enum
    Public ExportFormatType As enExportFormat = enExportFormat.PDF
    Public ExportFilePath As String = ""
    Public ExportFileName As String = ""
    ''' <summary>
    ''' Only stored when the format is HTML; a value of 0 is saved as 60, and for other formats the
    ''' column is set to NULL.
    ''' </summary>
    Public ExportHTMLRefresh As Integer = 60
    Public ExportHTMLRefreshURL As String = ""
#End Region

#Region "Print"
    Public Printer As String = ""
    Public NumOfPrint As Integer = 0
#End Region

#Region "Attachment"
    ''' <summary>
    ''' Persisted in the "AttachmentsSQL" column, next to the Attachments collection, which saves
    ''' its own rows.
    ''' </summary>
    Public AttachmentsSQL As String = ""
    Public Attachments As clsAttachments = Nothing
#End Region

#Region "ScriptSAP"
    ''' <summary>
    ''' SQL run after an export through ExportAfter; an empty string means no script is run.
    ''' </summary>
    Public ScriptAfterSuccess As String = ""
    Public ScriptAfterError As String = ""
#End Region

    ''' <summary>
    ''' Decides in ExportAfter whether a DI API failure stops the service or is rethrown to the
    ''' caller.
    ''' </summary>
    Private ExecMode As Objets.enExecMode

    Private oComp As SAPbobsCOM.Company = Nothing

    Public Enum enCnxType As Integer
        Primary = 1
        RemoteReading = 2
    End Enum

    ''' <summary>
    ''' Only builds the three collections keyed by pCode on the shared connection; the other fields
    ''' keep their defaults until Load is called. pCn and pExecMode are passed ByRef but only read.
    ''' </summary>
    Public Sub New(pCode As String, ByRef pCn As ADODB.Connection, ByRef pExecMode As Objets.enExecMode)
        AddLog("", "Initilaisation de l'export n°" & pCode, clsGeneralSetting.Logger.En_LogDetail.Detailled)
        Code = pCode
        cnADO = pCn

        ParamsRPT = New clsParamsRPT(pCode, pCn)
        Receivers = New clsReceivers(pCode, pCn)
        Attachments = New clsAttachments(pCode, pCn)

        ExecMode = pExecMode
    End Sub

#Region "BDD"

    'Créer ou met à jour l'export
    Public Function Save() As Integer
        ' Runs the alias check before choosing insert or update, so the SQL uses the rewritten
        ' values. If the check fails, its wrapped exception reaches the outer Catch and nothing is
        ' saved. InsertionExport and MajExport catch their own errors, so on failure the function
        ' ends without a Return and yields 0, the Integer default.
        Dim strFunctionName As String = "SaveExport (" & Code & ") "
        Dim strTitre As String = "Sauvegarde " + IIf(Code <> "", "de l'export n° " & Code, "d'un nouvel export")
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.NoFunctionnal)
        Try
            Try
                AddLog(strFunctionName, "Vérification des alias dans le parmétrage de l'export", clsGeneralSetting.Logger.En_LogDetail.Detailled)
                ' The warning box only appears when at least one $n alias was actually rewritten.
                If CheckAliasExport() Then
                    MsgBox(strMessageAlias, MsgBoxStyle.Exclamation, "Remplacement des alias $x")
                End If
            Catch ex As Exception
                Dim strMsg As String = "Erreur lors de la vérification des alias dans l'export : " & ex.Message
                Throw New Exception(strMsg, ex)
            End Try

            Try
                ' An empty Code is what chooses insertion; any other value is converted with CInt
                ' by MajExport and must be numeric.
                If Code = "" Then
                    AddLog(strFunctionName, "Création d'un nouvel export", clsGeneralSetting.Logger.En_LogDetail.Detailled)
                    Return InsertionExport()
                Else
                    AddLog(strFunctionName, "Mise à jour de l'export n°" & Code, clsGeneralSetting.Logger.En_LogDetail.Detailled)
                    Return MajExport()
                End If
            Catch ex As Exception
                Dim strMessage As String = "Erreur lors de la sauvegarde de l'export : " & ex.Message
                AddLog(strFunctionName, strMessage & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
                MsgBox(strMessage, MsgBoxStyle.Critical, "Sauvegarde d'export")
            End Try
        Catch ex As Exception
            AddLog(strFunctionName, ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
            MsgBox("SaveExport : " & ex.Message, MsgBoxStyle.Critical)
        End Try

        AddLog(strFunctionName, strTitre & " : Fin", clsGeneralSetting.Logger.En_LogDetail.Detailled)
    End Function

    ''' <summary>
    ''' A constant is a static field, so the IsStatic test in CheckAliasExport keeps the "$0"
    ''' example in this text from being rewritten.
    ''' </summary>
    Public Const strMessageAlias As String = "Les alias du type $x ont été détectés et remplacés dans l'export car ils ne sont plus supportés dans B1-CrystalBox." & vbCrLf & vbCrLf & "Ces alias sont maintenant du type $[x]." & vbCrLf & "x peut maintenant être l'index (commençant par 0) ou le nom de la colonne des paramètres RPT (ou de la requête)." & vbCrLf & "ex : $0 devient $[0] ou $[CardName] si la requête des paramètres RPT est équivalente à 'SELECT ""CardName"" FROM ""OCRD""'" & vbCrLf & vbCrLf & "Merci de vérifier que la modification des alias a correctement été effectuée lors la sauvegarde de l'export."

    Public Shared ReadOnly Property strMessageAliasGlobal As String
        Get
            ' Replace changes every "l'export" in the message, giving the wording used when
            ' several exports were affected.
            Return strMessageAlias.Replace("l'export", "les exports")
        End Get
    End Property

    Public Function CheckAliasExport() As Boolean
        Dim strFunctionName As String = "CheckAliasExport (" & Code & " - " & Name & ")"
        Dim strTitre As String = "Vérification des alias $x dans le paramétrage de l'export"
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.Detailled)

        Try
            Dim bolIfReplacement As Boolean = False

            ' GetFields without flags returns only public fields, so private ones such as cnADO
            ' are never scanned. Only public instance String fields are examined below.
            For Each itemInfo As System.Reflection.FieldInfo In Me.GetType.GetFields
                If (itemInfo.FieldType Is GetType(String)) AndAlso Not itemInfo.IsStatic Then
                    ' A String field set to Nothing makes ToString throw here; the Catch wraps the
                    ' error and Save stops before writing anything.
                    Dim strObjet As String = itemInfo.GetValue(Me).ToString
                    If strObjet.Contains("$") Then
                        Dim intIdx As Integer = strObjet.IndexOf("$", 0)
                        ' The loop stops when "$" is the last character, because there is no
                        ' following character to test.
                        While intIdx >= 0 AndAlso intIdx < strObjet.Length - 1
                            ' Only a "$" directly followed by a digit is rewritten, with all
                            ' the digits that follow it, and every occurrence of that exact
                            ' alias in the string is replaced at once. For example, "$0 à $12"
                            ' becomes "$[0] à $[12]". Aliases already written as "$[...]" are
                            ' left alone.
                            If strObjet.Chars(intIdx + 1).ToString <> "[" AndAlso IsNumeric(strObjet.Chars(intIdx + 1).ToString) Then
                                ' The anchored pattern takes the "$" and every digit after it, so
                                ' for "$12 et $1" starting at index 0 the alias is "$12".
                                Dim strAlias As String = System.Text.RegularExpressions.Regex.Match(strObjet.Substring(intIdx), "^\$\d+").Value
                                ' The pattern becomes "\$12(?!\d)": the backslash makes "$"
                                ' literal, and the lookahead stops "$1" from matching inside
                                ' "$12". In the replacement, "$$" yields a literal "$", so "$12"
                                ' becomes "$[12]".
                                strObjet = System.Text.RegularExpressions.Regex.Replace(strObjet, "\" & strAlias & "(?!\d)", "$$[" & strAlias.Substring(1) & "]")
                                bolIfReplacement = True

                                ' The scan restarts from the start because the string just changed
                                ' length; rewritten aliases now read "$[" and are skipped on later
                                ' passes.
                                intIdx = strObjet.IndexOf("$", 0)
                            Else
                                intIdx = strObjet.IndexOf("$", intIdx + 1)
                            End If
                        End While

                        ' The field is written back only when the text changed, so untouched
                        ' fields keep their current values.
                        If itemInfo.GetValue(Me).ToString <> strObjet Then
                            itemInfo.SetValue(Me, strObjet)
                        End If
                    End If
                End If
            Next
            Return bolIfReplacement
        Catch ex As Exception
            AddLog(strFunctionName, "Erreur lors de la vérification des alias dans l'export : " & ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
            Throw New Exception("Erreur lors de la vérification des alias dans l'export : " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserts the main row, reads back its new code, and saves the three collections under that
    ''' code. On any error it shows a message and returns 0.
    ''' </summary>
    Private Function InsertionExport() As Integer
        Dim strFunctionName As String = "CreateExport "
        Dim strTitre As String = "Création d'un nouvel export"
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.NoFunctionnal)

        Try
            ' Name and CnxName must be filled in before a row is inserted; an empty value raises
            ' an error, which the Catch below shows.
            If Name = "" Then Throw New Exception("La nom de l'export doit être renseigné !")
            If CnxName = "" Then Throw New Exception("La base de données doit être renseigné !")


            AddLog(strFunctionName, "Génération de la requête d'INSERT", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Dim oRs As New ADODB.Recordset
            Dim strSQL As String
            strSQL = "INSERT INTO ""CRExports""(""CRFileCode"", ""Name"", ""ParamsSQL"", ""DB"", ""CnxType"", ""IfRow"", ""EmailsSQL"", ""EmailExpediteur"", ""MailSubject"", ""MailBody"", ""MailBodyForceHTML"", ""MailBodyEncodingHTML"", ""FileType"", ""PathSave"", ""NameSave"",""RefreshHTML"", ""RefreshHTML_URL"", ""PrinterName"", ""NumOfPrint"", ""AttachmentsSQL"", ""AfterScriptOnSuccess"", ""AfterScriptOnError"") "
            ' FileCode goes through CInt, so a non-numeric value throws before any SQL runs. The
            ' subquery gives the matching "CRFiles" code, or NULL when no file has that code.
            strSQL &= "VALUES((SELECT ""Code"" FROM ""CRFiles"" WHERE ""Code""= " & CInt(FileCode).ToString & "),"
            strSQL &= "'" & StrClean(Name, False) & "',"
            strSQL &= "'" & StrClean(ParamsRPTSQL, False) & "', "
            strSQL &= "'" & StrClean(CnxName, False) & "', "
            strSQL &= CInt(CnxType).ToString & ", "
            strSQL &= IIf(IfRow, "1", "0") & ", "
            strSQL &= "'" & StrClean(EmailSQL, False) & "', "
            strSQL &= "'" & StrClean(Emailer, False) & "', "
            strSQL &= "'" & StrClean(MailSubject, False) & "', "
            strSQL &= "'" & StrClean(MailBody, False) & "', "
            strSQL &= IIf(MailBodyForceHTML, "1", "0") & ", "
            strSQL &= IIf(MailBodyEncodingHTML, "1", "0") & ", "
            strSQL &= CInt(ExportFormatType).ToString & ", "
            strSQL &= "'" & StrClean(ExportFilePath, False) & "', "
            strSQL &= "'" & StrClean(ExportFileName, False) & "', "
            ' The two refresh columns are filled only for HTML exports, e.g. refresh 0 with an
            ' empty URL writes "60, NULL"; other formats write "NULL, NULL".
            If ExportFormatType = enExportFormat.HTML Then
                strSQL &= IIf(ExportHTMLRefresh = 0, "60", ExportHTMLRefresh.ToString) & ", "
                strSQL &= IIf(ExportHTMLRefreshURL = "", "NULL", "'" & StrClean(ExportHTMLRefreshURL, False) & "'") & ", "
            Else
                strSQL &= "NULL, NULL, "
            End If
            strSQL &= "'" & StrClean(Printer, False) & "', "
            ' Numbers and flags go in unquoted; text values are wrapped in single quotes after
            ' StrClean.
            strSQL &= NumOfPrint.ToString & ", "
            strSQL &= "'" & StrClean(AttachmentsSQL, False) & "', "
            strSQL &= "'" & StrClean(ScriptAfterSuccess, False) & "', "
            strSQL &= "'" & StrClean(ScriptAfterError, False) & "')"

            AddLogForQuery(strFunctionName, strSQL, "IXVINOR_CrystalParams")

            AddLog(strFunctionName, "Execution de la requête d'INSERT", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            ' Opening the recordset executes the INSERT; no rows are returned.
            oRs.Open(strSQL, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

            AddLog(strFunctionName, "Récupération du nouveau code du nouvel export", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            ' The new row's code is read back as the highest "Code" in the table, so this relies
            ' on each insert producing the largest code.
            strSQL = "SELECT MAX(""Code"") AS ""Code"" FROM ""CRExports"""
            AddLogForQuery(strFunctionName, strSQL, "IXVINOR_CrystalParams")
            oRs.Open(strSQL, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
            Dim strNewCode As String = oRs.Fields("Code").Value.ToString
            AddLog(strFunctionName, "Nouveau code => " & strNewCode, clsGeneralSetting.Logger.En_LogDetail.Detailled)
            oRs.Close()

            AddLog(strFunctionName, "Sauvegarde des paramètres RPT", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            ' The collections were built with the empty code from the constructor, so each is
            ' given the new code before it is saved.
            ParamsRPT.ExportCode = strNewCode
            ParamsRPT.Save()
            AddLog(strFunctionName, "Sauvegarde des destinataires", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Receivers.ExportCode = strNewCode
            Receivers.Save()
            AddLog(strFunctionName, "Sauvegarde des pièces jointes", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Attachments.ExportCode = strNewCode
            Attachments.Save()

            Return CInt(strNewCode)
        Catch ex As Exception
            AddLog(strFunctionName, ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
            MsgBox("insertionExport : " & ex.Message, MsgBoxStyle.Critical)
        End Try

        AddLog(strFunctionName, strTitre & " : Fin", clsGeneralSetting.Logger.En_LogDetail.Detailled)

    End Function

    ''' <summary>
    ''' Rewrites every column that InsertionExport fills except "CRFileCode", so the file link set
    ''' at creation is never changed here. On any error it shows a message and returns 0.
    ''' </summary>
    Private Function MajExport() As Integer
        Dim strFunctionName As String = "UpdateExport "
        Dim strTitre As String = "Mise à jour de l'export n°" & Code
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.NoFunctionnal)

        Try
            AddLog(strFunctionName, "Génération de la requête d'UPDATE", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Dim oRs As New ADODB.Recordset
            Dim strSQL As String
            strSQL = "UPDATE ""CRExports"" SET ""Name"" = '" & StrClean(Name, False) & "', "
            strSQL &= """ParamsSQL"" = '" & StrClean(ParamsRPTSQL, False) & "', "
            strSQL &= """DB"" = '" & StrClean(CnxName, False) & "', "
            strSQL &= """CnxType"" = " & CInt(CnxType).ToString & ", "
            strSQL &= """IfRow"" = " & IIf(IfRow, "1", "0") & ", "
            strSQL &= """EmailsSQL"" = '" & StrClean(EmailSQL, False) & "', "
            strSQL &= """EmailExpediteur"" = '" & StrClean(Emailer, False) & "', "
            strSQL &= """MailSubject"" = '" & StrClean(MailSubject, False) & "', "
            strSQL &= """MailBody"" = '" & StrClean(MailBody, False) & "', "
            strSQL &= """MailBodyForceHTML"" = " & IIf(MailBodyForceHTML, "1", "0") & ", "
            strSQL &= """MailBodyEncodingHTML"" = " & IIf(MailBodyEncodingHTML, "1", "0") & ", "
            strSQL &= """FileType"" = " & CInt(ExportFormatType).ToString & ", "
            strSQL &= """PathSave"" = '" & StrClean(ExportFilePath, False) & "', "
            strSQL &= """NameSave"" = '" & StrClean(ExportFileName, False) & "', "
            ' Same rule as on insert: refresh settings are kept only for HTML, and are cleared to
            ' NULL when the format changes to another type.
            If ExportFormatType = enExportFormat.HTML Then
                strSQL &= """RefreshHTML"" = " & IIf(ExportHTMLRefresh = 0, "60", ExportHTMLRefresh.ToString) & ", "
                strSQL &= """RefreshHTML_URL"" = " & IIf(ExportHTMLRefreshURL = "", "NULL", "'" & StrClean(ExportHTMLRefreshURL, False) & "'") & ", "
            Else
                strSQL &= """RefreshHTML"" = NULL, ""RefreshHTML_URL"" = NULL, "
            End If
            strSQL &= """PrinterName"" = '" & StrClean(Printer, False) & "', "
            strSQL &= """NumOfPrint"" = " & NumOfPrint.ToString & ", "
            strSQL &= """AttachmentsSQL"" = '" & StrClean(AttachmentsSQL, False) & "', "
            strSQL &= """AfterScriptOnSuccess"" = '" & StrClean(ScriptAfterSuccess, False) & "', "
            strSQL &= """AfterScriptOnError"" = '" & StrClean(ScriptAfterError, False) & "'"
            ' CInt(Code) throws for a non-numeric code before the statement runs; the Catch then
            ' shows the message.
            strSQL &= " WHERE ""Code"" = " & CInt(Code).ToString & ""

            AddLogForQuery(strFunctionName, strSQL, "IXVINOR_CrystalParams")

            AddLog(strFunctionName, "Execution de la requête d'UPDATE", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            oRs.Open(strSQL, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

            AddLog(strFunctionName, "Sauvegarde des paramètres RPT", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            ' The collections are saved with the code they were built or loaded with, which is
            ' this export's Code.
            ParamsRPT.Save()
            AddLog(strFunctionName, "Sauvegarde des destinataires", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Receivers.Save()
            AddLog(strFunctionName, "Sauvegarde des pièces jointes", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Attachments.Save()

            Return CInt(Code)
        Catch ex As Exception
            AddLog(strFunctionName, ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
            MsgBox("MajExport : " & ex.Message, MsgBoxStyle.Critical)
        End Try

        AddLog(strFunctionName, strTitre & " : Fin", clsGeneralSetting.Logger.En_LogDetail.Detailled)

    End Function

    ''' <summary>
    ''' Deletes only the "CRExports" row; the shown code does not remove the parameters, receivers
    ''' or attachments itself. Errors, including an empty code, are shown in a message box and never
    ''' reach the caller.
    ''' </summary>
    Public Sub Remove()
        Dim strFunctionName As String = "DeleteExport "
        Dim strTitre As String = "Suppression de l'export n°" & Code
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.NoFunctionnal)

        Dim oRs As New ADODB.Recordset
        Dim strSQL As String

        Try
            If Code <> "" Then
                strSQL = "DELETE FROM ""CRExports"" WHERE ""Code"" = " & CInt(Code).ToString
                AddLogForQuery(strFunctionName, strSQL, "IXVINOR_CrystalParams")

                AddLog(strFunctionName, "Execution de la requête de DELETE", clsGeneralSetting.Logger.En_LogDetail.Detailled)

                oRs.Open(strSQL, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

            Else
                Throw New Exception("Le code de l'export est vide !")
            End If
        Catch ex As Exception
            AddLog(strFunctionName, ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
            MsgBox("RemoveExport : " & ex.Message)
        End Try

        AddLog(strFunctionName, strTitre & " : Fin", clsGeneralSetting.Logger.En_LogDetail.Detailled)
    End Sub

    Public Sub Load()
        Dim strFunctionName As String = "LoadExport (" & Code & ") "
        Dim strTitre As String = "Alimentation de l'export n°" & Code & " (BDD vers objet)"
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.NoFunctionnal)

        Dim oRs As New ADODB.Recordset
        Dim strSQL As String
        Dim oFields As ADODB.Fields
        Try
            ' The query selects the single row with this Code; CInt throws for an empty or
            ' non-numeric Code.
            strSQL = "SELECT *, CAST(""IfRow"" AS INTEGER) ""IfRowInt"" FROM ""CRExports"" WHERE ""Code"" = " & CInt(Code).ToString

            AddLogForQuery(strFunctionName, strSQL, "IXVINOR_CrystalParams")

            AddLog(strFunctionName, "Execution de la requête de récyupération des informations de l'export", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            oRs.Open(strSQL, cnADO, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)

            'Vérification du résultat de la requête
            If oRs.EOF Then
                oRs.Close()
                Throw New Exception("L'export n'existe pas dans la base de données !")
            End If

            AddLog(strFunctionName, "Alimentation des propriétés de l'export", clsGeneralSetting.Logger.En_LogDetail.Detailled)

            oFields = oRs.Fields

            AddLog(strFunctionName, "Alimentation des propriétés ""systèmes""", clsGeneralSetting.Logger.En_LogDetail.Trace)

            Name = oFields("Name").Value.ToString
            FileCode = oFields("CRFileCode").Value.ToString
            CnxName = oFields("DB").Value.ToString
            ' The stored integer is cast straight to the enum, so a value outside 1 or 2 is kept
            ' as is and is not checked.
            CnxType = CType(oFields("CnxType").Value, enCnxType)

            AddLog(strFunctionName, "Alimentation des propriétés pour les paramètres RPT", clsGeneralSetting.Logger.En_LogDetail.Trace)

            ' Any nonzero stored value gives True.
            IfRow = IIf(oFields("IfRow").Value <> 0, True, False)
            ' The collections made by the constructor are replaced by new ones keyed by Code and
            ' filled from the database.
            ParamsRPT = New clsParamsRPT(Code, cnADO)
            ParamsRPT.Load()
            ParamsRPTSQL = oFields("ParamsSQL").Value.ToString

            AddLog(strFunctionName, "Alimentation des propriétés des destinataires (UserSAP et Mails externes)", clsGeneralSetting.Logger.En_LogDetail.Trace)

            Receivers = New clsReceivers(Code, cnADO)
            Receivers.Load()

            AddLog(strFunctionName, "Alimentation des propriétés du mail", clsGeneralSetting.Logger.En_LogDetail.Trace)

            EmailSQL = oFields("EmailsSQL").Value.ToString
            Emailer = oFields("EmailExpediteur").Value.ToString
            MailSubject = oFields("MailSubject").Value.ToString
            MailBody = oFields("MailBody").Value.ToString
            MailBodyForceHTML = IIf(oFields("MailBodyForceHTML").Value <> 0, True, False)
            MailBodyEncodingHTML = IIf(oFields("MailBodyEncodingHTML").Value <> 0, True, False)

            AddLog(strFunctionName, "Alimentation des propriétés du fichier généré", clsGeneralSetting.Logger.En_LogDetail.Trace)

            ExportFormatType = CType(oFields("FileType").Value, enExportFormat)
            ExportFilePath = oFields("PathSave").Value.ToString
            ExportFileName = oFields("NameSave").Value.ToString

            ' The refresh fields are read only for HTML exports; for other formats they keep their
            ' current values (60 and "" after construction).
            If ExportFormatType = enExportFormat.HTML Then
                ExportHTMLRefresh = CInt(oFields("RefreshHTML").Value)
                ExportHTMLRefreshURL = oFields("RefreshHTML_URL").Value.ToString
            End If

            AddLog(strFunctionName, "Alimentation des propriétés d'impression", clsGeneralSetting.Logger.En_LogDetail.Trace)

            Printer = oFields("PrinterName").Value.ToString
            ' CInt of a NULL value throws here, and the error is reported through the Catch below.
            NumOfPrint = CInt(oFields("NumOfPrint").Value)

            AddLog(strFunctionName, "Alimentation des propriétés des pièces jointes", clsGeneralSetting.Logger.En_LogDetail.Trace)

            Attachments = New clsAttachments(Code, cnADO)
            Attachments.Load()
            AttachmentsSQL = oFields("AttachmentsSQL").Value.ToString

            AddLog(strFunctionName, "Alimentation des propriétés ""post export""", clsGeneralSetting.Logger.En_LogDetail.Trace)

            ScriptAfterSuccess = oFields("AfterScriptOnSuccess").Value.ToString
            ScriptAfterError = oFields("AfterScriptOnError").Value.ToString

            ' The recordset is closed only after every field has been copied, because the values
            ' are read through oFields.
            oFields = Nothing
            oRs.Close()
        Catch ex As Exception
            ' The recordset is closed only if it is still open, since the EOF branch may already
            ' have closed it. The new exception carries the original message but not the original
            ' exception.
            If oRs.State = ADODB.ObjectStateEnum.adStateOpen Then oRs.Close()
            AddLog(strFunctionName, "LoadExport n°" & Code & " : " & ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
            Throw New Exception("LoadExport n°" & Code & " : " & ex.Message)
        End Try

        AddLog(strFunctionName, strTitre & " : Fin", clsGeneralSetting.Logger.En_LogDetail.Detailled)
    End Sub

#End Region

    ''' <summary>
    ''' Only a saved export (non-empty Code) can run. An empty Name is used as the sign that the
    ''' fields were never loaded. Any failure is logged to the file log and to the database through
    ''' AddLogInDBParams, then rethrown.
    ''' </summary>
    Public Sub Execute()
        Dim strFunctionName As String = "ExecuteExport (" & Code & " - " & Name & ") "
        Dim strTitre As String = "Execution de l'export n°" & Code
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.NoFunctionnal)

        Dim oRs As New ADODB.Recordset
        Dim strFilePath As String = ""
        Dim strMails As String = ""

        Try
            If Code <> "" Then
                If Name = "" Then
                    AddLog(strFunctionName, "Chargement de l'export n°" & Code, clsGeneralSetting.Logger.En_LogDetail.Detailled)
                    ' Load throws when the row is missing, so ExecuteExport only runs on filled
                    ' fields.
                    Load()
                End If

                AddLog(strFunctionName, "Lancement de l'export", clsGeneralSetting.Logger.En_LogDetail.Detailled)
                ExecuteExport()
            Else
                Throw New Exception("Vous ne pouvez pas exécuter cet export car il n'est pas enregistré dans la base de données.")
            End If
        Catch ex As Exception
            AddLog(strFunctionName, "ExecuteExport : " & ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
            ' strFilePath and strMails are never changed in this method, so the database log
            ' always receives them as empty strings.
            AddLogInDBParams(Code, strFilePath, ex.Message & ex.StackTrace, cnADO, ExecMode, strMails)
            Throw New Exception("ExecuteExport : " & ex.Message)
        End Try

        AddLog(strFunctionName, strTitre & " : Fin", clsGeneralSetting.Logger.En_LogDetail.Detailled)
    End Sub

    ''' <summary>
    ''' Runs pScript on the SAP company database through a DI API recordset; an empty script does
    ''' nothing but log the start and end.
    ''' </summary>
    Private Sub ExportAfter(ByVal pScript As String, ByRef pComp As SAPbobsCOM.Company)
        Dim strTitre = "Execution du script """ & pScript & """ pour l'export n°" & Code
        Dim strFunctionName As String = "ExecuteExport (" & Code & " - " & Name & ")"
        AddLog(strFunctionName, strTitre & " : Début", clsGeneralSetting.Logger.En_LogDetail.Detailled)

        If pScript <> "" Then

            Dim oRs As SAPbobsCOM.Recordset = Nothing

            Try
                ' Getting the recordset is the step that depends on the DI API connection, so its
                ' failure is handled separately from errors in the script.
                oRs = pComp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            Catch ex As Exception
                ' When running as the service, a DI API failure sends an error mail and stops the
                ' service. Any other mode rethrows the failure to the caller.
                If ExecMode = Objets.enExecMode.ServiceActivate Then
                    AddLog(strFunctionName, "ERREUR générant l'arrêt du service à cause de la connexion DI API : " & ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
                    Try
                        ' An error while sending the mail is only logged, so StopService still
                        ' runs.
                        SendErrorMailForStopService(pScript, ex)
                    Catch ex_AddLogAndSendErrorMailForStopService As Exception
                        AddLog(strFunctionName, ex_AddLogAndSendErrorMailForStopService.Message, clsGeneralSetting.Logger.En_LogDetail.Critical)
                    End Try

                    StopService()
                Else
                    Dim strMsg As String = "Erreur lors de la récupération du Recordset de la DI API avec le message suivant : " & ex.Message
                    AddLog(strFunctionName, strMsg, clsGeneralSetting.Logger.En_LogDetail.Critical)
                    Throw New Exception(strMsg, ex)
                End If
            End Try

            Try
                If pScript <> "" Then
                    ' The query log is tagged with the company database name instead of the
                    ' parameter database used by the other methods.
                    AddLogForQuery(strFunctionName, pScript, pComp.CompanyDB)
                    oRs.DoQuery(pScript)
                End If
            Catch ex As Exception
                AddLog(strFunctionName, "ERREUR sur ExportAfter : pScript = " & pScript & vbCrLf & ex.Message & ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Critical)
                Throw New Exception("ERREUR sur ExportAfter : pScript = " & pScript & vbCrLf & ex.Message)
            End Try

        End If

        AddLog(strFunctionName, strTitre & " : Fin", clsGeneralSetting.Logger.En_LogDetail.Detailled)
    End Sub

End Class
