' Stores and runs the report settings of each export over an ADO connection that the caller
' supplies. These are its parameters, its receivers with notification flags, its attachment paths,
' and the report file rows that own the exports. Each settings class keeps an in-memory
' collection. Load clears that collection and refills it from the table. Save deletes every row
' for the export and then inserts one row per entry. clsFileRPT maps one CRFiles row, and its
' Execute loads and runs each export of that file in turn. All SQL goes through a private
' NewCommand, which binds string values, in order, to the ? placeholders.
Imports IXVINOR_ClassLib
Imports ADODB
Imports Clg = IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger

Public Class clsParamsRPT
    ''' <summary>
    ''' Maps each parameter name to its value string, and Hashtable.Add throws on a duplicate name,
    ''' so each name can appear only once.
    ''' </summary>
    Public ReadOnly htParamsValue As New Hashtable
    Public ExportCode As String = ""

    Private cnADO As ADODB.Connection

    ''' <summary>
    ''' The connection is only stored here, so it must already be open before Save or Load runs a
    ''' command.
    ''' </summary>
    Public Sub New(ByVal pExportCode As String, ByVal pCn As ADODB.Connection)
        ExportCode = pExportCode
        cnADO = pCn
    End Sub

    Public Sub Add(pParam As String, pValue As String)
        htParamsValue.Add(pParam, pValue)
    End Sub
    Public Sub Remove(pParam As String)
        htParamsValue.Remove(pParam)
    End Sub
    Public Sub Clear()
        htParamsValue.Clear()
    End Sub

    ''' <summary>
    ''' The Hashtable indexer returns Nothing for a name that is not present, so a missing parameter
    ''' comes back as Nothing rather than raising an error.
    ''' </summary>
    Public Function GetValue(ByVal pParam As String) As String
        Return htParamsValue(pParam)
    End Function

    ''' <summary>
    ''' Each value becomes a wide-string input parameter, in order, so the number of values must
    ''' match the ? marks in sSQL. The size is the string length but at least 1, so "ABC" gets size
    ''' 3 and "" gets size 1.
    ''' </summary>
    Private Function NewCommand(ByVal sSQL As String, ByVal ParamArray pValues() As String) As ADODB.Command
        Dim oCmd As New ADODB.Command
        oCmd.ActiveConnection = cnADO
        oCmd.CommandText = sSQL
        For Each sValue As String In pValues
            oCmd.Parameters.Append(oCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(sValue)), sValue))
        Next
        Return oCmd
    End Function

    ''' <summary>
    ''' Replaces all stored parameters of the export with the current table contents. An empty
    ''' ExportCode throws before any SQL runs.
    ''' </summary>
    Friend Sub Save()
        Dim sInfo As String = "SaveParamsRPT (Export n°" & ExportCode & ") "
        Try
            If ExportCode <> "" Then
                Dim oRs As ADODB.Recordset = New ADODB.Recordset
                ' The subquery only yields a code when the export exists in CRExports, so rows of
                ' an unknown export are left untouched.
                Dim sSQL As String = "DELETE FROM ""CRParams"" WHERE ""CRExportCode"" = (SELECT ""Code"" FROM ""CRExports"" WHERE ""Code"" = ?)"
                AddLogForQuery(sInfo, sSQL, "IXVINOR_CrystalParams")

                ' The DELETE returns no rows, and opening the recordset on the command is just how
                ' it gets executed.
                oRs.Open(NewCommand(sSQL, ExportCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                ' Only the export code is bound, while names and values are written as literals
                ' with quotes doubled, so O'Neil becomes 'O''Neil'. Hashtable key order is not
                ' fixed, so the insert order can vary.
                For Each sParam As String In htParamsValue.Keys
                    oRs.Open(NewCommand("INSERT INTO ""CRParams""(""CRExportCode"", ""Params"", ""ParamsValues"") VALUES(" _
                             & "?, '" & Replace(sParam, "'", "''") & "', '" & Replace(GetValue(sParam), "'", "''") & "')", ExportCode), ,
                             ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Next
            Else
                Throw New Exception("Le code de l'export est vide !")
            End If
        Catch ex As Exception
            ' Errors, including an empty export code, are passed on to the caller.
            Throw New Exception("SaveParamsRPT : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clearing first makes the table reflect only database rows. Two rows with the same Params
    ''' value would make Add throw, and that surfaces as a LoadParamsRPT error.
    ''' </summary>
    Public Sub Load()
        Dim oRs As ADODB.Recordset = New ADODB.Recordset
        Try
            Clear()

            Dim sSQL As String = "SELECT * FROM ""CRParams"" WHERE ""CRExportCode"" = ?"
            oRs.Open(NewCommand(sSQL, ExportCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)


            While Not oRs.EOF
                Add(oRs.Fields("Params").Value.ToString, oRs.Fields("ParamsValues").Value.ToString)
                oRs.MoveNext()
            End While
            oRs.Close()
        Catch ex As Exception
            ' The recordset may never have opened, or may already be closed, when the failure
            ' happens, so it is closed only when it is still open.
            If oRs.State = ObjectStateEnum.adStateOpen Then oRs.Close()
            Throw New Exception("LoadParamsRPT : " & ex.Message)
        End Try
    End Sub
End Class
Public Class clsReceivers
    ''' <summary>
    ''' Each value holds four "1"/"0" flags joined by backslashes, in the order SAP, e-mail, CC,
    ''' CCi.
    ''' </summary>
    Public ReadOnly htEmailsValues As New Hashtable
    Public ExportCode As String = ""
    Private cnADO As ADODB.Connection
    Public Sub New(ByVal pExportCode As String, ByVal pCn As ADODB.Connection)
        ExportCode = pExportCode
        cnADO = pCn
    End Sub

    ''' <summary>
    ''' For example, True, False, True, False is stored as "1\0\1\0". The key is either an SAP user
    ''' or an e-mail address.
    ''' </summary>
    Public Sub Add(pKey As String, pNotifSAP As Boolean, pNotifEmail As Boolean, pNotifEmailCC As Boolean, pNotifEmailCCi As Boolean)
        htEmailsValues.Add(pKey, IIf(pNotifSAP, "1", "0") + "\" + IIf(pNotifEmail, "1", "0") + "\" + IIf(pNotifEmailCC, "1", "0") + "\" + IIf(pNotifEmailCCi, "1", "0"))
    End Sub
    Public Sub Remove(pKey As String)
        htEmailsValues.Remove(pKey)
    End Sub
    Public Sub Clear()
        htEmailsValues.Clear()
    End Sub

    ''' <summary>
    ''' Returns the first flag as "1" or "0". The call is late-bound on the stored Object, so an
    ''' unknown key fails at run time.
    ''' </summary>
    Public Function GetNotifSAP(ByVal pKey As String) As String
        Return htEmailsValues.Item(pKey).split("\")(0)
    End Function
    Public Function GetNotifEmail(ByVal pKey As String) As String
        Return htEmailsValues.Item(pKey).split("\")(1)
    End Function
    Public Function GetNotifEmailCC(ByVal pKey As String) As String
        Return htEmailsValues.Item(pKey).split("\")(2)
    End Function
    Public Function GetNotifEmailCCi(ByVal pKey As String) As String
        Return htEmailsValues.Item(pKey).split("\")(3)
    End Function

    Private Function NewCommand(ByVal sSQL As String, ByVal ParamArray pValues() As String) As ADODB.Command
        Dim oCmd As New ADODB.Command
        oCmd.ActiveConnection = cnADO
        oCmd.CommandText = sSQL
        For Each sValue As String In pValues
            oCmd.Parameters.Append(oCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(sValue)), sValue))
        Next
        Return oCmd
    End Function

    ''' <summary>
    ''' Follows the same delete-then-insert pattern as the parameters, and each key becomes one
    ''' CRUsers row.
    ''' </summary>
    Friend Sub Save()
        Try
            If ExportCode <> "" Then
                Dim oRs As ADODB.Recordset = New ADODB.Recordset
                Dim sSQLNoUser As String = "DELETE FROM ""CRUsers"" WHERE ""CRExportCode"" = (SELECT ""Code"" FROM ""CRExports"" WHERE ""Code"" = ?)"

                Dim sSQL As String

                oRs.Open(NewCommand(sSQLNoUser, ExportCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                For Each vKey As String In htEmailsValues.Keys
                    ' A key containing "@" is written to E_Mail and any other key to UserSAP, so
                    ' "x@y" lands in E_Mail. The four flags are bound as "1"/"0" strings.
                    sSQL = "INSERT INTO ""CRUsers""(""CRExportCode"", " & IIf(vKey.Contains("@"), """E_Mail""", """UserSAP""") & ", ""NotifSAP"", ""NotifE_Mail"", ""NotifE_MailCC"", ""NotifE_MailCCi"") VALUES(" _
                    & "?, '" & Replace(vKey, "'", "''") & "', ?, ?, ?, ?)"

                    oRs.Open(NewCommand(sSQL, ExportCode, GetNotifSAP(vKey), GetNotifEmail(vKey), GetNotifEmailCC(vKey), GetNotifEmailCCi(vKey)), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Next
            Else
                Throw New Exception("Le code de l'export est vide !")
            End If
        Catch ex As Exception
            Throw New Exception("SaveParamsRPT : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each row's key is taken from UserSAP, falling back to E_Mail. A row where both are empty
    ''' aborts the whole load and names that row's Code.
    ''' </summary>
    Public Sub Load()
        Dim oRs As ADODB.Recordset = New ADODB.Recordset
        Try
            Clear()

            Dim sSQL As String = "SELECT * FROM ""CRUsers"" WHERE ""CRExportCode"" = ?"
            oRs.Open(NewCommand(sSQL, ExportCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            Dim sUserSap As String = ""
            While Not oRs.EOF
                sUserSap = oRs.Fields("UserSAP").Value.ToString
                If sUserSap = "" Then
                    sUserSap = oRs.Fields("E_Mail").Value.ToString
                    If sUserSap = "" Then
                        Throw New Exception("Destinataire bidon avec le code '" & oRs.Fields("Code").Value.ToString & "'")
                    End If
                End If

                ' This mirrors Save, because an address stored in E_Mail comes back as the same
                ' key, and the boolean columns are rebuilt into the flag string.
                Call Add(sUserSap, CType(oRs.Fields("NotifSAP").Value, Boolean), CType(oRs.Fields("NotifE_Mail").Value, Boolean), CType(oRs.Fields("NotifE_MailCC").Value, Boolean), CType(oRs.Fields("NotifE_MailCCi").Value, Boolean))
                oRs.MoveNext()
            End While
            oRs.Close()
        Catch ex As Exception
            If oRs.State = ObjectStateEnum.adStateOpen Then oRs.Close()
            Throw New Exception("LoadReceivers : " & ex.Message)
        End Try
    End Sub
End Class
Public Class clsAttachments
    ''' <summary>
    ''' Holds plain file paths, and the same path may appear more than once.
    ''' </summary>
    Public ReadOnly lAttachments As New List(Of String)
    Public ExportCode As String = ""
    Private cnADO As ADODB.Connection
    Public Sub New(ByVal pExportCode As String, ByVal pCn As ADODB.Connection)
        ExportCode = pExportCode
        cnADO = pCn
    End Sub

    ''' <summary>
    ''' A path whose file does not exist at call time is dropped silently.
    ''' </summary>
    Public Sub Add(ByVal pFilePath As String)
        If System.IO.File.Exists(pFilePath) Then
            lAttachments.Add(pFilePath)
        End If
    End Sub
    ''' <summary>
    ''' List.Remove takes out only the first matching path.
    ''' </summary>
    Public Sub Remove(ByVal pFilePath As String)
        lAttachments.Remove(pFilePath)
    End Sub
    Public Sub Clear()
        lAttachments.Clear()
    End Sub

    Private Function NewCommand(ByVal sSQL As String, ByVal ParamArray pValues() As String) As ADODB.Command
        Dim oCmd As New ADODB.Command
        oCmd.ActiveConnection = cnADO
        oCmd.CommandText = sSQL
        For Each sValue As String In pValues
            oCmd.Parameters.Append(oCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(sValue)), sValue))
        Next
        Return oCmd
    End Function

    ''' <summary>
    ''' Rewrites every attachment row of the export from the list, and an empty ExportCode throws
    ''' before any SQL runs.
    ''' </summary>
    Friend Sub Save()
        Try
            If ExportCode <> "" Then
                Dim oRs As ADODB.Recordset = New ADODB.Recordset
                Dim sSQL As String = "DELETE FROM ""CRAttachments"" WHERE ""CRExportCode"" = (SELECT ""Code"" FROM ""CRExports"" WHERE ""Code"" = ?)"
                oRs.Open(NewCommand(sSQL, ExportCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                For Each sFilePath As String In lAttachments
                    oRs.Open(NewCommand("INSERT INTO ""CRAttachments""(""CRExportCode"", ""FilePath"") VALUES(?, '" & Replace(sFilePath, "'", "''") & "')", ExportCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Next
            Else
                Throw New Exception("Le code de l'export est vide !")
            End If
        Catch ex As Exception
            Throw New Exception("SaveAttachments : " & ex.Message)
        End Try
    End Sub
End Class
''' <summary>
''' Maps one CRFiles row, where an empty Code means the file has not been stored yet.
''' </summary>
Public Class clsFileRPT
    ''' <summary>
    ''' The value is set only in the constructor, and Save does not change it after an insert. Later
    ''' Load, Remove or Execute calls therefore need a new instance built from the code that Save
    ''' returns.
    ''' </summary>
    Public ReadOnly Code As String
    Public Path As String
    Public TaskCode As String

    Private cnADO As Connection
    ''' <summary>
    ''' Passed to every clsExport, this value also decides whether one export's failure stops
    ''' Execute.
    ''' </summary>
    Private ExecMode As Objets.enExecMode

    Public Sub New(ByVal pCode As String, ByRef pCn As Connection, pExecMode As Objets.enExecMode)
        Code = pCode
        cnADO = pCn
        Me.ExecMode = pExecMode
    End Sub

    Private Function NewCommand(ByVal sSQL As String, ByVal ParamArray pValues() As String) As Command
        Dim oCmd As New Command
        oCmd.ActiveConnection = cnADO
        oCmd.CommandText = sSQL
        For Each sValue As String In pValues
            oCmd.Parameters.Append(oCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(sValue)), sValue))
        Next
        Return oCmd
    End Function

    'Retourne le code du fichier ajouté 
    Public Function Save() As Integer
        ' Inserts a row when Code is empty and otherwise renames the existing row. It then returns
        ' the new or current code. When Path is empty nothing is written and the Integer default 0
        ' comes back, and errors are shown in a message box and also yield 0.
        Try
            Dim oRs As Recordset = New Recordset
            Dim sSQL As String = ""
            Dim sSQLGetMaxCode As String = ""
            Dim sSQLValue As String = ""

            If Path <> "" Then
                If Code = "" Then
                    sSQL = "INSERT INTO ""CRFiles""(""TaskCode"", ""Name"") "
                    ' Path goes through Objets.StrClean before being embedded as a quoted literal,
                    ' while the task code is bound.
                    sSQL = sSQL & "VALUES(?, '" & Objets.StrClean(Path, False) & "')"
                    sSQLValue = TaskCode

                    ' The new code is read back as the highest Code among the rows of the same
                    ' TaskCode.
                    sSQLGetMaxCode = "SELECT MAX(""Code"") AS ""MaxCode"" FROM ""CRFiles"" WHERE ""TaskCode"" = ?"
                Else
                    sSQL = "UPDATE ""CRFiles"" SET ""Name"" = '" & Objets.StrClean(Path, False) & "' WHERE ""Code"" = ?"
                    sSQLValue = Code
                End If

                oRs.Open(NewCommand(sSQL, sSQLValue), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If Code = "" Then
                    oRs.Open(NewCommand(sSQLGetMaxCode, TaskCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                    Dim iMaxCode As Integer = oRs.Fields("MaxCode").Value
                    oRs.Close()

                    Return iMaxCode
                Else
                    ' If Code is not numeric, CInt throws, which leads to the message box and a
                    ' return of 0.
                    Return CInt(Code)
                End If

            End If
        Catch ex As Exception
            MsgBox("SaveFileRPT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike Load, failures here, including an empty Code, are shown to the user instead of being
    ''' passed to the caller.
    ''' </summary>
    Public Sub Remove()
        Dim oRs As Recordset = New Recordset
        Try
            If Code <> "" Then
                Dim sSQL As String = "DELETE FROM ""CRFiles"" WHERE ""Code"" = ?"
                oRs.Open(NewCommand(sSQL, Code), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Else
                Throw New Exception("Le code du fichier RPT est vide !")
            End If
        Catch ex As Exception
            MsgBox("RemoveFileRPT : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' With an empty Code, nothing happens and Path and TaskCode keep their values. A code with no
    ''' matching row raises an error.
    ''' </summary>
    Public Sub Load()
        Dim oRs As Recordset = New Recordset
        Try
            If Code <> "" Then
                Dim sSQL As String = "SELECT * FROM ""CRFiles"" WHERE ""Code"" = ?"
                oRs.Open(NewCommand(sSQL, Code), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If oRs.EOF Then
                    oRs.Close()
                    Throw New Exception("La fichier RPT n'est pas dans la base de données !")
                End If
                Path = oRs.Fields("Name").Value.ToString
                TaskCode = oRs.Fields("TaskCode").Value.ToString
                oRs.Close()
            End If
        Catch ex As Exception
            Throw New Exception("LoadFileRPT : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs every export of this file in turn. Logging goes through AddLog with the file code and
    ''' path as a prefix.
    ''' </summary>
    Public Sub Execute()
        Dim sInfo As String = "ExecuteFile (" & Code & " - " & Path & ") "
        Dim oRs As Recordset = New Recordset
        Try
            If Code <> "" Then
                AddLog(sInfo, "Exécution des exports", Clg.En_LogDetail.Initialization)

                ' Exports referenced by any Sequences row are excluded, so only exports that are
                ' not tied to a sequence run from here.
                Dim sSQL As String = "SELECT ""Code"" FROM ""CRExports"" WHERE ""CRFileCode"" = ? AND ""Code"" NOT IN " _
                    & "(SELECT DISTINCT ""CRExportCode"" FROM ""Sequences"" WHERE ""CRExportCode"" IS NOT NULL)"
                AddLogForQuery(sInfo, sSQL, "IXVINOR_CrystalParams")
                oRs.Open(NewCommand(sSQL, Code), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                Dim sExportCode As String

                While Not oRs.EOF
                    sExportCode = oRs.Fields("Code").Value.ToString

                    AddLog(sInfo, "Récupération de l'export n°" & sExportCode, Clg.En_LogDetail.Initialization)

                    ' Each export shares this connection and mode. Its Load sits outside the inner
                    ' Try, so a load failure ends the loop through the outer handler.
                    Dim oExport As clsExport = New clsExport(sExportCode, cnADO, ExecMode)
                    oExport.Load()
                    Try
                        AddLog(sInfo, "Exécution de l'export n°" & sExportCode & " (" & oExport.Name & ")", Clg.En_LogDetail.Default)
                        oExport.Execute()
                    Catch ex As Exception
                        AddLog(sInfo, "Erreur lors de l'exécution de l'export n°" & oRs.Fields("Code").Value.ToString & " : " & ex.Message & ex.StackTrace, Clg.En_LogDetail.Error)
                        ' In Automatic mode the error is rethrown, which stops the remaining
                        ' exports. In other modes it is only logged and the loop moves on to the
                        ' next export.
                        If ExecMode = Objets.enExecMode.Automatic Then Throw
                    End Try


                    oRs.MoveNext()
                End While
                oRs.Close()
            Else
                Throw New Exception("Vous ne pouvez pas exécuter ce fichier car il n'est pas enregistré dans la base de données.")
            End If
            ' The COM recordset is released explicitly on both the success and the failure path.
            If System.Runtime.InteropServices.Marshal.IsComObject(oRs) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRs)
            oRs = Nothing
        Catch ex As Exception
            AddLog(sInfo, "Erreur lors de l'exécution du fichier n°" & Code & " : " & ex.Message & ex.StackTrace, Clg.En_LogDetail.Error)
            If System.Runtime.InteropServices.Marshal.IsComObject(oRs) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRs)
            oRs = Nothing
            ' An export that fails in Automatic mode is logged twice, once by the inner handler
            ' and once here, before the wrapped error reaches the caller.
            Throw New Exception("ExecuteFile : " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
End Class
