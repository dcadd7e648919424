Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Texts of the eco-tax install and prices (resEcotaxes.resx): the OPT1_ECOTAXE object's definitions (XML_UDO_*), the
    ''' queries installed as formatted searches and run by clsEcotaxe (FMS_*), the SQL functions and procedures (SQL_*).
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module resEcotaxes

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LorriNo.resEcotaxes", GetType(resEcotaxes).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property FMS_CardIsExclusion() As String
            Get
                Return ResourceManager.GetString("FMS_CardIsExclusion")
            End Get
        End Property

        Friend ReadOnly Property FMS_CountryList() As String
            Get
                Return ResourceManager.GetString("FMS_CountryList")
            End Get
        End Property

        Friend ReadOnly Property FMS_GetExpnsCode() As String
            Get
                Return ResourceManager.GetString("FMS_GetExpnsCode")
            End Get
        End Property

        Friend ReadOnly Property FMS_GetUnitPrice() As String
            Get
                Return ResourceManager.GetString("FMS_GetUnitPrice")
            End Get
        End Property

        Friend ReadOnly Property FMS_GetVATCode_HANA() As String
            Get
                Return ResourceManager.GetString("FMS_GetVATCode_HANA")
            End Get
        End Property

        Friend ReadOnly Property FMS_GetVATCode_MSSQL() As String
            Get
                Return ResourceManager.GetString("FMS_GetVATCode_MSSQL")
            End Get
        End Property

        Friend ReadOnly Property FMS_UDOExpnsCode() As String
            Get
                Return ResourceManager.GetString("FMS_UDOExpnsCode")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetExpnsCode_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetExpnsCode_HANA")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetExpnsCode_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetExpnsCode_MSSQL")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetUnitPrice_CapStockage_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_CapStockage_HANA")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetUnitPrice_CapStockage_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_CapStockage_MSSQL")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetUnitPrice_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_HANA")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetUnitPrice_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_MSSQL")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetUnitPrice_Weight_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_Weight_HANA")
            End Get
        End Property

        Friend ReadOnly Property SQL_fnGetUnitPrice_Weight_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_fnGetUnitPrice_Weight_MSSQL")
            End Get
        End Property

        Friend ReadOnly Property SQL_spCheckDocument_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckDocument_HANA")
            End Get
        End Property

        Friend ReadOnly Property SQL_spCheckDocument_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckDocument_MSSQL")
            End Get
        End Property

        Friend ReadOnly Property SQL_spCheckItem_HANA() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckItem_HANA")
            End Get
        End Property

        Friend ReadOnly Property SQL_spCheckItem_MSSQL() As String
            Get
                Return ResourceManager.GetString("SQL_spCheckItem_MSSQL")
            End Get
        End Property

        Friend ReadOnly Property XML_UDO_v9_0() As String
            Get
                Return ResourceManager.GetString("XML_UDO_v9_0")
            End Get
        End Property

        Friend ReadOnly Property XML_UDO_v9_1() As String
            Get
                Return ResourceManager.GetString("XML_UDO_v9_1")
            End Get
        End Property
    End Module
End Namespace
