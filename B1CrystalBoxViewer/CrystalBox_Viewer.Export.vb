Imports System.IO

Partial Public Class CrystalBox_Viewer

    ''' <summary>Chargement du rapport, application des paramètres, export dans le fichier /exportto:"Nom du fichier" et envoi par email aux adresses de /mailto:</summary>
    ''' <param name="pCommand">Si vide Utilisation de Command</param>
    ''' <param name="pCloseAppOnEnd">Fermeture de l'application en fin de programme (Force End)</param>
    ''' <param name="pReport">Rapport déjà chargé, sinon chargement du fichier placé avant le premier "/" de la commande</param>
    Public Shared Function DoExport(Optional ByVal pCommand As String = "", Optional ByVal pCloseAppOnEnd As Boolean = True, Optional ByRef pReport As GarreVik.ICrystalDefinition.ICrystalReport = Nothing) As enExportStatut

        Try
            Dim sModelFileName As String = "", sExportFile As String = "", sMailTo As String = ""
            Dim oReport As GarreVik.ICrystalDefinition.ICrystalReport

            If pCommand = "" Then pCommand = Command()
            _ExportedFile = ""
            _LastErrorString = ""
            ' As in DoPrint, the model file is the text before the first slash.
            sModelFileName = pCommand.Substring(0, pCommand.IndexOf("/")).Trim
            If sModelFileName.StartsWith("""") Then sModelFileName = sModelFileName.Substring(1, sModelFileName.Length - 2)
            ' A quoted file name runs to the next quote and may contain slashes.
            If pCommand.Contains("/exportto:") Then
                sExportFile = pCommand.Substring(pCommand.IndexOf("/exportto:") + "/exportto:".Length).Trim
                If sExportFile.StartsWith("""") Then
                    sExportFile = sExportFile.Substring(1, sExportFile.IndexOf("""", 1) - 1)
                ElseIf sExportFile.IndexOf("/") > 0 Then
                    sExportFile = sExportFile.Substring(0, sExportFile.IndexOf("/")).Trim
                End If
            End If
            If pCommand.Contains("/mailto:") Then
                sMailTo = pCommand.Substring(pCommand.IndexOf("/mailto:") + "/mailto:".Length).Trim
                If sMailTo.IndexOf("/") > 0 Then sMailTo = sMailTo.Substring(0, sMailTo.IndexOf("/")).Trim
            End If
            If pReport Is Nothing Then
                oReport = ReportDef.loadreport(sModelFileName)
            Else
                oReport = pReport
            End If
            Try
                If Not ApplySet(oReport, pCommand) Then
                    oReport.Dispose()
                    Return enExportStatut.FAILED
                End If
                ' With /ifrow an empty report is neither exported nor sent.
                If pCommand.Contains("/ifrow") Then
                    If oReport.getRowsCount = 0 Then
                        oReport.Dispose()
                        Return enExportStatut.NOROW
                    End If
                End If
                ' Without /exportto: the report is exported for the mail in Params.Mail_Format.
                If sExportFile = "" Then
                    Dim sExt As String
                    Select Case Params.Mail_Format
                        Case "PDF" : sExt = ".pdf"
                        Case "Word" : sExt = ".doc"
                        Case "Excel" : sExt = ".xls"
                        Case "RTF" : sExt = ".rtf"
                        Case Else : sExt = ".htm"
                    End Select
                    sExportFile = Path.Combine(Path.GetTempPath, Path.GetFileNameWithoutExtension(sModelFileName) & sExt)
                End If
                oReport.ExportToFile(sExportFile)
                _ExportedFile = sExportFile
                If sMailTo <> "" Then
                    Dim oEmail As MG2S_Mail.MailTools
                    Dim sSujet As String = "[" & AppName & "] " & Path.GetFileNameWithoutExtension(sModelFileName)
                    Dim sCorps As String = "Veuillez trouver ci-joint le rapport " & Path.GetFileName(sExportFile) & "."
                    If Params.Mail_AuthSMTP Then
                        oEmail = New MG2S_Mail.MailTools(Params.Mail_Expediteur, sMailTo, sSujet, sCorps, Params.Mail_ServeurSMTP, Params.Mail_LoginSMTP, Params.Mail_PasswordSMTP(_K), False, New String() {sExportFile}, Params.Mail_UseSSL)
                    Else
                        oEmail = New MG2S_Mail.MailTools(Params.Mail_Expediteur, sMailTo, sSujet, sCorps, Params.Mail_ServeurSMTP, "", "", False, New String() {sExportFile}, Params.Mail_UseSSL)
                    End If
                    If Not oEmail.Send(True) Then Throw New Exception("Email non envoyé à " & sMailTo & " : " & oEmail.LastErrorString)
                End If
                oReport.Dispose()
                Return enExportStatut.OK
            Catch ex As System.Exception
                oReport.Dispose()
                Throw ex
            End Try
        Catch ex As System.Exception
            _LastErrorString = ex.Message & vbCrLf & ex.StackTrace
            Return enExportStatut.FAILED
        End Try

    End Function

End Class
