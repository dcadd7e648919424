Namespace IXVINOR_ClassLib

    ''' <summary>
    ''' Database tools over ADO: the SQL functions and procedures of a database, read from its catalog
    ''' (SAP HANA: the SYS views; SQL Server: INFORMATION_SCHEMA).
    ''' </summary>
    Partial Public NotInheritable Class ADOTools

        ''' <summary>How DropFunction writes its statement. RelSQL: standard SQL (quoted name).</summary>
        Public Enum en_DataServerTypes
            RelSQL = 0
        End Enum

        ' True when pCn is a connection to a SAP HANA server (its ODBC driver).
        Private Shared Function IsHana(ByVal pCn As ADODB.Connection) As Boolean
            Return pCn.ConnectionString.ToUpper.Contains("HDBODBC")
        End Function

        ' First column of the rows of pSQL run on pCn with its ? markers bound to pValues.
        Private Shared Function QueryColumn(ByVal pCn As ADODB.Connection, ByVal pSQL As String, ByVal ParamArray pValues() As String) As List(Of Object)
            Dim oCmd As New ADODB.Command
            oCmd.ActiveConnection = pCn
            oCmd.CommandText = pSQL
            For Each sValue As String In pValues
                oCmd.Parameters.Append(oCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(sValue)), sValue))
            Next
            Dim rs As ADODB.Recordset = oCmd.Execute
            Dim l As New List(Of Object)
            Do Until rs.EOF
                l.Add(rs.Fields(0).Value)
                rs.MoveNext()
            Loop
            rs.Close()
            Return l
        End Function

        ' Schema / database condition of a catalog query: pDatabase, or the connection's current schema.
        Private Shared Function SchemaWhere(ByVal pColumn As String, ByVal pDatabase As String, ByVal pValues As List(Of String)) As String
            If pDatabase Is Nothing Then Return pColumn & " = CURRENT_SCHEMA"
            pValues.Add(pDatabase)
            Return pColumn & " = ?"
        End Function

        ' Does the routine pName of kind pKind ("Function" or "Procedure") exist in the database (HANA: schema) pDatabase.
        Private Shared Function RoutineExists(ByVal pCn As ADODB.Connection, ByVal pDatabase As String, ByVal pName As String, ByVal pServerType As SAPbobsCOM.BoDataServerTypes, ByVal pKind As String) As Boolean
            Try
                Dim sKind As String = pKind.ToUpper
                If pServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB Then
                    Return CInt(QueryColumn(pCn, "SELECT COUNT(*) FROM ""SYS"".""" & sKind & "S"" WHERE ""SCHEMA_NAME"" = ? AND """ & sKind & "_NAME"" = ?", pDatabase, pName)(0)) > 0
                End If
                Return CInt(QueryColumn(pCn, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_CATALOG = ? AND ROUTINE_NAME = ? AND ROUTINE_TYPE = '" & sKind & "'", pDatabase, pName)(0)) > 0
            Catch ex As Exception
                Throw New Exception(pKind & "Exists : " & ex.Message)
            End Try
        End Function

        ''' <summary>Does the SQL function pName exist in the database (HANA: schema) pDatabase.</summary>
        Public Shared Function FunctionExists(ByVal pCn As ADODB.Connection, ByVal pDatabase As String, ByVal pName As String, ByVal pServerType As SAPbobsCOM.BoDataServerTypes) As Boolean
            Return RoutineExists(pCn, pDatabase, pName, pServerType, "Function")
        End Function

        ''' <summary>Does the stored procedure pName exist in the database (HANA: schema) pDatabase.</summary>
        Public Shared Function ProcedureExists(ByVal pCn As ADODB.Connection, ByVal pDatabase As String, ByVal pName As String, ByVal pServerType As SAPbobsCOM.BoDataServerTypes) As Boolean
            Return RoutineExists(pCn, pDatabase, pName, pServerType, "Procedure")
        End Function

        ''' <summary>
        ''' Names of the input parameters of the SQL function pName, in order; pDatabase (HANA: schema):
        ''' the connection's current one when Nothing.
        ''' </summary>
        Public Shared Function GetParametersOfFunction(ByVal pCn As ADODB.Connection, Optional ByVal pDatabase As String = Nothing, Optional ByVal pName As String = "") As List(Of String)
            Try
                Dim lValues As New List(Of String)
                Dim sSQL As String
                If IsHana(pCn) Then
                    sSQL = "SELECT ""PARAMETER_NAME"" FROM ""SYS"".""FUNCTION_PARAMETERS"" WHERE " & SchemaWhere("""SCHEMA_NAME""", pDatabase, lValues) &
                           " AND ""FUNCTION_NAME"" = ? AND ""PARAMETER_TYPE"" = 'IN' ORDER BY ""POSITION"""
                Else
                    sSQL = "SELECT PARAMETER_NAME FROM " & If(pDatabase Is Nothing, "", "[" & pDatabase & "].") & "INFORMATION_SCHEMA.PARAMETERS WHERE SPECIFIC_NAME = ? AND PARAMETER_MODE = 'IN' ORDER BY ORDINAL_POSITION"
                End If
                lValues.Add(pName)
                Return QueryColumn(pCn, sSQL, lValues.ToArray).Select(Function(v) CStr(v)).ToList
            Catch ex As Exception
                Throw New Exception("GetParametersOfFunction : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' CREATE statement of the function or procedure pName ("" when it doesn't exist); pDatabase (HANA:
        ''' schema): the connection's current one when Nothing.
        ''' </summary>
        Public Shared Function ObjectDefinition(ByVal pCn As ADODB.Connection, Optional ByVal pDatabase As String = Nothing, Optional ByVal pName As String = "") As String
            Try
                Dim l As List(Of Object)
                If IsHana(pCn) Then
                    Dim lValues As New List(Of String)
                    Dim sSQL As String = "SELECT ""DEFINITION"" FROM ""SYS"".""FUNCTIONS"" WHERE " & SchemaWhere("""SCHEMA_NAME""", pDatabase, lValues) & " AND ""FUNCTION_NAME"" = ? UNION ALL " &
                                         "SELECT ""DEFINITION"" FROM ""SYS"".""PROCEDURES"" WHERE " & SchemaWhere("""SCHEMA_NAME""", pDatabase, New List(Of String)) & " AND ""PROCEDURE_NAME"" = ?"
                    lValues.Add(pName)
                    If pDatabase IsNot Nothing Then lValues.Add(pDatabase)
                    lValues.Add(pName)
                    l = QueryColumn(pCn, sSQL, lValues.ToArray)
                Else
                    l = QueryColumn(pCn, "SELECT OBJECT_DEFINITION(OBJECT_ID(?))", If(pDatabase Is Nothing, "", pDatabase & ".dbo.") & pName)
                End If
                If l.Count = 0 OrElse IsDBNull(l(0)) Then Return ""
                Return CStr(l(0))
            Catch ex As Exception
                Throw New Exception("ObjectDefinition : " & ex.Message)
            End Try
        End Function

        ''' <summary>Drops the SQL function pName (of the database / schema pDatabase when given).</summary>
        Public Shared Sub DropFunction(ByVal pCn As ADODB.Connection, Optional ByVal pDatabase As String = Nothing, Optional ByVal pName As String = "", Optional ByVal pServerType As en_DataServerTypes = en_DataServerTypes.RelSQL)
            Try
                pCn.Execute("DROP FUNCTION " & If(pDatabase Is Nothing, "", """" & pDatabase.Replace("""", """""") & """.") & """" & pName.Replace("""", """""") & """")
            Catch ex As Exception
                Throw New Exception("DropFunction : " & ex.Message)
            End Try
        End Sub

    End Class

End Namespace
