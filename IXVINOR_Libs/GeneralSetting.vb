Imports System.IO
Imports IXVINOR_ClassLib

Namespace IXVINOR_GeneralServiceSettings

    ''' <summary>
    ''' One SAP Business One company connection of the settings.
    ''' </summary>
    Public Class clsDBSetting
        ''' <summary>
        ''' DBItem(String) looks a setting up by this name, and ShowParamsWindows drops grid rows
        ''' whose name is empty.
        ''' </summary>
        Public name As String = ""
        Public P_SERVEUR As String = ""
        ''' <summary>
        ''' HANA unless set otherwise; the grid of ShowParamsWindows also falls back to dst_HANADB
        ''' when its type cell is left empty.
        ''' </summary>
        Public P_SERVEUR_TYPE As SAPbobsCOM.BoDataServerTypes = SAPbobsCOM.BoDataServerTypes.dst_HANADB
        Public P_SERVEUR_DB As String = ""
        Public P_DB_LOGIN As String = ""
        ''' <summary>
        ''' Kept in clear in memory; only ToXML's text holds it passed through Objets.StrCrypt.
        ''' </summary>
        Public P_DB_PASSWORD As String = ""
        Public P_B1_USER As String = ""
        Public P_B1_PASSWORD As String = ""

        ''' <summary>A DI API company set from this connection, not connected yet.</summary>
        Public Function GetDICompany() As SAPbobsCOM.Company
            ' Copies every field to a new DI API company; no connection is opened here.
            Dim oComp As New SAPbobsCOM.Company
            oComp.Server = P_SERVEUR
            oComp.DbServerType = P_SERVEUR_TYPE
            oComp.CompanyDB = P_SERVEUR_DB
            oComp.DbUserName = P_DB_LOGIN
            oComp.DbPassword = P_DB_PASSWORD
            oComp.UserName = P_B1_USER
            oComp.Password = P_B1_PASSWORD
            ' Database login with P_DB_LOGIN and P_DB_PASSWORD rather than Windows authentication.
            oComp.UseTrusted = False
            Return oComp
        End Function
    End Class

    ''' <summary>
    ''' General settings of the programs: the SAP company connections and the log. Kept as XML
    ''' (ToXML / FromXML), passwords encrypted with the shared Key.
    ''' </summary>
    Public Class clsGeneralSetting

        ''' <summary>
        ''' Shared by every instance. ToXML encrypts the two passwords of each connection with it
        ''' and FromXML decrypts them with it, so it must hold the same value for both calls.
        ''' </summary>
        Public Shared Key As String = ""

        ''' <summary>
        ''' Readable only through DBCount and DBItem; FromXML and ShowParamsWindows fill the list of
        ''' the new object they return.
        ''' </summary>
        Private ReadOnly _DBs As New List(Of clsDBSetting)

        Public LogLevel As Logger.En_LogDetail = Logger.En_LogDetail.Info
        Public LogFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "IXVINOR", "Logs")

        Public ReadOnly Property DBCount As Integer
            Get
                Return _DBs.Count
            End Get
        End Property

        Public ReadOnly Property DBItem(ByVal pIndex As Integer) As clsDBSetting
            Get
                ' Index from 0 to DBCount - 1; any other index raises the list's
                ' ArgumentOutOfRangeException.
                Return _DBs(pIndex)
            End Get
        End Property

        Public ReadOnly Property DBItem(ByVal pName As String) As clsDBSetting
            Get
                ' Exact name match. With two connections of the same name the first in the list
                ' wins, and an unknown name raises an exception rather than returning Nothing.
                Dim oDB As clsDBSetting = _DBs.Find(Function(d) d.name = pName)
                If oDB Is Nothing Then Throw New Exception("La connexion '" & pName & "' n'existe pas dans les paramètres.")
                Return oDB
            End Get
        End Property

#Region "XML"
        Public Function ToXML() As String
            ' LogLevel is written by its name from LevelName, so an alias such as Erreur is saved
            ' as Error, which FromXML parses back to the same value.
            Dim x As New XElement("GeneralSettings", New XAttribute("LogLevel", Logger.LevelName(LogLevel)), New XAttribute("LogFolder", LogFolder))
            For Each oDB As clsDBSetting In _DBs
                ' ServerType is stored as the enum member's name for FromXML's Enum.Parse. The two
                ' passwords go through Objets.StrCrypt with Key; every other field is written as
                ' given.
                x.Add(New XElement("DB", New XAttribute("name", oDB.name), New XAttribute("Server", oDB.P_SERVEUR),
                                   New XAttribute("ServerType", oDB.P_SERVEUR_TYPE.ToString), New XAttribute("CompanyDB", oDB.P_SERVEUR_DB),
                                   New XAttribute("DBLogin", oDB.P_DB_LOGIN), New XAttribute("DBPassword", Objets.StrCrypt(oDB.P_DB_PASSWORD, Key)),
                                   New XAttribute("B1User", oDB.P_B1_USER), New XAttribute("B1Password", Objets.StrCrypt(oDB.P_B1_PASSWORD, Key))))
            Next
            Return x.ToString
        End Function

        ''' <summary>Settings read back from ToXML's text; "" gives empty settings.</summary>
        Public Shared Function FromXML(ByVal pXML As String) As clsGeneralSetting
            Try
                Dim gs As New clsGeneralSetting
                ' Nothing, empty or blank text gives the defaults: level Info, the IXVINOR\Logs
                ' folder under the local application data, and no connection.
                If pXML Is Nothing OrElse pXML.Trim = "" Then Return gs
                Dim x As XElement = XElement.Parse(pXML)
                ' A root attribute that is absent keeps its default.
                If x.Attribute("LogLevel") IsNot Nothing Then gs.LogLevel = [Enum].Parse(GetType(Logger.En_LogDetail), x.Attribute("LogLevel").Value)
                If x.Attribute("LogFolder") IsNot Nothing Then gs.LogFolder = x.Attribute("LogFolder").Value
                For Each xDB As XElement In x.Elements("DB")
                    ' A missing ServerType attribute reaches Enum.Parse as Nothing and throws;
                    ' that error, like any other here, comes back wrapped with this method's name.
                    ' A missing name, Server, CompanyDB, DBLogin or B1User attribute leaves that
                    ' field Nothing rather than "".
                    gs._DBs.Add(New clsDBSetting With {
                        .name = xDB.@name, .P_SERVEUR = xDB.@Server,
                        .P_SERVEUR_TYPE = [Enum].Parse(GetType(SAPbobsCOM.BoDataServerTypes), xDB.@ServerType),
                        .P_SERVEUR_DB = xDB.@CompanyDB, .P_DB_LOGIN = xDB.@DBLogin,
                        .P_DB_PASSWORD = Objets.StrDecrypt(xDB.@DBPassword, Key),
                        .P_B1_USER = xDB.@B1User, .P_B1_PASSWORD = Objets.StrDecrypt(xDB.@B1Password, Key)})
                Next
                Return gs
            Catch ex As Exception
                Throw New Exception("clsGeneralSetting.FromXML : " & ex.Message)
            End Try
        End Function
