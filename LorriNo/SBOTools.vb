Imports IXVINOR_ClassLib

''' <summary>
''' SAP Business One tools: the current DI company and UI application, server types, UI combo boxes
''' and tree grids, user queries and their formatted searches.
''' </summary>
Public Module SBOTools

    ''' <summary>The DI API company the add-on works on.</summary>
    Public SBOcomp As SAPbobsCOM.Company
    ''' <summary>The B1 client (UI API) the add-on runs in.</summary>
    Public SBOapp As SAPbouiCOM.Application

#Region "Types de serveur"
    Public Enum SupportedServerType As Integer
        All = 0
    End Enum

    ' The names shown for each server type, as CBLoadServerType lists them.
    Private ReadOnly ServerTypeNames As New Dictionary(Of String, SAPbobsCOM.BoDataServerTypes) From {
        {"MSSQL", SAPbobsCOM.BoDataServerTypes.dst_MSSQL},
        {"MSSQL 2005", SAPbobsCOM.BoDataServerTypes.dst_MSSQL2005},
        {"MSSQL 2008", SAPbobsCOM.BoDataServerTypes.dst_MSSQL2008},
        {"MSSQL 2012", SAPbobsCOM.BoDataServerTypes.dst_MSSQL2012},
        {"MSSQL 2014", SAPbobsCOM.BoDataServerTypes.dst_MSSQL2014},
        {"MSSQL 2016", SAPbobsCOM.BoDataServerTypes.dst_MSSQL2016},
        {"MSSQL 2017", SAPbobsCOM.BoDataServerTypes.dst_MSSQL2017},
        {"MSSQL 2019", SAPbobsCOM.BoDataServerTypes.dst_MSSQL2019},
        {"HANA", SAPbobsCOM.BoDataServerTypes.dst_HANADB}}

    ''' <summary>
    ''' Server type of a name shown by CBLoadServerType (case and spaces ignored), or of a DI API
    ''' name such as "dst_HANADB".
    ''' </summary>
    Public Function Str2ServerType(ByVal pServerType As String) As SAPbobsCOM.BoDataServerTypes
        Dim sType As String = If(pServerType, "").Replace(" ", "").ToUpper
        For Each kv As KeyValuePair(Of String, SAPbobsCOM.BoDataServerTypes) In ServerTypeNames
            If kv.Key.Replace(" ", "").ToUpper = sType OrElse kv.Value.ToString.ToUpper = sType Then Return kv.Value
        Next
        Throw New Exception("Str2ServerType : type de serveur inconnu '" & pServerType & "'")
    End Function

    ''' <summary>Fills a combo box with the names of the server types.</summary>
    Public Sub CBLoadServerType(ByVal pCb As System.Windows.Forms.ComboBox, ByVal pSupported As SupportedServerType)
        pCb.Items.Clear()
        For Each sName As String In ServerTypeNames.Keys
            pCb.Items.Add(sName)
        Next
    End Sub
#End Region

#Region "UI API"
    Public Sub ClearComboBox(ByVal pCb As SAPbouiCOM.ComboBox)
        UI.ComboBox.Clear(pCb)
    End Sub

    Public Class UI
        Public Class ComboBox
            ''' <summary>Removes every valid value of the combo box.</summary>
            Public Shared Sub Clear(ByVal pCb As SAPbouiCOM.ComboBox)
                Do While pCb.ValidValues.Count > 0
                    pCb.ValidValues.Remove(pCb.ValidValues.Count - 1, SAPbouiCOM.BoSearchKey.psk_Index)
                Loop
            End Sub
        End Class

        Public Class Grid
            ''' <summary>
            ''' Depth of a row in the grid's tree (0 = top level); pRow -1: the first selected row
            ''' (-1 when none is selected).
            ''' </summary>
            Public Shared Function GetRowCollapseLevel(ByVal pGrid As SAPbouiCOM.Grid, Optional ByVal pRow As Integer = -1) As Integer
                If pRow = -1 Then
                    If pGrid.Rows.SelectedRows.Count = 0 Then Return -1
                    pRow = pGrid.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_SelectionOrder)
                End If
                Dim iLevel As Integer = 0
                Dim iParent As Integer = pGrid.Rows.GetParent(pRow)
                Do While iParent <> -1
                    iLevel += 1
                    iParent = pGrid.Rows.GetParent(iParent)
                Loop
                Return iLevel
            End Function

            ''' <summary>First leaf row from pRow down (pRow itself when it is a leaf); -1 when none.</summary>
            Public Shared Function GetLeafOfRow(ByVal pGrid As SAPbouiCOM.Grid, ByVal pRow As Integer) As Integer
                For i As Integer = pRow To pGrid.Rows.Count - 1
                    If pGrid.Rows.IsLeaf(i) Then Return i
                Next
                Return -1
            End Function
        End Class
    End Class
#End Region

#Region "Requêtes utilisateur et recherches formatées"
    ''' <summary>
    ''' Creates or updates the user query pQueryName (text pQuery) in the category pCategory (created
    ''' when missing) and, when pFormID / pItemID are given, the formatted search of that form item
    ''' (column pColID, "-1" for none) running it, refreshed when pRefreshFieldID changes (unless
    ''' Nothing) and forced to refresh with pForceRefresh. 0 when done, otherwise the DI API error code
    ''' (SBOcomp.GetLastErrorDescription tells why).
    ''' </summary>
    Public Function CheckFormatedSearch(ByVal pCategory As String, ByVal pQueryName As String, ByVal pQuery As String,
                                        ByVal pFormID As String, ByVal pItemID As String, ByVal pColID As String,
                                        ByVal pRefreshFieldID As String, ByVal pForceRefresh As Boolean) As Integer
        Dim oRS As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Try
            Dim lRet As Integer
            ' Catégorie
            oRS.DoQuery("SELECT ""CategoryId"" FROM ""OQCN"" WHERE ""CatName"" = '" & Objets.StrClean(pCategory) & "'")
            If oRS.EoF Then
                Dim oCat As SAPbobsCOM.QueryCategories = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQueryCategories)
                oCat.Name = pCategory
                lRet = oCat.Add
                If lRet <> 0 Then Return lRet
                oRS.DoQuery("SELECT ""CategoryId"" FROM ""OQCN"" WHERE ""CatName"" = '" & Objets.StrClean(pCategory) & "'")
            End If
            Dim CatId As Integer = oRS.Fields.Item("CategoryId").Value

            ' Requête
            Dim oQuery As SAPbobsCOM.UserQueries = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)
            Dim sQuerySQL As String = "SELECT ""IntrnalKey"" FROM ""OUQR"" WHERE ""QCategory"" = " & CatId & " AND ""QName"" = '" & Objets.StrClean(pQueryName) & "'"
            oRS.DoQuery(sQuerySQL)
            If oRS.EoF Then
                oQuery.QueryCategory = CatId
                oQuery.QueryDescription = pQueryName
                oQuery.Query = pQuery
                lRet = oQuery.Add
            Else
                oQuery.GetByKey(oRS.Fields.Item("IntrnalKey").Value, CatId)
                oQuery.Query = pQuery
                lRet = oQuery.Update
            End If
            If lRet <> 0 OrElse pFormID = "" OrElse pItemID = "" Then Return lRet
            oRS.DoQuery(sQuerySQL)
            Dim QueryId As Integer = oRS.Fields.Item("IntrnalKey").Value

            ' Recherche formatée
            Dim sColID As String = If(pColID = "", "-1", pColID)
            Dim oFS As SAPbobsCOM.FormattedSearches = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oFormattedSearches)
            oRS.DoQuery("SELECT ""IndexID"" FROM ""CSHS"" WHERE ""FormID"" = '" & Objets.StrClean(pFormID) & "' AND ""ItemID"" = '" & Objets.StrClean(pItemID) & "' AND ""ColID"" = '" & Objets.StrClean(sColID) & "'")
            Dim isNew As Boolean = oRS.EoF
            If Not isNew Then oFS.GetByKey(oRS.Fields.Item("IndexID").Value)
            oFS.FormID = pFormID
            oFS.ItemID = pItemID
            oFS.ColumnID = sColID
            oFS.Action = SAPbobsCOM.BoFormattedSearchActionEnum.bofsaQuery
            oFS.QueryID = QueryId
            oFS.Refresh = If(pRefreshFieldID = "", SAPbobsCOM.BoYesNoEnum.tNO, SAPbobsCOM.BoYesNoEnum.tYES)
            oFS.FieldID = If(pRefreshFieldID, "")
            oFS.ForceRefresh = If(pForceRefresh, SAPbobsCOM.BoYesNoEnum.tYES, SAPbobsCOM.BoYesNoEnum.tNO)
            Return If(isNew, oFS.Add, oFS.Update)
        Catch ex As Exception
            Throw New Exception("CheckFormatedSearch : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Journal, dates et XML du DI API"
    ''' <summary>
    ''' Level of a log line: Error, Warning, then the detail levels 3 (section) to 6 (query text).
    ''' </summary>
    Public Enum AddLogLevel As Integer
        [Error] = 1
        Warning = 2
    End Enum

    ''' <summary>Writes a log line, with its level, to the trace listeners.</summary>
    Public Sub AddLog(ByVal pMessage As String, ByVal pLevel As AddLogLevel)
        Trace.WriteLine(pMessage, pLevel.ToString)
    End Sub

    ''' <summary>Date as text yyyyMMdd, which both the DI API's XML and SQL (inside quotes) read.</summary>
    Public Function Date2Str(ByVal pDate As Date) As String
        Return pDate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' XML text as the DI API reads it (ReadXml, UpdateFromXML, GetBusinessObjectFromXML): cleaned by
    ''' StrCleanInnerXML and led by the UTF-16 declaration that the DI API's own XML carries.
    ''' </summary>
    Public Function StrCleanInnerXMLForDIAPI(ByVal pXML As String) As String
        Return "<?xml version=""1.0"" encoding=""UTF-16""?>" & Objets.StrCleanInnerXML(pXML, False)
    End Function
#End Region

#Region "Connexion ADO, tables et champs utilisateur, paramètres"
    ''' <summary>True when the company runs on SAP HANA.</summary>
    Public Function IsB1HVersion() As Boolean
        Return SBOcomp.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB
    End Function

    Public Class ADO
        ''' <summary>ADO connection to the company database of SBOcomp (opened by VerifCnx).</summary>
        Public Shared ADOcnSBO As ADODB.Connection

        ''' <summary>Opens ADOcnSBO on the company database of SBOcomp unless it is open.</summary>
        Public Shared Sub VerifCnx()
            Try
                If ADOcnSBO IsNot Nothing AndAlso ADOcnSBO.State = ADODB.ObjectStateEnum.adStateOpen Then Exit Sub
                ADOcnSBO = New ADODB.Connection
                ADOcnSBO.Open(ADOTools.GetConnectionStringFromParameters(SBOcomp.Server, SBOcomp.DbServerType, SBOcomp.DbUserName, SBOcomp.DbPassword, SBOcomp.UseTrusted, SBOcomp.CompanyDB))
            Catch ex As Exception
                Throw New Exception("VerifCnx : " & ex.Message)
            End Try
        End Sub

        ' First value of pSQL run on ADOcnSBO with its ? markers bound to pValues (Nothing when no row).
        Friend Shared Function GetValue(ByVal pSQL As String, ByVal ParamArray pValues() As String) As Object
            VerifCnx()
            Dim oCmd As New ADODB.Command
            oCmd.ActiveConnection = ADOcnSBO
            oCmd.CommandText = pSQL
            For Each sValue As String In pValues
                oCmd.Parameters.Append(oCmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(sValue)), sValue))
            Next
            Dim rs As ADODB.Recordset = oCmd.Execute
            Dim v As Object = If(rs.EOF, Nothing, rs.Fields(0).Value)
            rs.Close()
            Return v
        End Function
    End Class

    ''' <summary>First column of the first row of pSQL ("" when it returns no row); throws when the query fails.</summary>
    Public Function GetSelect(ByVal pSQL As String) As Object
        Dim oRS As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        oRS.DoQuery(pSQL)
        If oRS.EoF Then Return ""
        Return oRS.Fields.Item(0).Value
    End Function

    ''' <summary>Does the user table pTableName (without "@") exist in pComp (the connected company by default).</summary>
    Public Function UDTExists(ByVal pTableName As String, Optional ByVal pComp As SAPbobsCOM.Company = Nothing) As Boolean
        Dim oUT As SAPbobsCOM.UserTablesMD = If(pComp, SBOcomp).GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
        Return oUT.GetByKey(pTableName)
    End Function

    ''' <summary>Does the user field U_pFieldName (given without "U_") of the table pTableName exist.</summary>
    Public Function UDFExists(ByVal pTableName As String, ByVal pFieldName As String) As Boolean
        Return CInt(ADO.GetValue("SELECT COUNT(*) FROM ""CUFD"" WHERE ""TableID"" = ? AND ""AliasID"" = ?", pTableName, pFieldName)) > 0
    End Function

    ''' <summary>Form type of the default window of the user table pTableName (without "@").</summary>
    Public Function GetUserTableFormID(ByVal pTableName As String) As String
        Return "UDT_FT_" & pTableName
    End Function

    ''' <summary>
    ''' Creates the user tables and fields that the file pFile (.o1umd) describes and the company lacks;
    ''' True when one was missing. The file: one definition a line, tab-separated, "#" starts a comment:
    '''   TABLE  name (without @)  description  NoObject | MasterData | MasterDataLines
    '''   FIELD  table (@name for a user table)  name (without U_)  description  Alpha | Memo | Numeric | Date | Float  size
    ''' Only pCreate is in use (False: nothing is created); updating existing definitions (pUpdate), removing
    ''' unknown ones (pDelete) and asking first (pAskUser) are not rebuilt: every caller passes False.
    ''' pPB / pLabel, when given, follow the lines.
    ''' </summary>
    Public Function CheckInstall(ByVal pFile As String, ByVal pCreate As Boolean, ByVal pUpdate As Boolean, ByVal pDelete As Boolean, ByVal pAskUser As Boolean,
                                 Optional ByRef pPB As System.Windows.Forms.ProgressBar = Nothing, Optional ByRef pLabel As System.Windows.Forms.Label = Nothing) As Boolean
        Try
            Dim lResult As Boolean
            Dim lLines As String() = Objets.FileRead(pFile).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(s) Not s.StartsWith("#")).ToArray
            If pPB IsNot Nothing Then pPB.Maximum = lLines.Length : pPB.Value = 0
            For Each lLine As String In lLines
                Dim d As String() = lLine.Split(vbTab)
                If pLabel IsNot Nothing Then pLabel.Text = lLine.Replace(vbTab, " ") : pLabel.Refresh()
                If d(0) = "TABLE" AndAlso Not UDTExists(d(1)) Then
                    lResult = True
                    If pCreate Then
                        Dim oUT As SAPbobsCOM.UserTablesMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
                        oUT.TableName = d(1)
                        oUT.TableDescription = d(2)
                        oUT.TableType = [Enum].Parse(GetType(SAPbobsCOM.BoUTBTableType), "bott_" & d(3))
                        If oUT.Add <> 0 Then Throw New Exception("Impossible de créer la table '" & d(1) & "' : " & SBOcomp.GetLastErrorDescription)
                    End If
                ElseIf d(0) = "FIELD" AndAlso Not UDFExists(d(1), d(2)) Then
                    lResult = True
                    If pCreate Then
                        Dim oUF As SAPbobsCOM.UserFieldsMD = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
                        oUF.TableName = d(1)
                        oUF.Name = d(2)
                        oUF.Description = d(3)
                        oUF.Type = [Enum].Parse(GetType(SAPbobsCOM.BoFieldTypes), "db_" & d(4))
                        If d.Length > 5 AndAlso d(5) <> "" Then oUF.EditSize = CInt(d(5))
                        If oUF.Add <> 0 Then Throw New Exception("Impossible de créer le champ '" & d(2) & "' pour la table '" & d(1) & "' : " & SBOcomp.GetLastErrorDescription)
                    End If
                End If
                If pPB IsNot Nothing Then pPB.Value += 1
            Next
            Return lResult
        Catch ex As Exception
            Throw New Exception("CheckInstall : " & ex.Message)
        End Try
    End Function

    Public Class ParamsStdO1
        Public Enum en_ParamStdO1Type
            DEEE = 1
            SORECOP = 2
        End Enum

        ''' <summary>
        ''' SAP freight (expense) code of the eco-tax pType in the standard Opti-One settings of the former
        ''' system (user table OPT1_PARAMSSTD: Code = DEEE / SORECOP, U_ExpnsCode); throws when there is none.
        ''' </summary>
        Public Shared Function GetFretCode(ByVal pType As en_ParamStdO1Type) As Integer
            Try
                Dim v As Object = ADO.GetValue("SELECT ""U_ExpnsCode"" FROM ""@OPT1_PARAMSSTD"" WHERE ""Code"" = ?", pType.ToString)
                If v Is Nothing OrElse IsDBNull(v) Then Throw New Exception("Aucun frais SAP pour " & pType.ToString)
                Return CInt(v)
            Catch ex As Exception
                Throw New Exception("GetFretCode : " & ex.Message)
            End Try
        End Function
    End Class
#End Region

End Module
