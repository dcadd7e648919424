' Stand-in for the report runtime wrappers IXVINOR_CrystalLib_13 / _12 / _10 (the report renderer).
' A real report file can't be read here: a stand-in report is plain text, one line a parameter
'   PARAM Name;String|Numeric|Date;0|1 (1 = optional)
' and one SELECT (the other lines) with {?Name} placeholders. Rows come through ODBC from the
' PostgreSQL server that stands in for the database server of the logon given.
' Which runtime versions count as installed: the setting CRYSTAL_RUNTIMES (environment, "13" by default).
Imports System.Data.Odbc
Imports System.IO
Imports GarreVik

Namespace IXVINOR_CrystalLib_13
    Public Class CrystalLibTools
        Public Shared Function init(ByVal pAppName As String) As ICrystalDefinition
            Return IXVINOR_CrystalLib.StandInRuntime.Create("13")
        End Function
    End Class
End Namespace

Namespace IXVINOR_CrystalLib_12
    Public Class CrystalLibTools
        Public Shared Function init(ByVal pAppName As String) As ICrystalDefinition
            Return IXVINOR_CrystalLib.StandInRuntime.Create("12")
        End Function
    End Class
End Namespace

Namespace IXVINOR_CrystalLib_10
    Public Class CrystalLibTools
        Public Shared Function init(ByVal pAppName As String) As ICrystalDefinition
            Return IXVINOR_CrystalLib.StandInRuntime.Create("10")
        End Function
    End Class
End Namespace