#End Region

#Region "Fenêtre de paramétrage"
        ''' <summary>
        ''' Window listing the connections (pShowConnections) and the log settings (pShowLog), editable
        ''' unless pReadOnly. Returns the edited settings after OK, these settings otherwise.
        ''' </summary>
        Public Function ShowParamsWindows(ByVal pReadOnly As Boolean, ByVal pShowLog As Boolean, ByVal pShowConnections As Boolean) As clsGeneralSetting
            Using frm As New Form, dgv As New DataGridView, pLog As New FlowLayoutPanel, cbLevel As New ComboBox, tbFolder As New TextBox,
                  pButtons As New FlowLayoutPanel, bOK As New Button, bCancel As New Button
                frm.Text = "Paramétrage des connexions"
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.Size = New Size(900, 400)

                ' Column order matters. Index 2 is the type combo, 5 and 7 are the two password
                ' columns masked below, and the OK branch reads the cells back by these same
                ' indexes.
                Dim sCols() As String = {"Nom", "Serveur", "Type de serveur", "Base (société)", "Utilisateur base", "Mot de passe base", "Utilisateur B1", "Mot de passe B1"}
                For i As Integer = 0 To sCols.Length - 1
                    If i = 2 Then
                        Dim c As New DataGridViewComboBoxColumn With {.HeaderText = sCols(i)}
                        ' The combo offers the enum member names, which match the ToString values
                        ' of the rows added below and go straight back through Enum.Parse.
                        c.Items.AddRange([Enum].GetNames(GetType(SAPbobsCOM.BoDataServerTypes)))
                        dgv.Columns.Add(c)
                    Else
                        dgv.Columns.Add("c" & i, sCols(i))
                    End If
                Next
                For Each oDB As clsDBSetting In _DBs
                    dgv.Rows.Add(oDB.name, oDB.P_SERVEUR, oDB.P_SERVEUR_TYPE.ToString, oDB.P_SERVEUR_DB, oDB.P_DB_LOGIN, oDB.P_DB_PASSWORD, oDB.P_B1_USER, oDB.P_B1_PASSWORD)
                Next
                ' Les mots de passe sont masqués, à l'affichage comme à la saisie.
                AddHandler dgv.CellFormatting, Sub(s, e)
                                                   If (e.ColumnIndex = 5 OrElse e.ColumnIndex = 7) AndAlso e.Value IsNot Nothing Then
                                                       ' Only the display changes, with one star per
                                                       ' character. The length shows, but the cell value
                                                       ' read back on OK keeps the real password.
                                                       e.Value = New String("*"c, e.Value.ToString.Length)
                                                       e.FormattingApplied = True
                                                   End If
                                               End Sub
                AddHandler dgv.EditingControlShowing, Sub(s, e)
                                                          ' The grid reuses one TextBox editing control across
                                                          ' columns, so the flag is set on every edit: on for
                                                          ' columns 5 and 7, back off for the others.
                                                          If TypeOf e.Control Is TextBox Then CType(e.Control, TextBox).UseSystemPasswordChar = (dgv.CurrentCell.ColumnIndex = 5 OrElse dgv.CurrentCell.ColumnIndex = 7)
                                                      End Sub
                dgv.Dock = DockStyle.Fill
                dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' Read-only also blocks adding and deleting rows, and OK is disabled below, so the
                ' window can then only be closed without changes.
                dgv.ReadOnly = pReadOnly
                dgv.AllowUserToAddRows = Not pReadOnly
                dgv.AllowUserToDeleteRows = Not pReadOnly
                dgv.Visible = pShowConnections

                cbLevel.DropDownStyle = ComboBoxStyle.DropDownList
                cbLevel.Items.AddRange(Logger.LevelNames)
                ' The level is selected by its name from LevelNames, so an alias level still finds
                ' its item.
                cbLevel.SelectedItem = Logger.LevelName(LogLevel)
                tbFolder.Text = LogFolder
                tbFolder.Width = 400
                cbLevel.Enabled = Not pReadOnly
                tbFolder.ReadOnly = pReadOnly
                pLog.Controls.AddRange(New Control() {New Label With {.Text = "Niveau de log :", .AutoSize = True}, cbLevel,
                                                      New Label With {.Text = "Dossier des logs :", .AutoSize = True}, tbFolder})
                pLog.Dock = DockStyle.Top
                pLog.AutoSize = True
                pLog.Visible = pShowLog

                bOK.Text = "OK"
                bOK.DialogResult = DialogResult.OK
                bOK.Enabled = Not pReadOnly
                bCancel.Text = "Annuler"
                bCancel.DialogResult = DialogResult.Cancel
                pButtons.FlowDirection = FlowDirection.RightToLeft
                pButtons.Dock = DockStyle.Bottom
                pButtons.AutoSize = True
                pButtons.Controls.AddRange(New Control() {bCancel, bOK})
                ' dgv comes first in the collection, so the top log panel and the bottom button
                ' bar are docked before it, and it fills the space left between them.
                frm.Controls.AddRange(New Control() {dgv, pLog, pButtons})
                frm.AcceptButton = bOK
                frm.CancelButton = bCancel

                ' Cancel, Escape or the close box return this same object untouched; nothing typed
                ' in the dialog is kept.
                If frm.ShowDialog <> DialogResult.OK Then Return Me
                ' Commits the cell still being edited; otherwise its last typed value would not
                ' yet be in Cells(...).Value when read below.
                dgv.EndEdit()
                ' The selected item is a LevelNames entry, and each of those is also an enum
                ' member name, so Enum.Parse maps it back; "Detail", for example, gives 4.
                Dim gs As New clsGeneralSetting With {.LogLevel = [Enum].Parse(GetType(Logger.En_LogDetail), cbLevel.SelectedItem), .LogFolder = tbFolder.Text}
                For Each r As DataGridViewRow In dgv.Rows
                    ' Skips the grid's blank new-entry row and any row without a name, since
                    ' connections are looked up by name.
                    If r.IsNewRow OrElse Objets.GetStr(r.Cells(0).Value) = "" Then Continue For
                    gs._DBs.Add(New clsDBSetting With {
                        .name = Objets.GetStr(r.Cells(0).Value), .P_SERVEUR = Objets.GetStr(r.Cells(1).Value),
                        .P_SERVEUR_TYPE = [Enum].Parse(GetType(SAPbobsCOM.BoDataServerTypes), If(Objets.GetStr(r.Cells(2).Value) = "", "dst_HANADB", r.Cells(2).Value)),
                        .P_SERVEUR_DB = Objets.GetStr(r.Cells(3).Value), .P_DB_LOGIN = Objets.GetStr(r.Cells(4).Value),
                        .P_DB_PASSWORD = Objets.GetStr(r.Cells(5).Value), .P_B1_USER = Objets.GetStr(r.Cells(6).Value),
                        .P_B1_PASSWORD = Objets.GetStr(r.Cells(7).Value)})
                Next
                ' This is a new object and this instance is unchanged, so the caller has to keep
                ' the return value. Key, being shared, applies to both.
                Return gs
            End Using
        End Function
