' Loads Crystal report files, applies database connection settings and report parameters taken
' from a slash-switch command string, then previews or prints the report. Init must run first. It
' loads the stored settings into _Params and creates the shared report definition, and ReportDef
' throws if that definition is missing. DoPreview and DoPrint each load a report through ReportDef
' and pass the same command string to ApplySet. They dispose the report on each path that returns
' a status, and a soft failure is told by an enExportStatut value plus LastErrorString. An empty
' command string stands for the process command line (Command()).
Imports System.Threading

Partial Public Class CrystalBox_Viewer
    ''' <summary>
    ''' Set only by Init. It decides whether DoPreview is refused and whether the report definition
    ''' runs silently.
    ''' </summary>
    Private Shared _RunMode As enRunMode
    Private Shared _Params As clsParams
    ''' <summary>
    ''' Written only by DoPrint, which clears it to "" when /ifrow finds no row. Until then it stays
    ''' Nothing.
    ''' </summary>
    Private Shared _ExportedFile As String
    ''' <summary>
    ''' Shared event raised through RaiseEvent_Preview_Ended once a preview's report has been
    ''' disposed.
    ''' </summary>
    Public Shared Event Preview_Ended()
    Private Shared _AppName As String = My.Application.Info.ProductName
    ''' <summary>
    ''' Key passed to SQL_PASSWORD to decrypt stored passwords. The K setter keeps it equal to
    ''' clsParams.K.
    ''' </summary>
    Friend Shared _K As String = My.Application.Info.ProductName & "K.²"
    ''' <summary>
    ''' Created once by the first Init call and reused by every later call.
    ''' </summary>
    Private Shared _reportdef As GarreVik.ICrystalDefinition = Nothing
    Private Shared _LastErrorString As String = ""

    Public Enum enRunMode
        ModeService
        ModeApplication
        ModeAuto
        ModeDLL
        UnknowMode
    End Enum

    Public Enum enExportStatut
        OK
        FAILED
        NOROW
    End Enum

    Public Shared Property AppName() As String
        Get
            Return _AppName
        End Get
        Set(ByVal value As String)
            _AppName = value
            ' Rebuilds the key from the new name with the same suffix as the field initialisers.
            ' clsParams.load also reads settings under AppName, so the name must be set before
            ' Init for both to match.
            K = AppName & "K.²"
        End Set
    End Property
    ''' <summary>
    ''' Writes one value into both the viewer's key and clsParams.K, so the two copies cannot drift
    ''' apart.
    ''' </summary>
    Public Shared WriteOnly Property K() As String
        Set(ByVal value As String)
            _K = value
            clsParams.K = value
        End Set
    End Property

    ''' <summary>Initialisation d'IXVINOR_Crystal_Viewer (Obligatoire une seule fois, avant toute utilisation).</summary>
    Public Shared Sub Init(pMode As enRunMode, Optional ByVal pSilentMode As Boolean = False)

        ' Settings are reloaded on every call, but the definition is created only once. Later
        ' calls refresh the mode and silent flag on the existing definition.
        _Params = clsParams.load
        If _reportdef Is Nothing Then
            _reportdef = ValreRio.Tools.getCrystalTools(AppName)
        End If
        _RunMode = pMode
        ' Service mode always forces silent mode, whatever pSilentMode says.
        _reportdef.SilentMode = (pMode = enRunMode.ModeService) Or pSilentMode

    End Sub

    ''' <summary>Objet d'interface pour figer l'utilisation de DevPac Crystal Reports</summary>
    Private Shared ReadOnly Property ReportDef() As GarreVik.ICrystalDefinition
        Get
            If _reportdef Is Nothing Then
                Throw New System.Exception("Runtime crystal report non installé ou non initialisé. Contacter votre intégrateur SAP Business One")
            End If
            Return _reportdef
        End Get
    End Property

    ''' <summary>Objet de récupération des paramètres pour les actions souhaitéesé</summary>
    Public Shared ReadOnly Property Params() As clsParams
        Get
            Return _Params
        End Get
    End Property

    ''' <summary>Dernière erreur enregistrée en cas de retour False du DLL (lsite des erreurs via AfficherErreur)</summary>
    Public Shared Property LastErrorString() As String
        Get
            Return _LastErrorString
        End Get
        Set(ByVal value As String)
            _LastErrorString = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object but returns the String field.
    ''' </summary>
    Public Shared ReadOnly Property ExportedFile() As Object
        Get
            Return _ExportedFile
        End Get
    End Property

    ''' <summary>Application des paramètres sur l'oobjet Crystal, dans l'ordre ci-dessous: </summary>
    ''' <param name="pCommand">Si vide, utilisation de Command</param>
    Public Shared Function ApplySet(ByRef pReport As GarreVik.ICrystalDefinition.ICrystalReport, Optional ByVal pCommand As String = "") As Boolean
        Dim sDb As String = "", sLg As String = "", sPw As String = "", sSvr As String = ""
        Dim sMode As String, ParamName As String, ParamValue As String, ParamsToSet As String, ParamText As String
        Dim BoolAuthWin As Boolean = False, ModeCnx As GarreVik.ICrystalDefinition.ICrystalReport.en_ModeCnx = GarreVik.ICrystalDefinition.ICrystalReport.en_ModeCnx.MSSQL
        ' Each switch value below runs from just after its tag up to the next "/" and is then
        ' trimmed. For example, "/setdb:PROD /setlogin:sa" gives sDb = "PROD".
        If pCommand = "" Then pCommand = Command()
        pReport.ReplaceConType = GarreVik.ICrystalDefinition.ICrystalReport.en_ReplaceConType.en_All
        ' A /mode: switch overrides the stored SQL_MODE_CNX setting.
        If pCommand.Contains("/mode:") Then
            sMode = pCommand.Substring(pCommand.IndexOf("/mode:") + "/mode:".Length).Trim
            If sMode.IndexOf("/") > 0 Then sMode = sMode.Substring(0, sMode.IndexOf("/")).Trim
        Else
            sMode = Params.SQL_MODE_CNX
        End If
        ' Any other mode, including the default "MSSQL", keeps en_All and ModeCnx 0.
        Select Case sMode
            Case "B1H"
                ' B1H limits connection replacement to ODBC connections and passes the B1H mode to
                ' setLogon.
                pReport.ReplaceConType = GarreVik.ICrystalDefinition.ICrystalReport.en_ReplaceConType.en_ODBC_ONLY
                ModeCnx = GarreVik.ICrystalDefinition.ICrystalReport.en_ModeCnx.B1H
            Case "B1A"
                pReport.ReplaceConType = GarreVik.ICrystalDefinition.ICrystalReport.en_ReplaceConType.en_All
                ModeCnx = GarreVik.ICrystalDefinition.ICrystalReport.en_ModeCnx.B1A
        End Select

        ' The stored logon is applied first. Any server, database or credential switch below calls
        ' setLogon or setTrustedLogon again and replaces it.
        If Params.SQL_REPLACECON Then
            If Params.SQL_AuthWin Then
                pReport.setTrustedLogon(Params.SQL_SERVER, Params.SQL_DB, True)
            Else
                pReport.setLogon(Params.SQL_SERVER, Params.SQL_DB, Params.SQL_LOGIN, Params.SQL_PASSWORD(_K), ModeCnx)
            End If
        End If
        If pCommand.Contains("/setdb:") Then
            sDb = pCommand.Substring(pCommand.IndexOf("/setdb:") + "/setdb:".Length).Trim
            If sDb.IndexOf("/") > 0 Then sDb = sDb.Substring(0, sDb.IndexOf("/")).Trim
        End If
        If pCommand.Contains("/setlogin:") Then
            sLg = pCommand.Substring(pCommand.IndexOf("/setlogin:") + "/setlogin:".Length).Trim
            If sLg.IndexOf("/") > 0 Then sLg = sLg.Substring(0, sLg.IndexOf("/")).Trim
        End If
        If pCommand.Contains("/setpassword:") Then
            sPw = pCommand.Substring(pCommand.IndexOf("/setpassword:") + "/setpassword:".Length).Trim
            If sPw.IndexOf("/") > 0 Then sPw = sPw.Substring(0, sPw.IndexOf("/")).Trim
        End If
        If pCommand.Contains("/setserver:") Then
            sSvr = pCommand.Substring(pCommand.IndexOf("/setserver:") + "/setserver:".Length).Trim
            If sSvr.IndexOf("/") > 0 Then sSvr = sSvr.Substring(0, sSvr.IndexOf("/")).Trim
        End If
        If pCommand.Contains("/authwin") Then BoolAuthWin = True

        ' A server or database switch fills each missing part from the stored settings. With
        ' stored login "sa" and database "DB1", "/setserver:SRV2" leads to setLogon("SRV2", "DB1",
        ' "sa", stored password). /authwin or an empty login switches to a trusted logon.
        If sDb <> "" Or sSvr <> "" Then
            If sLg = "" Then sLg = Params.SQL_LOGIN
            If sPw = "" Then sPw = Params.SQL_PASSWORD(_K)
            If sSvr = "" Then sSvr = Params.SQL_SERVER
            If sDb = "" Then sDb = Params.SQL_DB
            If sLg <> "" AndAlso Not BoolAuthWin Then
                pReport.setLogon(sSvr, sDb, sLg, sPw, ModeCnx)
            Else
                pReport.setTrustedLogon(sSvr, sDb, True)
            End If
        ElseIf sLg <> "" Or sPw <> "" Or BoolAuthWin Then
            If sLg = "" Then sLg = Params.SQL_LOGIN
            If sPw = "" Then sPw = Params.SQL_PASSWORD(_K)
            If Params.SQL_SERVER <> "" AndAlso Params.SQL_DB <> "" Then
                If sLg <> "" AndAlso Not BoolAuthWin Then
                    pReport.setLogon(Params.SQL_SERVER, Params.SQL_DB, sLg, sPw, ModeCnx)
                Else
                    ' With an empty login and no /authwin (only a password given), no logon is
                    ' applied in this branch.
                    If BoolAuthWin Then pReport.setTrustedLogon(Params.SQL_SERVER, Params.SQL_DB, True)
                End If
            Else
                If sLg <> "" Then
                    pReport.setLogon(Nothing, Nothing, sLg, sPw, ModeCnx)
                Else
                    pReport.setTrustedLogon(sSvr, sDb, True)
                End If
            End If
        End If

        ' ParamsToSet is cut just past each "/setparm:" tag at the end of the loop, so the next
        ' IndexOf finds the next tag. A tag at index 0 of the remaining text ends the loop.
        ParamsToSet = pCommand
        While ParamsToSet.IndexOf("/setparm:") > 0
            ParamText = ParamsToSet.Substring(ParamsToSet.IndexOf("/setparm:") + "/setparm:".Length).Trim
            ' /debug anywhere in the command shows each raw parameter text and the parsed name and
            ' value in message boxes.
            If pCommand.IndexOf("/debug") > -1 Then MsgBox(ParamText)
            ' "=" separates name and value unless a ":" comes before it. "Client=C:\x" gives name
            ' "Client" and value "C:\x", while "Ref:A=B" gives name "Ref" and value "A=B". Text
            ' with neither separator becomes a name with an empty value.
            If ParamText.IndexOf("=") > -1 AndAlso (ParamText.IndexOf(":") = -1 OrElse ParamText.IndexOf("=") < ParamText.IndexOf(":")) Then
                ParamName = ParamText.Substring(0, ParamText.IndexOf("=")).Trim
                ParamValue = ParamText.Substring(ParamText.IndexOf("=") + 1).Trim
            Else
                If ParamText.IndexOf(":") > -1 Then
                    ParamName = ParamText.Substring(0, ParamText.IndexOf(":")).Trim
                    ParamValue = ParamText.Substring(ParamText.IndexOf(":") + 1).Trim
                Else
                    ParamName = ParamText
                    ParamValue = ""
                End If
            End If
            If pCommand.IndexOf("/debug") > -1 Then MsgBox("Paramètre : " & ParamName & vbCrLf & "Valeur : " & ParamValue)
            ' A quoted value keeps everything up to the next quote, slashes included, so "a/b"
            ' gives a/b. An unquoted value stops at the next "/". An opening quote with no closing
            ' quote makes Substring throw outside the Try, and that exception leaves ApplySet.
            If ParamValue.StartsWith("""") Then
                ParamValue = ParamValue.Substring(1)
                ParamValue = ParamValue.Substring(0, ParamValue.IndexOf(""""))
            Else
                If ParamValue.IndexOf("/") > 0 Then ParamValue = ParamValue.Substring(0, ParamValue.IndexOf("/")).Trim
            End If
            Try
                ' The first rejected parameter records the value, name, message and raw text in
                ' _LastErrorString and returns False. Parameters after it are not applied.
                pReport.ParamValue(ParamName) = ParamValue
            Catch ex As System.Exception
                _LastErrorString = "Impossible d'attribuer la valeur '" & ParamValue & _
                                   "' au paramètre " & ParamName & " : " & ex.Message & vbCrLf & _
                                   "(" & ParamText & ")"
                If (_RunMode = enRunMode.ModeService) OrElse _
                   ((_RunMode = enRunMode.ModeAuto) AndAlso (pCommand <> Command)) Then
                    Return False
                Else
                    Return False
                End If
            End Try
            ParamsToSet = ParamsToSet.Substring(ParamsToSet.IndexOf("/setparm:") + "/setparm:".Length)
        End While

        ' True means every "/setparm:" found was accepted by the report.
        Return True
    End Function

    ''' <summary>Chargement du rapport, application des paramètres, affichage de l'aperçu dans un thread différent</summary>
    ''' <param name="pFileName">Chemin du fichier, si vide utilisation de Command</param>
    Public Shared Function DoPreview(Optional ByVal pFileName As String = "", Optional ByVal pCommand As String = "") As enExportStatut
        Dim pReport As GarreVik.ICrystalDefinition.ICrystalReport, oPreview As clsPreview

        ' In auto mode only the process command line may be previewed; an empty pCommand stands
        ' for it.
        If _RunMode = enRunMode.ModeService OrElse _
           ((_RunMode = enRunMode.ModeAuto) AndAlso (pCommand <> "" AndAlso pCommand <> Command)) Then
            _LastErrorString = "Appel de DoPreview impossible en mode service."
            Return enExportStatut.FAILED
        End If

        ' Done after the mode check, so in auto mode an empty pCommand passes the check and then
        ' becomes the process command line.
        If pCommand = "" Then pCommand = Command()

        ' The report path is pFileName, or else the command. It is cut at the first "/" past index
        ' 0 and trimmed, and a leading quote drops both first and last characters: "C:\r\a.rpt"
        ' /setparm:X=1 gives C:\r\a.rpt.
        Dim sModelFileName As String = pCommand
        If pFileName <> "" Then sModelFileName = pFileName
        If sModelFileName.IndexOf("/") > 0 Then sModelFileName = sModelFileName.Substring(0, sModelFileName.IndexOf("/")).Trim
        If sModelFileName.StartsWith("""") Then sModelFileName = sModelFileName.Substring(1, sModelFileName.Length - 2)
        ' Loaded outside the Try, so a load failure leaves no report to dispose and propagates to
        ' the caller.
        pReport = ReportDef.loadreport(sModelFileName)
        Try
            ' On False the error is already in LastErrorString. An exception disposes the report
            ' and is rethrown with its stack intact.
            If Not ApplySet(pReport, pCommand) Then
                pReport.Dispose()
                Return enExportStatut.FAILED
            End If
        Catch ex As System.Exception
            pReport.Dispose()
            Throw
        End Try

        ' The preview object takes over the report and disposes it on its own thread. DoPreview
        ' returns OK at once, without waiting for the window to close.
        oPreview = New clsPreview
        oPreview.report = pReport
        Dim t As Thread = New Thread(AddressOf oPreview.ShowInThread)
        ' The preview window runs on a new thread, and Windows Forms UI needs a single-threaded
        ' apartment, so the state is set before Start.
        t.SetApartmentState(System.Threading.ApartmentState.STA)
        t.Start()
        DoPreview = enExportStatut.OK
    End Function

    Private Class clsPreview
        ''' <summary>
        ''' Declared without a type, so it is Object and Preview and Dispose are bound at run time.
        ''' </summary>
        Public report
        ''' <summary>
        ''' Preview_Ended is raised on this preview thread after the report is disposed, so handlers
        ''' run off the caller's thread. A report that can't be shown is told in a message box, since
        ''' no caller waits for this thread.
        ''' </summary>
        Sub ShowInThread()
            Try
                report.Preview()
            Catch ex As Exception
                MsgBox("DoPreview : " & ex.Message, MsgBoxStyle.Critical)
            End Try
            report.Dispose()
            RaiseEvent_Preview_Ended()
        End Sub
    End Class

    ''' <summary>
    ''' RaiseEvent works only inside the declaring class, so the nested preview class raises the
    ''' shared event through this public method.
    ''' </summary>
    Public Shared Sub RaiseEvent_Preview_Ended()
        RaiseEvent Preview_Ended()
    End Sub

    ''' <summary>Chargement du rapport, application des paramètres, impression du document sur l'imprimante spécifiée dans /printto:"Nom de l'imprimante"</summary>
    ''' <param name="pCommand">Si vide Utilisation de Command</param>
    ''' <param name="pCloseAppOnEnd">Fermeture de l'application en fin de programme (Force End)</param>
    Public Shared Function DoPrint(Optional ByVal pCommand As String = "", Optional ByVal pCloseAppOnEnd As Boolean = True) As enExportStatut

        ' The outer Try turns every exception, including those rethrown below, into FAILED with
        ' the message and stack trace in LastErrorString.
        Try
            Dim sModelFileName As String = "", sPrinter As String = "", Copy As Integer
            Dim pReport As GarreVik.ICrystalDefinition.ICrystalReport

            If pCommand = "" Then pCommand = Command()
            ' The path is the text before the first "/". A command with no "/" gives IndexOf -1,
            ' Substring throws, and the result is FAILED.
            sModelFileName = pCommand.Substring(0, pCommand.IndexOf("/")).Trim
            If sModelFileName.StartsWith("""") Then sModelFileName = sModelFileName.Substring(1, sModelFileName.Length - 2)
            If pCommand.Contains("/printto:") Then
                ' The printer name runs to the next "/". Any quotes around it are not removed
                ' here.
                sPrinter = pCommand.Substring(pCommand.IndexOf("/printto:") + "/printto:".Length).Trim
                If sPrinter.IndexOf("/") > 0 Then sPrinter = sPrinter.Substring(0, sPrinter.IndexOf("/")).Trim
            End If
            pReport = ReportDef.loadreport(sModelFileName)
            Try
                If Not ApplySet(pReport, pCommand) Then
                    pReport.Dispose()
                    Return enExportStatut.FAILED
                End If
                If pCommand.Contains("/nb:") Then
                    Dim sCount As String
                    sCount = pCommand.Substring(pCommand.IndexOf("/nb:") + "/nb:".Length).Trim
                    If sCount.IndexOf("/") > 0 Then sCount = sCount.Substring(0, sCount.IndexOf("/")).Trim
                    ' Val reads leading digits, so "/nb:3 /x" gives 3. Non-numeric text gives 0,
                    ' and with no /nb: switch Copy keeps its default of 0. The count is passed to
                    ' PrintTo as is.
                    Copy = Val(sCount)
                End If
                If pCommand.Contains("/ifrow") Then
                    Dim nbRows As Integer = pReport.getRowsCount
                    If nbRows = 0 Then
                        pReport.Dispose()
                        ' The export file and error text are cleared so callers don't read stale
                        ' values after a NOROW.
                        _ExportedFile = ""
                        _LastErrorString = ""
                        Return enExportStatut.NOROW
                    End If
                End If
                ' With no /printto: switch nothing is printed and the result is still OK. A False
                ' from PrintTo is reported as NOROW.
                If sPrinter <> "" Then
                    If Not pReport.PrintTo(sPrinter, False, Copy) Then
                        pReport.Dispose()
                        Return enExportStatut.NOROW
                    End If
                End If
                pReport.Dispose()
                Return enExportStatut.OK
            Catch ex As System.Exception
                ' Disposes before rethrowing, so the outer handler only records the error.
                pReport.Dispose()
                Throw ex
            End Try
        Catch ex As System.Exception
            _LastErrorString = ex.Message & vbCrLf & ex.StackTrace
            Return enExportStatut.FAILED
        End Try

    End Function

    ''' <summary>
    ''' Settings record filled by load. The two password properties keep encrypted text in their
    ''' fields and decrypt it on read with the key passed as index.
    ''' </summary>
    Public Class clsParams

        Public Mail_Expediteur As String
        Public Mail_UseSSL As Boolean
        Public Mail_Sujet As String
        Public Mail_ServeurSMTP As String
        Public Mail_AuthSMTP As Boolean
        Public Mail_LoginSMTP As String
        Public Mail_Format As String
        Private _Mail_PasswordSMTP As String = ""
        Default Public Property Mail_PasswordSMTP(ByVal pKey As String) As String
            Get
                ' An empty stored value returns "" without decrypting. The setter encrypts with
                ' the same key, so reads and writes must use one key.
                If _Mail_PasswordSMTP <> "" Then
                    Return IXVINOR_ClassLib.Objets.StrDecrypt(_Mail_PasswordSMTP, pKey, False)
                Else
                    Return ""
                End If
            End Get
            Set(ByVal value As String)
                _Mail_PasswordSMTP = IXVINOR_ClassLib.Objets.StrCrypt(value, pKey)
            End Set
        End Property
        ''' <summary>
        ''' Same initial value as the viewer's _K. It changes only through CrystalBox_Viewer.K.
        ''' </summary>
        Friend Shared K As String = My.Application.Info.ProductName & "K.²"

        ''' <summary>Connexion à la base (OLE / SQL)</summary>
        Public SQL_MODE_CNX As String = "MSSQL"
        ''' <summary>
        ''' These defaults hold only for an instance built with New. load replaces SQL_SERVER with
        ''' "" and SQL_AuthWin with False when those settings are missing.
        ''' </summary>
        Public SQL_SERVER As String = "localhost"
        Public SQL_DB As String
        Public SQL_AuthWin As Boolean = True
        Public SQL_LOGIN As String
        Private _SQL_PASSWORD As String = ""
        Public Property SQL_PASSWORD(ByVal pKey As String) As String
            Get
                If _SQL_PASSWORD <> "" Then
                    Return IXVINOR_ClassLib.Objets.StrDecrypt(_SQL_PASSWORD, pKey, False)
                Else
                    Return ""
                End If
            End Get
            Set(ByVal value As String)
                _SQL_PASSWORD = IXVINOR_ClassLib.Objets.StrCrypt(value, pKey)
            End Set
        End Property
        Public SQL_REPLACECON As Boolean

        ''' <summary>Chargement des paramètres par défaut</summary>
        Public Shared Function load() As clsParams
            ' Each value comes from the "Params" section under the current AppName, with the shown
            ' fallback. The two passwords are copied raw into their fields, bypassing the setters,
            ' so the already encrypted text is not encrypted again.
            load = New clsParams
            load.SQL_REPLACECON = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "cReplaceLogin", False, Nothing)
            load.SQL_LOGIN = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tLogin", "", Nothing)
            load._SQL_PASSWORD = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tPassword", "", Nothing)
            load.SQL_SERVER = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tServer", "", Nothing)
            load.SQL_DB = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tBase", "", Nothing)
            load.SQL_AuthWin = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "cAuthWin", False, Nothing)
            load.SQL_MODE_CNX = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "cDefaultMode", "MSSQL", Nothing)
            load.Mail_ServeurSMTP = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tServeurSMTP", "", Nothing)
            load.Mail_UseSSL = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "cUseSSL", False, Nothing)
            load.Mail_AuthSMTP = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "cSMTPAuth", False, Nothing)
            load.Mail_LoginSMTP = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tLoginSMTP", "", Nothing)
            load._Mail_PasswordSMTP = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tPasswordSMTP", "", Nothing)
            load.Mail_Expediteur = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "tExpediteur", "IXVINOR Crystal Viewer Export <email@societe.com>", Nothing)
            load.Mail_Format = IXVINOR_ClassLib.Objets.GlobalGetSetting(CrystalBox_Viewer.AppName, "Params", "cFormatMail", "HTML", Nothing)
        End Function

    End Class

End Class