Namespace IXVINOR_CrystalLib

    Public Class StandInRuntime
        Implements ICrystalDefinition

        Private _Version As String

        Public Shared Function Create(ByVal pVersion As String) As ICrystalDefinition
            Dim sInstalled As String = Environment.GetEnvironmentVariable("CRYSTAL_RUNTIMES")
            If sInstalled Is Nothing Then sInstalled = "13"
            If Array.IndexOf(sInstalled.Replace(" ", "").Split(","c), pVersion) < 0 Then Return Nothing
            Return New StandInRuntime With {._Version = pVersion}
        End Function

        Public Property SilentMode As Boolean Implements ICrystalDefinition.SilentMode

        Public Function RuntimeCrystalReportVersion() As String Implements ICrystalDefinition.RuntimeCrystalReportVersion
            Return _Version & ".0 (stand-in)"
        End Function

        Public Function loadreport(ByVal pfileName As String) As ICrystalDefinition.ICrystalReport Implements ICrystalDefinition.loadreport
            Dim r As New StandInReport
            r.load(pfileName)
            Return r
        End Function
    End Class

    Public Class StandInReport
        Implements ICrystalDefinition.ICrystalReport

        Private _Params As New Collection
        Private _Types As New Dictionary(Of String, ICrystalDefinition.ICrystalReport.en_ParamType)(StringComparer.OrdinalIgnoreCase)
        Private _Optional As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Private _Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private _Sql As String = ""
        Private _CnxString As String = ""
        Private _Schema As String = Nothing

        Public Sub load(ByVal pfileName As String) Implements ICrystalDefinition.ICrystalReport.load
            Dim sb As New System.Text.StringBuilder
            For Each sLine As String In File.ReadAllLines(pfileName)
                If sLine.StartsWith("PARAM ") Then
                    Dim p() As String = sLine.Substring(6).Split(";"c)
                    Dim sName As String = p(0).Trim
                    _Params.Add(sName)
                    _Types(sName) = [Enum].Parse(GetType(ICrystalDefinition.ICrystalReport.en_ParamType), "en_" & p(1).Trim, True)
                    _Optional(sName) = p.Length > 2 AndAlso p(2).Trim = "1"
                ElseIf sLine.Trim <> "" Then
                    sb.AppendLine(sLine)
                End If
            Next
            _Sql = sb.ToString.Trim
        End Sub

        Public ReadOnly Property Params As Collection Implements ICrystalDefinition.ICrystalReport.Params
            Get
                Return _Params
            End Get
        End Property

        Default Public ReadOnly Property ParamType(ByVal ParamName As String) As ICrystalDefinition.ICrystalReport.en_ParamType Implements ICrystalDefinition.ICrystalReport.ParamType
            Get
                Return _Types(ParamName)
            End Get
        End Property

        Public ReadOnly Property IsOptionalParam(ByVal ParamName As String) As Boolean Implements ICrystalDefinition.ICrystalReport.IsOptionalParam
            Get
                Return _Optional(ParamName)
            End Get
        End Property

        Public WriteOnly Property ParamValue(ByVal ParamName As String) As Object Implements ICrystalDefinition.ICrystalReport.ParamValue
            Set(value As Object)
                If Not _Types.ContainsKey(ParamName) Then Throw New Exception("Paramètre inconnu : " & ParamName)
                _Values(ParamName) = value
            End Set
        End Property

        Public Property ReplaceConType As ICrystalDefinition.ICrystalReport.en_ReplaceConType Implements ICrystalDefinition.ICrystalReport.ReplaceConType

        Public Sub setTrustedLogon(ByVal Server As String, ByVal Db As String, Optional ByVal IntegratedSecurity As Boolean = True) Implements ICrystalDefinition.ICrystalReport.setTrustedLogon
            setLogon(Server, Db, Environment.UserName, "")
        End Sub

        Public Sub setLogon(ByVal Server As String, ByVal Db As String, ByVal Login As String, ByVal pass As String, Optional ByVal pMode As ICrystalDefinition.ICrystalReport.en_ModeCnx = ICrystalDefinition.ICrystalReport.en_ModeCnx.MSSQL) Implements ICrystalDefinition.ICrystalReport.setLogon
            ' Server "host:port" (or a host alone); the database name stands for the schema.
            If String.IsNullOrEmpty(Server) Then Exit Sub
            Dim s() As String = Server.Split(":"c)
            _CnxString = "Driver={PostgreSQL Unicode};Server=" & s(0) & ";Port=" & If(s.Length > 1, s(1), "5432") &
                ";Database=" & If(Environment.GetEnvironmentVariable("B1_PGDATABASE"), "b1") & ";Uid=" & Login & ";Pwd=" & pass & ";"
            _Schema = Db
        End Sub

        ' The ODBC driver writes numbers with the C library's decimal mark: keep it a point, as the server does.
        <Runtime.InteropServices.DllImport("libc")> Private Shared Function setlocale(ByVal pCategory As Integer, ByVal pLocale As String) As IntPtr
        End Function

        Private Function GetRows() As DataTable
            If _CnxString = "" Then Throw New Exception("Aucune connexion définie pour le rapport")
            If Environment.OSVersion.Platform = PlatformID.Unix Then setlocale(1, "C") ' 1 = LC_NUMERIC
            Using cn As New OdbcConnection(_CnxString)
                cn.Open()
                If Not String.IsNullOrEmpty(_Schema) Then
                    Using c As New OdbcCommand("SET search_path TO """ & _Schema.Replace("""", """""") & """, public", cn)
                        c.ExecuteNonQuery()
                    End Using
                End If
                Dim cmd As New OdbcCommand With {.Connection = cn}
                Dim sql As String = _Sql
                Dim i As Integer = sql.IndexOf("{?")
                While i >= 0
                    Dim j As Integer = sql.IndexOf("}", i)
                    Dim sName As String = sql.Substring(i + 2, j - i - 2)
                    Dim v As Object = Nothing
                    If Not _Values.TryGetValue(sName, v) Then
                        If Not _Optional(sName) Then Throw New Exception("Valeur manquante pour le paramètre " & sName)
                    End If
                    cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, If(v, DBNull.Value))
                    sql = sql.Substring(0, i) & "?" & sql.Substring(j + 1)
                    i = sql.IndexOf("{?")
                End While
                cmd.CommandText = sql
                Dim dt As New DataTable
                Using da As New OdbcDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

        Private Shared Function RowsAsText(ByVal dt As DataTable) As String
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(String.Join(";", dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each r As DataRow In dt.Rows
                sb.AppendLine(String.Join(";", r.ItemArray.Select(Function(o) Convert.ToString(o))))
            Next
            Return sb.ToString
        End Function

        Public Function getRowsCount() As Integer Implements ICrystalDefinition.ICrystalReport.getRowsCount
            Return GetRows.Rows.Count
        End Function

        Public Sub ExportToFile(ByVal pExportFileName As String) Implements ICrystalDefinition.ICrystalReport.ExportToFile
            File.WriteAllText(pExportFileName, RowsAsText(GetRows))
        End Sub

        Public Function PrintTo(ByVal pPrinterName As String, Optional ByVal pWithconfirmation As Boolean = False, Optional ByVal pNbCopy As Integer = 1) As Boolean Implements ICrystalDefinition.ICrystalReport.PrintTo
            ' The spool folder of the printer stands in for the printer: one file a copy.
            Dim sDir As String = Path.Combine(If(Environment.GetEnvironmentVariable("PRINTER_SPOOL"), Path.Combine(Path.GetTempPath, "spool")), pPrinterName.Trim("\"c).Replace("\", "_"))
            Directory.CreateDirectory(sDir)
            Dim sText As String = RowsAsText(GetRows)
            For i As Integer = 1 To Math.Max(1, pNbCopy)
                File.WriteAllText(Path.Combine(sDir, Guid.NewGuid.ToString & ".txt"), sText)
            Next
            Return True
        End Function

        Public Sub Preview() Implements ICrystalDefinition.ICrystalReport.Preview
            ' As the report viewer does, a required parameter with no value is asked for.
            For Each sName As String In _Params
                If Not _Values.ContainsKey(sName) AndAlso Not _Optional(sName) Then _Values(sName) = InputBox(sName, "Paramètre du rapport")
            Next
            Dim f As New Form With {.Text = "Aperçu", .Width = 640, .Height = 400}
            f.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .DataSource = GetRows(), .ReadOnly = True, .AllowUserToAddRows = False})
            f.ShowDialog()
        End Sub

        Public Sub Dispose() Implements ICrystalDefinition.ICrystalReport.Dispose
            _Values.Clear()
        End Sub
    End Class
End Namespace
