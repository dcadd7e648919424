' Stand-in for ADO (ActiveX Data Objects, the COM library ADODB): Connection, Recordset, Command and
' their collections, with the members the program calls. Work is handed on to System.Data.Odbc and
' Debian's PostgreSQL ODBC driver; PostgreSQL stands in for the HANA server (and for SQL Server):
'   - "Driver={HDBODBC};ServerNode=host:port;UID=u;PWD=p;CS=SCHEMA": PostgreSQL on host:port, the database
'     named by the setting B1_PGDATABASE (environment, "b1" by default), CS = the current schema;
'   - Provider "sqloledb" with Properties("Data Source" / "Initial Catalog" / "Integrated Security" /
'     "User ID" / "Password"): PostgreSQL on Data Source (host[:port] or host,port), database = Initial Catalog,
'     integrated security = the current OS user without password;
'   - any other string is taken as an ODBC connection string.
' The statement SET SCHEMA "x" sets the PostgreSQL search_path to x.
' A recordset reads all its rows at once (a static client cursor); a statement that returns no rows
' leaves it closed, as ADO does. Field names are looked up case-insensitively.
Imports System.Data.Odbc
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum DataTypeEnum
        adEmpty = 0
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adDate = 7
        adBoolean = 11
        adDecimal = 14
        adBigInt = 20
        adBinary = 128
        adNumeric = 131
        adDBTime = 134
        adDBTimeStamp = 135
        adVarChar = 200
        adLongVarChar = 201
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Enum ParameterDirectionEnum
        adParamUnknown = 0
        adParamInput = 1
        adParamOutput = 2
        adParamInputOutput = 3
        adParamReturnValue = 4
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class Properties
        Private _Items As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal Index As Object) As [Property]
            Get
                Dim sName As String = CStr(Index)
                ' Reading a name that was never set creates an empty property instead of failing;
                ' ADO's Properties collection raises an item-not-found error for an unknown name.
                If Not _Items.ContainsKey(sName) Then _Items(sName) = New [Property] With {.Name = sName}
                Return _Items(sName)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Friend Function GetValue(ByVal pName As String) As String
            If Not _Items.ContainsKey(pName) OrElse _Items(pName).Value Is Nothing Then Return ""
            Return CStr(_Items(pName).Value)
        End Function
    End Class

    Public Class Connection
        Public Property Provider As String = ""
        Public Property ConnectionString As String = ""
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        ''' <summary>
        ''' ConnectionTimeout and CursorLocation are stored but never read in this stub, whereas ADO
        ''' applies them when opening the connection and its recordsets.
        ''' </summary>
        Public Property ConnectionTimeout As Integer = 15
        Public ReadOnly Property Properties As New Properties

        Friend Odbc As OdbcConnection

        Public ReadOnly Property State As ObjectStateEnum
            Get
                If Odbc IsNot Nothing AndAlso Odbc.State = ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If State = ObjectStateEnum.adStateOpen Then Throw New Exception("L'opération n'est pas autorisée si l'objet est ouvert.")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Dim sSchema As String = Nothing
            Dim sOdbc As String = ToOdbc(sSchema)
            If UserID <> "" Then sOdbc &= ";Uid=" & UserID & ";Pwd=" & Password
            Utf8Locale()
            Odbc = New OdbcConnection(sOdbc)
            Odbc.Open()
            If Not String.IsNullOrEmpty(sSchema) Then Run("SET SCHEMA """ & sSchema.Replace("""", """""") & """", Nothing)
        End Sub

        ' Debian's ODBC driver converts text through the C library's locale. When the locale that LANG names
        ' is not installed (fr_FR.UTF-8 here), that is plain ASCII and accented letters come back as "?":
        ' the character handling then falls back to C.UTF-8.
        <DllImport("libc")> Private Shared Function setlocale(ByVal pCategory As Integer, ByVal pLocale As String) As IntPtr
        End Function

        Private Shared Sub Utf8Locale()
            If Environment.OSVersion.Platform <> PlatformID.Unix Then Exit Sub
            Dim sLocale As String = Marshal.PtrToStringAnsi(setlocale(0, Nothing)) ' 0 = LC_CTYPE
            If sLocale = "C" OrElse sLocale = "POSIX" Then setlocale(0, "C.UTF-8")
            ' The driver writes numbers with the C library's decimal mark: keep it a point, as the server does.
            setlocale(1, "C") ' 1 = LC_NUMERIC
        End Sub

        Private Shared Function PgDatabase() As String
            Return If(Environment.GetEnvironmentVariable("B1_PGDATABASE"), "b1")
        End Function

        Private Shared Function PgString(ByVal pHost As String, ByVal pPort As String, ByVal pDatabase As String, ByVal pUser As String, ByVal pPassword As String) As String
            Return "Driver={PostgreSQL Unicode};Server=" & pHost & ";Port=" & If(pPort = "", "5432", pPort) & ";Database=" & pDatabase &
                ";Uid=" & pUser & ";Pwd=" & pPassword
        End Function

        ' The ODBC string for PostgreSQL; pSchema receives the current schema asked for (HANA's CS=).
        Private Function ToOdbc(ByRef pSchema As String) As String
            If Provider.Trim.ToLower.StartsWith("sqloledb") Then
                Dim sSource As String = Properties.GetValue("Data Source")
                Dim s() As String = sSource.Split(":"c, ","c)
                Dim sUser As String = Properties.GetValue("User ID"), sPass As String = Properties.GetValue("Password")
                If Properties.GetValue("Integrated Security").ToUpper = "SSPI" Then
                    sUser = Environment.UserName
                    sPass = ""
                End If
                Dim sDb As String = Properties.GetValue("Initial Catalog")
                Return PgString(s(0).Trim, If(s.Length > 1, s(1).Trim, ""), If(sDb = "", PgDatabase(), sDb), sUser, sPass)
            End If
            Dim kv As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each sPart As String In ConnectionString.Split(";"c)
                Dim i As Integer = sPart.IndexOf("="c)
                If i > 0 Then kv(sPart.Substring(0, i).Trim) = sPart.Substring(i + 1).Trim
            Next
            If kv.ContainsKey("Driver") AndAlso kv("Driver").Trim("{"c, "}"c).ToUpper = "HDBODBC" Then
                Dim sNode As String = If(kv.ContainsKey("ServerNode"), kv("ServerNode"), "localhost")
                If sNode.Contains("@") Then sNode = sNode.Substring(sNode.IndexOf("@"c) + 1)
                Dim s() As String = sNode.Split(":"c)
                If kv.ContainsKey("CS") Then pSchema = kv("CS").Trim(""""c)
                Return PgString(s(0), If(s.Length > 1, s(1), ""), PgDatabase(), If(kv.ContainsKey("UID"), kv("UID"), ""), If(kv.ContainsKey("PWD"), kv("PWD"), ""))
            End If
            Return ConnectionString
        End Function

        ''' <summary>
        ''' RecordsAffected and Options are ignored here, so the caller's RecordsAffected keeps its
        ''' value; ADO sets it to the number of rows the statement touched.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim rs As New Recordset
            rs.Open(CommandText, Me)
            Return rs
        End Function

        Public Sub Close()
            If State <> ObjectStateEnum.adStateOpen Then Throw New Exception("L'opération n'est pas autorisée si l'objet est fermé.")
            Odbc.Close()
            Odbc = Nothing
        End Sub

        ' Runs one statement; returns its rows, or Nothing when it returns none.
        Friend Function Run(ByVal pSql As String, ByVal pParameters As Parameters) As System.Data.DataTable
            If State <> ObjectStateEnum.adStateOpen Then Throw New Exception("L'opération n'est pas autorisée si l'objet est fermé.")
            Dim m As Match = Regex.Match(pSql, "^\s*SET\s+SCHEMA\s+(.+?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                ' As on HANA, a schema that doesn't exist is refused.
                Dim sName As String = m.Groups(1).Value.Trim(""""c).Replace("""""", """")
                Dim oParams As New Parameters
                oParams.Append(New Parameter With {.Value = sName})
                If Run("SELECT 1 FROM pg_namespace WHERE nspname = ?", oParams).Rows.Count = 0 Then Throw New Exception("invalid schema name: " & sName)
                pSql = "SET search_path TO " & m.Groups(1).Value & ", public"
            End If
            ' One statement at a time on a connection (the scheduler may run tasks on threads).
            SyncLock Me
                Return RunLocked(pSql, pParameters)
            End SyncLock
        End Function

        Private Function RunLocked(ByVal pSql As String, ByVal pParameters As Parameters) As System.Data.DataTable
            Using cmd As New OdbcCommand(pSql, Odbc)
                ' Statements never time out in this stub; in ADO a command times out after its
                ' CommandTimeout, 30 seconds by default.
                cmd.CommandTimeout = 0
                If pParameters IsNot Nothing Then
                    For i As Integer = 0 To pParameters.Count - 1
                        cmd.Parameters.Add(pParameters(i).ToOdbc(i))
                    Next
                End If
                Using r As OdbcDataReader = cmd.ExecuteReader
                    If r.FieldCount = 0 Then Return Nothing
                    Dim dt As New System.Data.DataTable
                    For i As Integer = 0 To r.FieldCount - 1
                        Dim t As Type = r.GetFieldType(i)
                        If t Is GetType(TimeSpan) Then t = GetType(Date)
                        Dim sName As String = r.GetName(i), sUnique As String = sName
                        While dt.Columns.Contains(sUnique) AndAlso dt.Columns(sUnique).ColumnName = sUnique
                            sUnique &= "_"
                        End While
                        dt.Columns.Add(sUnique, t).Caption = sName
                    Next
                    Dim v(r.FieldCount - 1) As Object
                    While r.Read
                        For i As Integer = 0 To r.FieldCount - 1
                            v(i) = r.GetValue(i)
                            ' ADO gives a time column as a Date on 30/12/1899.
                            If TypeOf v(i) Is TimeSpan Then v(i) = New Date(1899, 12, 30).Add(CType(v(i), TimeSpan))
                        Next
                        dt.Rows.Add(v)
                    End While
                    Return dt
                End Using
            End Using
        End Function
    End Class

    Public Class Field
        Friend _Rs As Recordset
        Friend _Index As Integer

        Public ReadOnly Property Name As String
            Get
                Return _Rs._Table.Columns(_Index).Caption
            End Get
        End Property

        ''' <summary>
        ''' Value is read-only in this stub; in ADO it can be assigned on an updatable recordset.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                If _Rs.EOF Then Throw New Exception("BOF ou EOF est égal à True, ou l'enregistrement actuel a été supprimé.")
                Return _Rs._Table.Rows(_Rs._Position)(_Index)
            End Get
        End Property

        Public ReadOnly Property Type As DataTypeEnum
            Get
                Select Case System.Type.GetTypeCode(_Rs._Table.Columns(_Index).DataType)
                    Case TypeCode.Int16 : Return DataTypeEnum.adSmallInt
                    Case TypeCode.Int32 : Return DataTypeEnum.adInteger
                    Case TypeCode.Int64 : Return DataTypeEnum.adBigInt
                    Case TypeCode.Single : Return DataTypeEnum.adSingle
                    Case TypeCode.Double : Return DataTypeEnum.adDouble
                    Case TypeCode.Decimal : Return DataTypeEnum.adNumeric
                    Case TypeCode.Boolean : Return DataTypeEnum.adBoolean
                    Case TypeCode.DateTime : Return DataTypeEnum.adDBTimeStamp
                    Case TypeCode.String : Return DataTypeEnum.adVarWChar
                    Case Else : Return DataTypeEnum.adBinary
                End Select
            End Get
        End Property
    End Class

    Public Class Fields
        Implements IEnumerable

        Friend _Rs As Recordset

        Public ReadOnly Property Count As Integer
            Get
                Return _Rs._Table.Columns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Dim i As Integer = -1
                If TypeOf Index Is String Then
                    For j As Integer = 0 To Count - 1
                        If String.Equals(_Rs._Table.Columns(j).Caption, CStr(Index), StringComparison.OrdinalIgnoreCase) Then
                            i = j
                            Exit For
                        End If
                    Next
                Else
                    i = CInt(Index)
                End If
                If i < 0 OrElse i >= Count Then Throw New Exception("Impossible de trouver l'élément dans la collection correspondant au nom ou à l'ordinal demandé.")
                Return New Field With {._Rs = _Rs, ._Index = i}
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim l As New List(Of Field)
            For i As Integer = 0 To Count - 1
                l.Add(Item(i))
            Next
            Return l.GetEnumerator
        End Function
    End Class

    Public Class Recordset
        Friend _Table As System.Data.DataTable
        Friend _Position As Integer

        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(_Table Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Private Sub CheckOpen()
            If _Table Is Nothing Then Throw New Exception("L'opération n'est pas autorisée si l'objet est fermé.")
        End Sub

        ' Source: SQL text or a Command (whose ActiveConnection is then used); ActiveConnection: a
        ' Connection or a connection string.
        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
            If _Table IsNot Nothing Then Throw New Exception("L'opération n'est pas autorisée si l'objet est ouvert.")
            Dim cn As Connection = Nothing
            Dim sSql As String
            Dim oParams As Parameters = Nothing
            If TypeOf Source Is Command Then
                Dim c As Command = Source
                sSql = c.CommandText
                oParams = c.Parameters
                cn = c.ActiveConnection
            Else
                sSql = CStr(Source)
            End If
            If TypeOf ActiveConnection Is Connection Then
                cn = ActiveConnection
            ElseIf TypeOf ActiveConnection Is String Then
                cn = New Connection
                cn.Open(ActiveConnection)
            End If
            If cn Is Nothing Then Throw New Exception("La connexion ne peut pas être utilisée pour effectuer cette opération. Elle est soit fermée, soit non valide dans ce contexte.")
            ' CursorType and LockType are only stored: rows are always read at once and the
            ' recordset cannot be updated, whatever is asked, unlike ADO.
            If CursorType <> CursorTypeEnum.adOpenUnspecified Then Me.CursorType = CursorType
            If LockType <> LockTypeEnum.adLockUnspecified Then Me.LockType = LockType
            _Table = cn.Run(sSql, oParams)
            _Position = 0
        End Sub

        Public Sub Close()
            CheckOpen()
            _Table = Nothing
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                CheckOpen()
                Return _Position >= _Table.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Always the number of rows read; ADO returns -1 for a forward-only cursor, this class's
        ''' default CursorType.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                Return _Table.Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New Exception("BOF ou EOF est égal à True, ou l'enregistrement actuel a été supprimé.")
            _Position += 1
        End Sub

        Public Sub MoveFirst()
            CheckOpen()
            _Position = 0
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                CheckOpen()
                Return New Fields With {._Rs = Me}
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property
    End Class

    ' The coclass name of the interop assembly: the same object.
    Public Class RecordsetClass
        Inherits Recordset
    End Class

    Public Class Parameter
        Public Property Name As String = ""
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput
        Public Property Size As Integer
        Public Property Value As Object

        ''' <summary>
        ''' Size and Direction are ignored: every parameter goes to the driver as input, with only
        ''' the type set below, whereas ADO uses both, among others to return output parameters.
        ''' </summary>
        Friend Function ToOdbc(ByVal pIndex As Integer) As OdbcParameter
            Dim p As New OdbcParameter("p" & pIndex, If(Value Is Nothing, DBNull.Value, Value))
            Select Case Type
                Case DataTypeEnum.adSmallInt : p.OdbcType = OdbcType.SmallInt
                Case DataTypeEnum.adInteger : p.OdbcType = OdbcType.Int
                Case DataTypeEnum.adBigInt : p.OdbcType = OdbcType.BigInt
                Case DataTypeEnum.adSingle : p.OdbcType = OdbcType.Real
                Case DataTypeEnum.adDouble : p.OdbcType = OdbcType.Double
                Case DataTypeEnum.adDecimal, DataTypeEnum.adNumeric : p.OdbcType = OdbcType.Decimal
                Case DataTypeEnum.adBoolean : p.OdbcType = OdbcType.Bit
                Case DataTypeEnum.adDate, DataTypeEnum.adDBTimeStamp : p.OdbcType = OdbcType.DateTime
                Case DataTypeEnum.adDBTime : p.OdbcType = OdbcType.Time
                Case DataTypeEnum.adLongVarChar, DataTypeEnum.adLongVarWChar : p.OdbcType = OdbcType.NText
                Case Else : p.OdbcType = OdbcType.NVarChar
            End Select
            Return p
        End Function
    End Class

    Public Class Parameters
        Private _Items As New List(Of Parameter)

        Public Sub Append(ByVal Object1 As Object)
            _Items.Add(Object1)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Parameter
            Get
                ' A name matching no parameter throws .NET's InvalidOperationException from First,
                ' where ADO raises its item-not-found error.
                If TypeOf Index Is String Then Return _Items.First(Function(p) String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _Items(CInt(Index))
            End Get
        End Property
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = If(Name, ""), .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>
        ''' The Parameters argument and RecordsAffected are ignored, so values always come from the
        ''' Parameters collection; ADO takes an array passed here as the parameter values and sets
        ''' RecordsAffected.
        ''' </summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim rs As New Recordset
            rs.Open(Me)
            Return rs
        End Function
    End Class

End Namespace