#End Region

#Region "Log"
        Public Function getLogger() As Logger
            ' A new Logger on each call takes the folder and level as they are now; later changes
            ' to these settings don't reach loggers already made.
            Return New Logger(LogFolder, LogLevel)
        End Function

        ''' <summary>
        ''' Writes messages up to a level of detail to the day's file (yyyyMMdd.log) of a folder.
        ''' </summary>
        Public Class Logger

            ''' <summary>
            ''' From the least to the most detailed; names with the same meaning share a value.
            ''' </summary>
            Public Enum En_LogDetail As Integer
                ''' <summary>
                ''' Aliases share a value, so Enum.ToString may return any of a value's names;
                ''' LevelName gives the one kept in LevelNames.
                ''' </summary>
                Critical = 0
                [Error] = 1
                Erreur = 1
                Log = 1
                Info = 2
                [Default] = 2
                NoFunctionnal = 3
                Detail = 4
                Detailled = 4
                Initialization = 4
                Trace = 5
                DetailMaximum = 5
                Exhaustif = 5
            End Enum

            ''' <summary>One name for each level, from the least detailed.</summary>
            Public Shared ReadOnly LevelNames() As String = {"Critical", "Error", "Info", "NoFunctionnal", "Detail", "Trace"}

            Public Shared Function LevelName(ByVal pLevel As En_LogDetail) As String
                ' Indexes LevelNames by the enum value, so Erreur (1) gives "Error" and Exhaustif
                ' (5) gives "Trace"; the array order must follow the values 0 to 5.
                Return LevelNames(pLevel)
            End Function

            ''' <summary>
            ''' Shared rather than per instance, so every Logger in the process writes one at a
            ''' time, including two that share a folder.
            ''' </summary>
            Private Shared ReadOnly _Lock As New Object
            Private ReadOnly _Folder As String
            Private ReadOnly _Level As En_LogDetail

            Public Sub New(ByVal pFolder As String, ByVal pLevel As En_LogDetail)
                _Folder = pFolder
                _Level = pLevel
            End Sub

            Public Sub AddLog(ByVal pMessage As String, ByVal pLevel As En_LogDetail)
                ' Higher means more detailed. At level Info (2) an Error (1) message is written
                ' and a Detail (4) one is dropped.
                If pLevel > _Level Then Return
                Try
                    SyncLock _Lock
                        ' Creates the folder when needed, so a new LogFolder works at the first
                        ' write; nothing happens when the folder already exists.
                        Directory.CreateDirectory(_Folder)
                        ' One file per day, named yyyyMMdd.log from the current day at write time;
                        ' each message is appended as one line with its time and its level name.
                        File.AppendAllText(Path.Combine(_Folder, Now.ToString("yyyyMMdd") & ".log"),
                                           Now.ToString("yyyy-MM-dd HH:mm:ss") & " [" & LevelName(pLevel) & "] " & pMessage & Environment.NewLine)
                    End SyncLock
                Catch ex As Exception
                    ' Un log qui ne peut pas être écrit n'arrête pas le traitement.
                    Trace.WriteLine("Logger.AddLog : " & ex.Message)
                End Try
            End Sub
        End Class
#End Region

    End Class

End Namespace
