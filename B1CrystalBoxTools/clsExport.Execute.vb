Imports System.IO
Imports IXVINOR_GeneralServiceSettings
Imports B1CrystalBox_Viewer

Partial Public Class clsExport

    ''' <summary>
    ''' Runs the export as viewer commands (modMaster.DoExport, then DoPrint), once for the stored
    ''' parameter values or once per row of ParamsRPTSQL (row column i gives report parameter i). Each
    ''' run is mailed, notified in B1, logged in "Logs" and followed by the success script; a failure
    ''' runs the error script and is raised.
    ''' </summary>
    Private Sub ExecuteExport()
        Dim strFunctionName As String = "ExecuteExport (" & Code & " - " & Name & ") "
        Dim oRS As SAPbobsCOM.Recordset = Nothing
        Dim ht As New Hashtable

        Try
            AddLog(strFunctionName, "Connexion à la société '" & CnxName & "'", clsGeneralSetting.Logger.En_LogDetail.Detailled)
            oComp = ConnectSBOWithCnxName(CnxName, cnADO)
            Dim oDB As clsDBSetting = B1CrystalBox_Tools.GetGeneralSetting.DBItem(CnxName)
            Dim oFile As New clsFileRPT(FileCode, cnADO, ExecMode)
            oFile.Load()
            ' The report's logon is the company's database; the password is hidden in "Logs".
            Dim strLogon As String = """" & oFile.Path & """ /mode:" & IIf(oDB.P_SERVEUR_TYPE = SAPbobsCOM.BoDataServerTypes.dst_HANADB, "B1H", "MSSQL") _
                & " /setserver:" & oDB.P_SERVEUR & " /setdb:" & oDB.P_SERVEUR_DB & " /setlogin:" & oDB.P_DB_LOGIN & " /setpassword:" & oDB.P_DB_PASSWORD

            If ParamsRPTSQL <> "" Then
                oRS = oComp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                AddLogForQuery(strFunctionName, ParamsRPTSQL, oComp.CompanyDB)
                oRS.DoQuery(ParamsRPTSQL)
            End If

            Do Until oRS IsNot Nothing AndAlso oRS.EoF
                Dim oReport As GarreVik.ICrystalDefinition.ICrystalReport = B1CrystalBox_Tools.ReportDef.loadreport(oFile.Path)
                Dim strCommand As String = strLogon
                ht.Clear()
                For i As Integer = 0 To oReport.Params.Count - 1
                    Dim sParam As String = oReport.Params(i + 1)
                    If oRS IsNot Nothing AndAlso i < oRS.Fields.Count Then
                        ht.Add(i & B1CrystalBox_Tools.SeparatorHTKeyParamsRPT & sParam, getStrViaParamsRPTSQL("$[" & i & "]", oRS))
                    ElseIf oRS Is Nothing AndAlso ParamsRPT.htParamsValue.ContainsKey(sParam) Then
                        ht.Add(i & B1CrystalBox_Tools.SeparatorHTKeyParamsRPT & sParam, ParamsRPT.GetValue(sParam))
                    Else
                        Continue For
                    End If
                    strCommand &= " /setparm:" & sParam & "=""" & ht(i & B1CrystalBox_Tools.SeparatorHTKeyParamsRPT & sParam) & """"
                Next
                If IfRow Then strCommand &= " /ifrow"

                ' The report runtime picks the format from the extension, so the format's one is added
                ' when the name has another.
                Dim strFile As String = Path.Combine(ExportFilePath, WithAlias(getStrWithAlias(ExportFileName), oRS, ht, False))
                Dim strExt As String = Split(".pdf .doc .xls .rtf .htm")(ExportFormatType - 1)
                If Not Path.GetExtension(strFile).ToLower.StartsWith(strExt) Then strFile &= strExt
                strCommand &= " /exportto:""" & strFile & """"

                AddLog(strFunctionName, "Export du rapport vers " & strFile, clsGeneralSetting.Logger.En_LogDetail.Detailled)
                Select Case modMaster.DoExport(strCommand, False, oReport, cnADO)
                    Case CrystalBox_Viewer.enExportStatut.FAILED
                        Throw New Exception("Erreur lors de l'export du rapport : " & CrystalBox_Viewer.LastErrorString)
                    Case CrystalBox_Viewer.enExportStatut.NOROW
                        ' With IfRow an empty report is neither exported, printed, mailed nor followed
                        ' by the success script.
                        AddLogInDBParams(Code, strCommand, "Aucune ligne dans le rapport : pas d'export.", cnADO, ExecMode, oDB.P_DB_PASSWORD)
                    Case Else
                        ' The "ParamsSMTP" settings that DoExport has just loaded (DoPrint reloads the
                        ' viewer's own).
                        Dim oSMTP As CrystalBox_Viewer.clsParams = CrystalBox_Viewer.Params
                        If ExportFormatType = enExportFormat.HTML Then
                            Dim sHTML As String = File.ReadAllText(strFile)
                            Dim iHead As Integer = sHTML.IndexOf("<head>", StringComparison.OrdinalIgnoreCase)
                            File.WriteAllText(strFile, sHTML.Insert(IIf(iHead < 0, 0, iHead + 6), "<meta http-equiv=""refresh"" content=""" & ExportHTMLRefresh & IIf(ExportHTMLRefreshURL = "", "", ";URL=" & ExportHTMLRefreshURL) & """>"))
                        End If

                        If Printer <> "" AndAlso NumOfPrint > 0 Then
                            AddLog(strFunctionName, "Impression de " & NumOfPrint & " exemplaire(s) sur " & Printer, clsGeneralSetting.Logger.En_LogDetail.Detailled)
                            If modMaster.DoPrint(strCommand & " /printto:" & Printer & " /nb:" & NumOfPrint, False) <> CrystalBox_Viewer.enExportStatut.OK Then
                                Throw New Exception("Erreur lors de l'impression sur " & Printer & " : " & CrystalBox_Viewer.LastErrorString)
                            End If
                        End If

                        Dim strMails As String = SendExport(strFile, oSMTP, oRS, ht)
                        AddLogInDBParams(Code, strCommand, "Export réalisé : " & strFile & strMails, cnADO, ExecMode, oDB.P_DB_PASSWORD)
                        ExportAfter(WithAlias(ScriptAfterSuccess, oRS, ht, True), oComp)
                End Select

                If oRS Is Nothing Then Exit Do
                oRS.MoveNext()
            Loop
        Catch ex As Exception
            AddLog(strFunctionName, "Erreur de l'export : " & ex.Message, clsGeneralSetting.Logger.En_LogDetail.Critical)
            If oComp IsNot Nothing Then
                Try
                    ExportAfter(WithAlias(ScriptAfterError, oRS, ht, True), oComp)
                Catch exAfter As Exception
                    ' Already logged by ExportAfter: the export's own error is the one raised.
                End Try
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The $[x] aliases of the current row of ParamsRPTSQL, or of the stored parameter values; pForSQL
    ''' quotes the values.
    ''' </summary>
    Private Shared Function WithAlias(ByVal pStr As String, ByRef pRS As SAPbobsCOM.Recordset, ByRef pHT As Hashtable, ByVal pForSQL As Boolean) As String
        If pRS IsNot Nothing AndAlso Not pRS.EoF Then
            Return If(pForSQL, getReqViaParamsRPTSQL(pStr, pRS), getStrViaParamsRPTSQL(pStr, pRS))
        End If
        Return If(pForSQL, getReqViaParamsRPT(pStr, pHT), getStrViaParamsRPT(pStr, pHT))
    End Function

    ''' <summary>
    ''' Mails the exported file and the attachments (stored and from AttachmentsSQL) to the recipients,
    ''' through the SMTP settings P ("ParamsSMTP", as modMaster.DoExport loads them): the e-mail (OUSR) of
    ''' the SAP users and the external addresses by their To / CC / BCC flags, and the addresses of
    ''' EmailSQL as To. SAP users with NotifSAP get a B1 internal message. Returns the recipients for
    ''' the log.
    ''' </summary>
    Private Function SendExport(ByVal pFile As String, ByVal P As CrystalBox_Viewer.clsParams, ByRef pRS As SAPbobsCOM.Recordset, ByRef pHT As Hashtable) As String
        Dim strFunctionName As String = "SendExport (" & Code & " - " & Name & ") "
        Dim lTo As New List(Of String), lCC As New List(Of String), lBCC As New List(Of String), lSAP As New List(Of String)
        Dim lFiles As New List(Of String) From {pFile}
        lFiles.AddRange(Attachments.lAttachments)
        Dim oRS As SAPbobsCOM.Recordset = oComp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Dim htUsers As New Hashtable
        oRS.DoQuery("SELECT ""USER_CODE"", ""E_Mail"" FROM OUSR")
        While Not oRS.EoF
            htUsers(oRS.Fields.Item(0).Value.ToString) = oRS.Fields.Item(1).Value.ToString
            oRS.MoveNext()
        End While
        For Each sKey As String In Receivers.htEmailsValues.Keys
            Dim sMail As String = IIf(sKey.Contains("@"), sKey, "" & htUsers(sKey))
            If Receivers.GetNotifSAP(sKey) = "1" AndAlso Not sKey.Contains("@") Then lSAP.Add(sKey)
            If sMail = "" Then Continue For
            If Receivers.GetNotifEmail(sKey) = "1" Then lTo.Add(sMail)
            If Receivers.GetNotifEmailCC(sKey) = "1" Then lCC.Add(sMail)
            If Receivers.GetNotifEmailCCi(sKey) = "1" Then lBCC.Add(sMail)
        Next
        For Each t In {Tuple.Create(EmailSQL, lTo), Tuple.Create(AttachmentsSQL, lFiles)}
            If t.Item1 = "" Then Continue For
            oRS.DoQuery(WithAlias(t.Item1, pRS, pHT, True))
            While Not oRS.EoF
                t.Item2.Add(oRS.Fields.Item(0).Value.ToString)
                oRS.MoveNext()
            End While
        Next

        Dim strSubject As String = WithAlias(getStrWithAlias(MailSubject, True), pRS, pHT, False)
        Dim strBody As String = WithAlias(getStrWithAlias(MailBody, True), pRS, pHT, False)
        SendExport = ""
        If lTo.Count + lCC.Count + lBCC.Count > 0 Then
            AddLog(strFunctionName, "Envoi du mail à " & String.Join(";", lTo) & " CC " & String.Join(";", lCC) & " CCi " & String.Join(";", lBCC), clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Dim oMail As New MG2S_Mail.MailTools(IIf(Emailer <> "", Emailer, P.Mail_Expediteur), String.Join(";", lTo), strSubject _
                , IIf(MailBodyEncodingHTML, System.Net.WebUtility.HtmlEncode(strBody), strBody), P.Mail_ServeurSMTP _
                , IIf(P.Mail_AuthSMTP, P.Mail_LoginSMTP, ""), IIf(P.Mail_AuthSMTP, P.Mail_PasswordSMTP(B1CrystalBox_Tools.K), "") _
                , MailBodyForceHTML OrElse MailBodyEncodingHTML, lFiles, P.Mail_UseSSL, String.Join(";", lCC), String.Join(";", lBCC))
            If Not oMail.Send(True) Then Throw New Exception("Email non envoyé : " & oMail.LastErrorString)
            SendExport = " ; envoyé à " & String.Join(";", lTo.Concat(lCC).Concat(lBCC))
        End If

        If lSAP.Count > 0 Then
            AddLog(strFunctionName, "Message SAP à " & String.Join(";", lSAP), clsGeneralSetting.Logger.En_LogDetail.Detailled)
            Dim oMsg As SAPbobsCOM.Messages = oComp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oMessages)
            oMsg.Subject = IIf(strSubject <> "", strSubject, Name)
            oMsg.MessageText = strBody & vbCrLf & pFile
            For i As Integer = 0 To lSAP.Count - 1
                If i > 0 Then oMsg.Recipients.Add()
                oMsg.Recipients.SetCurrentLine(i)
                oMsg.Recipients.UserCode = lSAP(i)
                oMsg.Recipients.NameTo = lSAP(i)
                oMsg.Recipients.SendInternal = SAPbobsCOM.BoYesNoEnum.tYES
            Next
            If oMsg.Add <> 0 Then Throw New Exception("Message SAP non envoyé : " & oComp.GetLastErrorDescription)
            SendExport &= " ; message SAP à " & String.Join(";", lSAP)
        End If
    End Function

End Class
