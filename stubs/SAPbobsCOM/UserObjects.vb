' Stand-in for the SAP Business One DI API's user-defined data (part of the COM library SAPbobsCOM): user
' tables (UserTablesMD, listed in OUTB), user fields (UserFieldsMD, listed in CUFD: column "U_<Name>" added to
' the table), user-defined objects (UserObjectsMD, listed in OUDO with their child tables in UDO1) and the
' company service's general services, which add an object's rows to its tables ("@<TableName>": Code, Name
' and its U_ fields; child tables: Code, LineId and their U_ fields). All in the company schema (stubs/company.sql).
Imports System.Globalization

Namespace SAPbobsCOM

    Public Enum BoUTBTableType
        bott_NoObject = 0
        bott_MasterData = 1
        bott_MasterDataLines = 2
    End Enum

    Public Enum BoUDOObjType
        boud_MasterData = 1
        boud_Document = 3
    End Enum

    Public Enum GeneralServiceDataInterfaces
        gsGeneralData = 0
    End Enum

    ' A user table: "@<TableName>" (Code, Name; child rows: Code, LineId).
    Public Class UserTablesMD
        Friend _Comp As Company

        Public Property TableName As String = ""
        Public Property TableDescription As String = ""
        Public Property TableType As BoUTBTableType = BoUTBTableType.bott_NoObject

        Public Function GetByKey(ByVal TableName As String) As Boolean
            Dim dt As System.Data.DataTable = _Comp.Run("SELECT ""Descr"", ""ObjectType"" FROM ""OUTB"" WHERE ""TableName"" = ?", TableName)
            If dt.Rows.Count = 0 Then Return False
            Me.TableName = TableName
            TableDescription = dt.Rows(0)(0).ToString
            TableType = CInt(dt.Rows(0)(1))
            Return True
        End Function

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                Dim sTable As String = """@" & TableName.Replace("""", """""") & """"
                If TableType = BoUTBTableType.bott_MasterDataLines Then
                    _Comp.Run("CREATE TABLE " & sTable & " (""Code"" varchar(50) NOT NULL, ""LineId"" integer NOT NULL, PRIMARY KEY (""Code"", ""LineId""))")
                Else
                    _Comp.Run("CREATE TABLE " & sTable & " (""Code"" varchar(50) PRIMARY KEY, ""Name"" varchar(100))")
                End If
                _Comp.Run("INSERT INTO ""OUTB"" (""TableName"", ""Descr"", ""ObjectType"") VALUES (?, ?, ?)", TableName, TableDescription, CInt(TableType))
                Return 0
            End Function)
        End Function
    End Class

    ' A user field: column "U_<Name>" of TableName (a system table such as "OITM", or a user table "@X" / "X").
    Public Class UserFieldsMD
        Friend _Comp As Company

        Public Property TableName As String = ""
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property Type As BoFieldTypes = BoFieldTypes.db_Alpha
        Public Property Size As Integer
        Public Property EditSize As Integer
        Public Property LinkedUDO As String = ""

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                Dim sTable As String = TableName
                If Not sTable.StartsWith("@") AndAlso _Comp.Run("SELECT 1 FROM ""OUTB"" WHERE ""TableName"" = ?", sTable).Rows.Count > 0 Then sTable = "@" & sTable
                Dim sSize As Integer = If(EditSize > 0, EditSize, If(Size > 0, Size, 10))
                Dim sType As String = "varchar(" & sSize & ")"
                Select Case Type
                    Case BoFieldTypes.db_Numeric : sType = "integer"
                    Case BoFieldTypes.db_Float : sType = "numeric(19,6)"
                    Case BoFieldTypes.db_Date : sType = "date"
                    Case BoFieldTypes.db_Memo : sType = "text"
                End Select
                _Comp.Run("ALTER TABLE """ & sTable.Replace("""", """""") & """ ADD COLUMN ""U_" & Name.Replace("""", """""") & """ " & sType)
                _Comp.Run("INSERT INTO ""CUFD"" (""TableID"", ""FieldID"", ""AliasID"", ""Descr"", ""TypeID"", ""EditSize"", ""RelUDO"") " &
                          "SELECT ?, COALESCE(MAX(""FieldID"") + 1, 0), ?, ?, ?, ?, ? FROM ""CUFD"" WHERE ""TableID"" = ?",
                          sTable, Name, Description, "AMNDB".Substring(CInt(Type), 1), sSize, LinkedUDO, sTable)
                ' The lower-case view of a system table (stubs/company.sql) lists its columns as they were: it gets the new one.
                Dim sView As String = sTable.ToLower
                If sView <> sTable AndAlso _Comp.Run("SELECT 1 FROM pg_views WHERE schemaname = current_schema AND viewname = ?", sView).Rows.Count > 0 Then
                    _Comp.Run("CREATE OR REPLACE VIEW """ & sView.Replace("""", """""") & """ AS SELECT * FROM """ & sTable.Replace("""", """""") & """")
                End If
                Return 0
            End Function)
        End Function
    End Class

    ' A user-defined object: its code, main table and child tables (OUDO, UDO1). Read from the DI API's XML
    ' (GetBusinessObjectFromXML): /BOM/BO/OUDO/row (Code, Name, TableName, ObjectType) and /BOM/BO/UDO1/row (TableName).
    Public Class UserObjectsMD
        Friend _Comp As Company
        Friend _ChildTables As New List(Of String)

        Public Property Code As String = ""
        Public Property Name As String = ""
        Public Property TableName As String = ""
        Public Property ObjectType As BoUDOObjType = BoUDOObjType.boud_MasterData

        Friend Sub LoadXml(ByVal pXml As String)
            Dim x As New Xml.XmlDocument
            x.LoadXml(pXml)
            Dim r As Xml.XmlNode = x.SelectSingleNode("/BOM/BO/OUDO/row")
            Code = r.SelectSingleNode("Code").InnerText
            Name = r.SelectSingleNode("Name").InnerText
            TableName = r.SelectSingleNode("TableName").InnerText
            ObjectType = CInt(r.SelectSingleNode("ObjectType").InnerText)
            For Each n As Xml.XmlNode In x.SelectNodes("/BOM/BO/UDO1/row/TableName")
                _ChildTables.Add(n.InnerText)
            Next
        End Sub

        Public Function GetByKey(ByVal Code As String) As Boolean
            Dim dt As System.Data.DataTable = _Comp.Run("SELECT ""Name"", ""TableName"", ""TYPE"" FROM ""OUDO"" WHERE ""Code"" = ?", Code)
            If dt.Rows.Count = 0 Then Return False
            Me.Code = Code
            Name = dt.Rows(0)(0).ToString
            TableName = dt.Rows(0)(1).ToString
            ObjectType = CInt(dt.Rows(0)(2))
            _ChildTables.Clear()
            For Each r As System.Data.DataRow In _Comp.Run("SELECT ""TableName"" FROM ""UDO1"" WHERE ""Code"" = ? ORDER BY ""SonNum""", Code).Rows
                _ChildTables.Add(r(0).ToString)
            Next
            Return True
        End Function

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                For Each sTable As String In _ChildTables.Prepend(TableName)
                    If _Comp.Run("SELECT 1 FROM ""OUTB"" WHERE ""TableName"" = ?", sTable).Rows.Count = 0 Then Return _Comp.SetError(-1, "Table utilisateur introuvable : " & sTable)
                Next
                _Comp.Run("INSERT INTO ""OUDO"" (""Code"", ""Name"", ""TableName"", ""TYPE"") VALUES (?, ?, ?, ?)", Code, Name, TableName, CInt(ObjectType))
                For i As Integer = 0 To _ChildTables.Count - 1
                    _Comp.Run("INSERT INTO ""UDO1"" (""Code"", ""SonNum"", ""TableName"") VALUES (?, ?, ?)", Code, i + 1, _ChildTables(i))
                Next
                Return 0
            End Function)
        End Function
    End Class

    Public Class CompanyService
        Friend _Comp As Company

        ' The general service of a user-defined object.
        Public Function GetGeneralService(ByVal pServiceCode As String) As GeneralService
            Dim oUDO As New UserObjectsMD With {._Comp = _Comp}
            If Not oUDO.GetByKey(pServiceCode) Then Throw New Exception("Objet défini par l'utilisateur introuvable : " & pServiceCode)
            Return New GeneralService With {._Comp = _Comp, ._UDO = oUDO}
        End Function
    End Class

    ' The values of one row of a user-defined object (header or child line) and, for a header, its child lines.
    Public Class GeneralData
        Friend _Values As New Dictionary(Of String, Object)
        Friend _Children As New Dictionary(Of String, GeneralDataCollection)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetProperty(ByVal Name As String, ByVal Value As Object)
            _Values(Name) = Value
        End Sub

        Public Function GetProperty(ByVal Name As String) As Object
            Return _Values(Name)
        End Function

        Public Function Child(ByVal Name As String) As GeneralDataCollection
            If Not _Children.ContainsKey(Name) Then Throw New Exception("Table enfant introuvable : " & Name)
            Return _Children(Name)
        End Function
    End Class

    Public Class GeneralDataCollection
        Friend _Rows As New List(Of GeneralData)

        Public ReadOnly Property Count As Integer
            Get
                Return _Rows.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As GeneralData
            Return _Rows(Index)
        End Function

        Public Function Add() As GeneralData
            Dim gd As New GeneralData
            _Rows.Add(gd)
            Return gd
        End Function
    End Class

    Public Class GeneralService
        Friend _Comp As Company
        Friend _UDO As UserObjectsMD

        Public Function GetDataInterface(ByVal Interface1 As GeneralServiceDataInterfaces) As Object
            Dim gd As New GeneralData
            For Each sChild As String In _UDO._ChildTables
                gd._Children(sChild) = New GeneralDataCollection
            Next
            Return gd
        End Function

        ' Adds the object: its header row, then its child lines (Code of the header, LineId from 1).
        Public Sub Add(ByVal Data As GeneralData)
            If Not Data._Values.ContainsKey("Code") Then Throw New Exception("Le champ 'Code' est obligatoire")
            Insert(_UDO.TableName, Data._Values)
            For Each kv As KeyValuePair(Of String, GeneralDataCollection) In Data._Children
                For i As Integer = 0 To kv.Value.Count - 1
                    Dim v As New Dictionary(Of String, Object)(kv.Value.Item(i)._Values)
                    v("Code") = Data._Values("Code")
                    v("LineId") = i + 1
                    Insert(kv.Key, v)
                Next
            Next
        End Sub

        ' Each value is converted to its column's type, as the DI API does.
        Private Sub Insert(ByVal pTable As String, ByVal pValues As Dictionary(Of String, Object))
            Dim sTable As String = """@" & pTable.Replace("""", """""") & """"
            Dim dtCols As System.Data.DataTable = _Comp.Run("SELECT * FROM " & sTable & " WHERE 1 = 2")
            Dim lNames As New List(Of String), lValues As New List(Of Object)
            For Each kv As KeyValuePair(Of String, Object) In pValues
                If Not dtCols.Columns.Contains(kv.Key) Then Throw New Exception("Champ introuvable dans " & sTable & " : " & kv.Key)
                lNames.Add("""" & kv.Key.Replace("""", """""") & """")
                lValues.Add(If(kv.Value Is Nothing, Nothing, Convert.ChangeType(kv.Value, dtCols.Columns(kv.Key).DataType, CultureInfo.InvariantCulture)))
            Next
            _Comp.Run("INSERT INTO " & sTable & " (" & String.Join(", ", lNames) & ") VALUES (" & String.Join(", ", lNames.Select(Function(s) "?")) & ")", lValues.ToArray)
        End Sub
    End Class

End Namespace
