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

End Module
