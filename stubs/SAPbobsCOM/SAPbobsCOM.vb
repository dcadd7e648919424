' Stand-in for the SAP Business One DI API (the COM library SAPbobsCOM, interop assembly Interop.SAPbobsCOM),
' with the members the program calls. The company database is a schema (CompanyDB) of the PostgreSQL server
' that stands in for the HANA server: Server "host:port", database named by the setting B1_PGDATABASE
' (environment, "b1" by default), DbUserName / DbPassword as the database login, through ODBC
' (Debian's "PostgreSQL Unicode" driver). The B1 user sign-in (UserName / Password) is not rebuilt.
' Business objects keep their data in the company schema's tables, under SAP's names (stubs/company.sql):
' OQCN (query categories), OUQR (user queries), CSHS (formatted searches), OALR / OAIB (internal messages),
' OUSR (users); marketing documents (Documents.vb) as XML in DI_DOCS; user tables, fields and objects and
' the company service (UserObjects.vb) in OUTB, CUFD, OUDO / UDO1 and the user tables. Enum values keep SAP's numbers.
Imports System.Data.Odbc
Imports System.Runtime.InteropServices

Namespace SAPbobsCOM

    Public Enum BoObjectTypes
        oOrders = 17
        oQuotations = 23
        oMessages = 81
        oQueryCategories = 134
        oUserFields = 152
        oUserTables = 153
        oUserQueries = 160
        oUserObjectsMD = 206
        oFormattedSearches = 219
        BoBridge = 279
        BoRecordset = 300
    End Enum

    Public Enum BoDataServerTypes
        dst_MSSQL = 1
        dst_DB_2 = 2
        dst_SYBASE = 3
        dst_MSSQL2005 = 4
        dst_MAXDB = 5
        dst_MSSQL2008 = 6
        dst_MSSQL2012 = 7
        dst_MSSQL2014 = 8
        dst_HANADB = 9
        dst_MSSQL2016 = 10
        dst_MSSQL2017 = 11
        dst_MSSQL2019 = 15
    End Enum

    Public Enum BoFieldTypes
        db_Alpha = 0
        db_Memo = 1
        db_Numeric = 2
        db_Date = 3
        db_Float = 4
    End Enum

    Public Enum BoYesNoEnum
        tNO = 0
        tYES = 1
    End Enum

    Public Enum BoFormattedSearchActionEnum
        bofsaNone = 0
        bofsaValidValues = 1
        bofsaQuery = 2
    End Enum

    Public Enum BoMsgPriorities
        pr_Low = 0
        pr_Normal = 1
        pr_High = 2
    End Enum

    Public Class Company
        Public Property Server As String = ""
        Public Property CompanyDB As String = ""
        Public Property DbServerType As BoDataServerTypes = BoDataServerTypes.dst_HANADB
        Public Property DbUserName As String = ""
        Public Property DbPassword As String = ""
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property UseTrusted As Boolean
        Public Property LicenseServer As String = ""
        ' XML of business objects: as text (True) or in files named by the callers (False).
        Public Property XMLAsString As Boolean
        ''' <summary>
        ''' Documents.GetAsXML always gives the import/export XML form, whatever this property
        ''' holds. In the DI API, this property chooses the form of the exported XML.
        ''' </summary>
        Public Property XmlExportType As BoXmlExportTypes = BoXmlExportTypes.xet_AllNodes

        Private _Odbc As OdbcConnection
        Private _LastErrorCode As Integer
        Private _LastErrorDescription As String = ""
        Friend _NewObjectKey As String = ""

        ' 10.0 (a number, as the DI API gives it).
        Public ReadOnly Property Version As Integer
            Get
                Return 1000200
            End Get
        End Property

        Public ReadOnly Property Connected As Boolean
            Get
                Return _Odbc IsNot Nothing AndAlso _Odbc.State = ConnectionState.Open
            End Get
        End Property

        ' 0 when connected; otherwise the error is given by GetLastErrorCode / GetLastErrorDescription.
        Public Function Connect() As Integer
            Try
                SetError(0, "")
                If Connected Then Return 0
                ' DbServerType, UseTrusted and LicenseServer are read nowhere in Connect. Every
                ' connection is an ODBC PostgreSQL login with DbUserName and DbPassword. The DI
                ' API uses these three properties to choose the database client, a
                ' Windows-authenticated database login and the licence server.
                Dim sNode As String = Server
                If sNode.Contains("@") Then sNode = sNode.Substring(sNode.IndexOf("@"c) + 1)
                Dim s() As String = sNode.Split(":"c)
                Utf8Locale()
                Dim cn As New OdbcConnection("Driver={PostgreSQL Unicode};Server=" & s(0) & ";Port=" & If(s.Length > 1, s(1), "5432") &
                    ";Database=" & If(Environment.GetEnvironmentVariable("B1_PGDATABASE"), "b1") & ";Uid=" & DbUserName & ";Pwd=" & DbPassword)
                cn.Open()
                _Odbc = cn
                If Run("SELECT 1 FROM information_schema.schemata WHERE schema_name = ?", CompanyDB).Rows.Count = 0 Then
                    _Odbc = Nothing
                    cn.Close()
                    Return SetError(-4008, "Société introuvable : " & CompanyDB)
                End If
                Run("SET search_path TO """ & CompanyDB.Replace("""", """""") & """, public")
                Return 0
            Catch ex As Exception
                _Odbc = Nothing
                Return SetError(-1, ex.Message)
            End Try
        End Function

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

        Public Sub Disconnect()
            If Connected Then _Odbc.Close()
            _Odbc = Nothing
        End Sub

        Public Function GetLastErrorCode() As Integer
            Return _LastErrorCode
        End Function

        Public Function GetLastErrorDescription() As String
            Return _LastErrorDescription
        End Function

        Friend Function SetError(ByVal pCode As Integer, ByVal pDescription As String) As Integer
            _LastErrorCode = pCode
            _LastErrorDescription = pDescription
            Return pCode
        End Function

        ' Runs pBody with the last error cleared: its result, or -1 with the message when it throws.
        Friend Function Attempt(ByVal pBody As Func(Of Integer)) As Integer
            Try
                SetError(0, "")
                Return pBody()
            Catch ex As Exception
                Return SetError(-1, ex.Message)
            End Try
        End Function

        Public Function GetBusinessObject(ByVal Object1 As BoObjectTypes) As Object
            If Not Connected Then Throw New Exception("Vous n'êtes pas connecté à une société")
            Select Case Object1
                Case BoObjectTypes.BoRecordset : Return New Recordset With {._Comp = Me}
                Case BoObjectTypes.oQueryCategories : Return New QueryCategories With {._Comp = Me}
                Case BoObjectTypes.oUserQueries : Return New UserQueries With {._Comp = Me}
                Case BoObjectTypes.oFormattedSearches : Return New FormattedSearches With {._Comp = Me}
                Case BoObjectTypes.oMessages : Return New Messages With {._Comp = Me}
                Case BoObjectTypes.oOrders, BoObjectTypes.oQuotations : Return New Documents(Me, Object1)
                Case BoObjectTypes.BoBridge : Return New SBObob
                Case BoObjectTypes.oUserTables : Return New UserTablesMD With {._Comp = Me}
                Case BoObjectTypes.oUserFields : Return New UserFieldsMD With {._Comp = Me}
                Case BoObjectTypes.oUserObjectsMD : Return New UserObjectsMD With {._Comp = Me}
                ' Any other object type throws here. The DI API also returns objects for types
                ' absent from BoObjectTypes, such as business partners or other marketing
                ' documents like invoices.
                Case Else : Throw New Exception("Objet métier non pris en charge : " & Object1.ToString)
            End Select
        End Function

        ' A document, or a user-defined object (AdmInfo Object 206), read from its XML (text or file, as XMLAsString says).
        Public Function GetBusinessObjectFromXML(ByVal FileName As String, ByVal Index As Integer) As Object
            Dim sXml As String = If(XMLAsString, FileName, IO.File.ReadAllText(FileName))
            ' Only a plain text search for this AdmInfo element picks a user-defined object. The
            ' Index argument is ignored, whereas the DI API uses it to choose which object of a
            ' multi-object XML to build.
            If sXml.Contains("<Object>206</Object>") Then
                Dim oUDO As New UserObjectsMD With {._Comp = Me}
                oUDO.LoadXml(sXml)
                Return oUDO
            End If
            ' Any other XML becomes a Documents object, even when its AdmInfo names some other
            ' business object. Load replaces the whole XML, so ObjType then comes from the loaded
            ' AdmInfo and not from oOrders. The DI API instead builds the object type the XML
            ' names.
            Dim oDoc As New Documents(Me, BoObjectTypes.oOrders)
            oDoc.Load(FileName)
            Return oDoc
        End Function

        Public Function GetCompanyService() As CompanyService
            Return New CompanyService With {._Comp = Me}
        End Function

        ' Key of the last object added.
        Public Function GetNewObjectKey() As String
            Return _NewObjectKey
        End Function

        ' Runs one statement with ? markers; its rows (an empty table when it returns none) and, in each
        ' column's Caption, the database type name.
        Friend Function Run(ByVal pSql As String, ParamArray pValues() As Object) As System.Data.DataTable
            If Not Connected Then Throw New Exception("Vous n'êtes pas connecté à une société")
            ' One statement at a time on a company (exports may run on threads).
            SyncLock Me
                Return RunLocked(pSql, pValues)
            End SyncLock
        End Function

        Private Function RunLocked(ByVal pSql As String, ByVal pValues() As Object) As System.Data.DataTable
            Using cmd As New OdbcCommand(pSql, _Odbc)
                cmd.CommandTimeout = 0
                For i As Integer = 0 To pValues.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(pValues(i), DBNull.Value))
                Next
                Dim dt As New System.Data.DataTable
                Using r As OdbcDataReader = cmd.ExecuteReader
                    For i As Integer = 0 To r.FieldCount - 1
                        Dim sName As String = r.GetName(i), sUnique As String = sName
                        While dt.Columns.Contains(sUnique) AndAlso dt.Columns(sUnique).ColumnName = sUnique
                            sUnique &= "_"
                        End While
                        dt.Columns.Add(sUnique, r.GetFieldType(i)).Caption = r.GetDataTypeName(i)
                        dt.Columns(i).ExtendedProperties("Name") = sName
                    Next
                    Dim v(r.FieldCount - 1) As Object
                    While r.Read
                        r.GetValues(v)
                        dt.Rows.Add(v)
                    End While
                End Using
                Return dt
            End Using
        End Function

        Friend Function NextKey(ByVal pTable As String, ByVal pColumn As String) As Integer
            Return CInt(Run("SELECT COALESCE(MAX(""" & pColumn & """), 0) + 1 FROM """ & pTable & """").Rows(0)(0))
        End Function
    End Class

    Public Class Field
        Friend _Rs As Recordset
        Friend _Index As Integer

        Public ReadOnly Property Name As String
            Get
                Return _Rs._Table.Columns(_Index).ExtendedProperties("Name")
            End Get
        End Property

        Public ReadOnly Property Type As BoFieldTypes
            Get
                Dim c As System.Data.DataColumn = _Rs._Table.Columns(_Index)
                Select Case System.Type.GetTypeCode(c.DataType)
                    Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Byte, TypeCode.Boolean : Return BoFieldTypes.db_Numeric
                    Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return BoFieldTypes.db_Float
                    Case TypeCode.DateTime : Return BoFieldTypes.db_Date
                    Case Else
                        If c.DataType Is GetType(TimeSpan) Then Return BoFieldTypes.db_Date
                        If c.Caption.ToLower.Contains("text") OrElse c.Caption.ToLower.Contains("long") Then Return BoFieldTypes.db_Memo
                        Return BoFieldTypes.db_Alpha
                End Select
            End Get
        End Property

        ' As the DI API gives it: never DBNull (an empty text, 0, or 30/12/1899 for a missing value).
        Public ReadOnly Property Value As Object
            Get
                Dim v As Object = If(_Rs.EoF, DBNull.Value, _Rs._Table.Rows(_Rs._Position)(_Index))
                Select Case Type
                    Case BoFieldTypes.db_Numeric
                        If IsDBNull(v) Then Return 0
                        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
                        If TypeOf v Is Int64 Then Return v
                        Return CInt(v)
                    Case BoFieldTypes.db_Float
                        Return If(IsDBNull(v), 0.0, CDbl(v))
                    Case BoFieldTypes.db_Date
                        If IsDBNull(v) Then Return New Date(1899, 12, 30)
                        If TypeOf v Is TimeSpan Then Return New Date(1899, 12, 30).Add(CType(v, TimeSpan))
                        Return v
                    Case Else
                        Return If(IsDBNull(v), "", v.ToString)
                End Select
            End Get
        End Property
    End Class

    Public Class Fields
        Friend _Rs As Recordset

        Public ReadOnly Property Count As Integer
            Get
                Return _Rs._Table.Columns.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Object) As Field
            Dim i As Integer = -1
            If TypeOf Index Is String Then
                For j As Integer = 0 To Count - 1
                    If String.Equals(CStr(_Rs._Table.Columns(j).ExtendedProperties("Name")), CStr(Index), StringComparison.OrdinalIgnoreCase) Then
                        i = j
                        Exit For
                    End If
                Next
            Else
                i = CInt(Index)
            End If
            If i < 0 OrElse i >= Count Then Throw New Exception("Champ introuvable : " & CStr(Index))
            Return New Field With {._Rs = _Rs, ._Index = i}
        End Function
    End Class

    Public Class Recordset
        Friend _Comp As Company
        Friend _Table As New System.Data.DataTable
        Friend _Position As Integer

        Public Sub DoQuery(ByVal QueryStr As String)
            _Table = _Comp.Run(QueryStr)
            _Position = 0
        End Sub

        Public ReadOnly Property EoF As Boolean
            Get
                Return _Position >= _Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property BoF As Boolean
            Get
                Return _Position <= 0
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return _Table.Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            If Not EoF Then _Position += 1
        End Sub

        Public Sub MoveFirst()
            _Position = 0
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields With {._Rs = Me}
            End Get
        End Property
    End Class

    ' A user query category (table OQCN).
    Public Class QueryCategories
        Friend _Comp As Company

        Public Property Code As Integer
        Public Property Name As String = ""

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                Code = _Comp.NextKey("OQCN", "CategoryId")
                _Comp.Run("INSERT INTO ""OQCN"" (""CategoryId"", ""CatName"") VALUES (?, ?)", Code, Name)
                Return 0
            End Function)
        End Function
    End Class

    ' A user query (table OUQR): key InternalKey + QueryCategory.
    Public Class UserQueries
        Friend _Comp As Company

        Public Property InternalKey As Integer
        Public Property QueryCategory As Integer = -1
        Public Property QueryDescription As String = ""
        Public Property Query As String = ""

        Public Function GetByKey(ByVal InternalKey As Integer, ByVal QueryCategory As Integer) As Boolean
            Dim dt As System.Data.DataTable = _Comp.Run("SELECT ""QName"", ""QString"" FROM ""OUQR"" WHERE ""IntrnalKey"" = ? AND ""QCategory"" = ?", InternalKey, QueryCategory)
            If dt.Rows.Count = 0 Then Return False
            Me.InternalKey = InternalKey
            Me.QueryCategory = QueryCategory
            QueryDescription = dt.Rows(0)(0).ToString
            Query = dt.Rows(0)(1).ToString
            Return True
        End Function

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                InternalKey = _Comp.NextKey("OUQR", "IntrnalKey")
                _Comp.Run("INSERT INTO ""OUQR"" (""IntrnalKey"", ""QCategory"", ""QName"", ""QString"") VALUES (?, ?, ?, ?)", InternalKey, QueryCategory, QueryDescription, Query)
                Return 0
            End Function)
        End Function

        Public Function Update() As Integer
            Return _Comp.Attempt(Function()
                _Comp.Run("UPDATE ""OUQR"" SET ""QName"" = ?, ""QString"" = ? WHERE ""IntrnalKey"" = ? AND ""QCategory"" = ?", QueryDescription, Query, InternalKey, QueryCategory)
                Return 0
            End Function)
        End Function
    End Class

    ' A formatted search on a form item / column (table CSHS), key Index.
    Public Class FormattedSearches
        Friend _Comp As Company

        Public Property Index As Integer
        Public Property FormID As String = ""
        Public Property ItemID As String = ""
        Public Property ColumnID As String = "-1"
        Public Property Action As BoFormattedSearchActionEnum = BoFormattedSearchActionEnum.bofsaNone
        Public Property QueryID As Integer
        Public Property Refresh As BoYesNoEnum = BoYesNoEnum.tNO
        Public Property FieldID As String = ""
        Public Property ForceRefresh As BoYesNoEnum = BoYesNoEnum.tNO
        Public Property ByField As BoYesNoEnum = BoYesNoEnum.tNO

        Private Shared Function YN(ByVal p As BoYesNoEnum) As String
            Return If(p = BoYesNoEnum.tYES, "Y", "N")
        End Function

        Public Function GetByKey(ByVal Index As Integer) As Boolean
            Dim dt As System.Data.DataTable = _Comp.Run("SELECT ""FormID"", ""ItemID"", ""ColID"", ""ActionT"", ""QueryId"", ""Refresh"", ""FieldID"", ""FrceRfrsh"", ""ByField"" FROM ""CSHS"" WHERE ""IndexID"" = ?", Index)
            If dt.Rows.Count = 0 Then Return False
            Dim r As System.Data.DataRow = dt.Rows(0)
            Me.Index = Index
            FormID = r(0).ToString : ItemID = r(1).ToString : ColumnID = r(2).ToString
            Action = CInt(r(3)) : QueryID = CInt(r(4))
            Refresh = If(r(5).ToString = "Y", BoYesNoEnum.tYES, BoYesNoEnum.tNO)
            FieldID = r(6).ToString
            ForceRefresh = If(r(7).ToString = "Y", BoYesNoEnum.tYES, BoYesNoEnum.tNO)
            ByField = If(r(8).ToString = "Y", BoYesNoEnum.tYES, BoYesNoEnum.tNO)
            Return True
        End Function

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                Index = _Comp.NextKey("CSHS", "IndexID")
                _Comp.Run("INSERT INTO ""CSHS"" (""IndexID"", ""FormID"", ""ItemID"", ""ColID"", ""ActionT"", ""QueryId"", ""Refresh"", ""FieldID"", ""FrceRfrsh"", ""ByField"") VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                          Index, FormID, ItemID, ColumnID, CInt(Action), QueryID, YN(Refresh), FieldID, YN(ForceRefresh), YN(ByField))
                Return 0
            End Function)
        End Function

        Public Function Update() As Integer
            Return _Comp.Attempt(Function()
                _Comp.Run("UPDATE ""CSHS"" SET ""FormID"" = ?, ""ItemID"" = ?, ""ColID"" = ?, ""ActionT"" = ?, ""QueryId"" = ?, ""Refresh"" = ?, ""FieldID"" = ?, ""FrceRfrsh"" = ?, ""ByField"" = ? WHERE ""IndexID"" = ?",
                          FormID, ItemID, ColumnID, CInt(Action), QueryID, YN(Refresh), FieldID, YN(ForceRefresh), YN(ByField), Index)
                Return 0
            End Function)
        End Function
    End Class

    ' The recipients of a message: one line at first, Add appends one; the properties are those of the
    ' current line (SetCurrentLine).
    Public Class Recipients
        Friend _Lines As New List(Of String()) From {New String() {"", "", "N"}}
        Private _Current As Integer

        Public ReadOnly Property Count As Integer
            Get
                Return _Lines.Count
            End Get
        End Property

        Public Sub Add()
            _Lines.Add(New String() {"", "", "N"})
            _Current = _Lines.Count - 1
        End Sub

        Public Sub SetCurrentLine(ByVal LineNum As Integer)
            If LineNum < 0 OrElse LineNum >= _Lines.Count Then Throw New Exception("Numéro de ligne hors limites : " & LineNum)
            _Current = LineNum
        End Sub

        Public Property UserCode As String
            Get
                Return _Lines(_Current)(0)
            End Get
            Set(value As String)
                _Lines(_Current)(0) = value
            End Set
        End Property

        Public Property NameTo As String
            Get
                Return _Lines(_Current)(1)
            End Get
            Set(value As String)
                _Lines(_Current)(1) = value
            End Set
        End Property

        Public Property SendInternal As BoYesNoEnum
            Get
                Return If(_Lines(_Current)(2) = "Y", BoYesNoEnum.tYES, BoYesNoEnum.tNO)
            End Get
            Set(value As BoYesNoEnum)
                _Lines(_Current)(2) = If(value = BoYesNoEnum.tYES, "Y", "N")
            End Set
        End Property
    End Class

    ' A B1 internal message: kept in OALR (the message) and OAIB (one inbox row a recipient user).
    Public Class Messages
        Friend _Comp As Company

        Public Property Subject As String = ""
        Public Property MessageText As String = ""
        Public Property Priority As BoMsgPriorities = BoMsgPriorities.pr_Normal
        Public ReadOnly Property Recipients As New Recipients

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                Dim lUsers As New List(Of Integer)
                For Each l As String() In Recipients._Lines
                    ' Only recipients with a user code and SendInternal set to tYES get an inbox
                    ' row in OAIB. This class has no e-mail, SMS or fax flags, which the DI API's
                    ' Recipients also carries.
                    If l(0) = "" OrElse l(2) <> "Y" Then Continue For
                    Dim dt As System.Data.DataTable = _Comp.Run("SELECT ""USERID"" FROM ""OUSR"" WHERE ""USER_CODE"" = ?", l(0))
                    If dt.Rows.Count = 0 Then Return _Comp.SetError(-2028, "Utilisateur introuvable : " & l(0))
                    lUsers.Add(CInt(dt.Rows(0)(0)))
                Next
                If lUsers.Count = 0 Then Return _Comp.SetError(-5002, "Aucun destinataire pour le message")
                Dim iCode As Integer = _Comp.NextKey("OALR", "Code")
                _Comp.Run("INSERT INTO ""OALR"" (""Code"", ""Type"", ""Priority"", ""Subject"", ""UserText"", ""UserSign"", ""CreateDate"") VALUES (?, 'M', ?, ?, ?, (SELECT ""USERID"" FROM ""OUSR"" WHERE ""USER_CODE"" = ?), CURRENT_TIMESTAMP)",
                          iCode, CInt(Priority), Subject, MessageText, _Comp.UserName)
                For Each iUser As Integer In lUsers
                    _Comp.Run("INSERT INTO ""OAIB"" (""AlertCode"", ""UserSign"", ""Opened"", ""RecDate"") VALUES (?, ?, 'N', CURRENT_TIMESTAMP)", iCode, iUser)
                Next
                Return 0
            End Function)
        End Function
    End Class

End Namespace
