Namespace IXVINOR_ClassLib

    ''' <summary>
    ''' Database tools over ADO.
    ''' </summary>
    Public NotInheritable Class ADOTools

        ''' <summary>
        ''' Rows of a SELECT run on pCn, in a DataTable named pTableName. Each column takes the type
        ''' of its first value that is not NULL (String when all are NULL).
        ''' </summary>
        Public Shared Function QueryToDataTable(ByVal pSQL As String, ByVal pCn As ADODB.Connection, Optional ByVal pTableName As String = "") As DataTable
            Dim rs As New ADODB.Recordset
            Try
                rs.Open(pSQL, pCn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Dim dt As New DataTable(If(pTableName Is Nothing, "", pTableName))
                Dim lRows As New List(Of Object())
                Dim i As Integer
                Do Until rs.EOF
                    Dim vRow(rs.Fields.Count - 1) As Object
                    For i = 0 To rs.Fields.Count - 1
                        vRow(i) = If(rs.Fields(i).Value Is Nothing, DBNull.Value, rs.Fields(i).Value)
                    Next
                    lRows.Add(vRow)
                    rs.MoveNext()
                Loop
                For i = 0 To rs.Fields.Count - 1
                    Dim iCol As Integer = i
                    Dim vFirst As Object = lRows.Select(Function(r) r(iCol)).FirstOrDefault(Function(v) Not IsDBNull(v))
                    dt.Columns.Add(rs.Fields(i).Name, If(vFirst Is Nothing, GetType(String), vFirst.GetType))
                Next
                rs.Close()
                For Each vRow As Object() In lRows
                    dt.Rows.Add(vRow)
                Next
                Return dt
            Catch ex As Exception
                Throw New Exception("QueryToDataTable : " & ex.Message)
            End Try
        End Function

        Public Shared Function QueryToDataTable(ByVal pCn As ADODB.Connection, ByVal pSQL As String, Optional ByVal pTableName As String = "") As DataTable
            Return QueryToDataTable(pSQL, pCn, pTableName)
        End Function

        ''' <summary>
        ''' ADO connection string. HANA (BoDataServerTypes.dst_HANADB): the HANA ODBC driver, the
        ''' schema pDatabase as current schema unless Nothing. Other types: SQL Server through OLE DB,
        ''' pDatabase as initial catalog unless Nothing.
        ''' </summary>
        Public Shared Function GetConnectionStringFromParameters(ByVal pServerName As String, ByVal pServerType As Integer, ByVal pLogin As String, ByVal pPassword As String, ByVal pUseTrusted As Boolean, Optional ByVal pDatabase As String = Nothing) As String
            If pServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB Then
                Return "Driver={HDBODBC};ServerNode=" & pServerName & ";UID=" & pLogin & ";PWD=" & pPassword & If(pDatabase Is Nothing, "", ";CS=" & pDatabase)
            End If
            Return "Provider=SQLOLEDB;Data Source=" & pServerName & If(pDatabase Is Nothing, "", ";Initial Catalog=" & pDatabase) &
                   If(pUseTrusted, ";Integrated Security=SSPI", ";User ID=" & pLogin & ";Password=" & pPassword)
        End Function

    End Class

    Public NotInheritable Class Printers
        ''' <summary>Names of the printers installed on this machine.</summary>
        Public Shared Function GetPrintersList() As List(Of String)
            Dim l As New List(Of String)
            For Each s As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                l.Add(s)
            Next
            Return l
        End Function
    End Class

    ''' <summary>
    ''' A stopwatch, started at once when pStart. pWithMilliseconds: no member reads the time yet.
    ''' </summary>
    Public Class clsChrono
        Private ReadOnly _Watch As New Stopwatch

        Public Sub New(ByVal pStart As Boolean, ByVal pWithMilliseconds As Boolean)
            If pStart Then _Watch.Start()
        End Sub
    End Class

End Namespace
