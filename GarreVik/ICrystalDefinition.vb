''' <summary>
''' Defines a contract for loading a report file: loadreport turns a file name into an
''' ICrystalReport. That report exposes parameter metadata, write-only parameter values, connection
''' settings and output operations. A silent-mode flag and a runtime version query sit alongside the
''' loader.
''' </summary>
Public Interface ICrystalDefinition

    Interface ICrystalReport
        Enum en_ParamType
            en_String
            en_Numeric
            en_Date
        End Enum
        Enum en_ModeCnx
            MSSQL
            B1A
            B1H
        End Enum
        Enum en_ReplaceConType
            ''' <summary>
            ''' The explicit values 0 to 2 fix each choice's integer form, so stored or compared
            ''' numbers stay stable.
            ''' </summary>
            en_All = 0
            en_ODBC_ONLY = 1
            en_SQL_ONLY = 2
        End Enum

        Sub load(ByVal pfileName As String)
        ReadOnly Property Params() As Collection
        ''' <summary>
        ''' As the Default property, report("name") reads this, returning that parameter's type.
        ''' </summary>
        Default ReadOnly Property ParamType(ByVal ParamName As String) As en_ParamType
        ReadOnly Property IsOptionalParam(ByVal ParamName As String) As Boolean
        ''' <summary>
        ''' Values can be assigned but never read back through this interface.
        ''' </summary>
        WriteOnly Property ParamValue(ByVal ParamName As String) As Object
        Property ReplaceConType() As en_ReplaceConType
        Sub setTrustedLogon(ByVal Server As String, ByVal Db As String, Optional ByVal IntegratedSecurity As Boolean = True)
        Sub setLogon(ByVal Server As String, ByVal Db As String, ByVal Login As String, ByVal pass As String, Optional ByVal pMode As en_ModeCnx = en_ModeCnx.MSSQL)

        Sub Preview()
        Function PrintTo(ByVal pPrinterName As String, Optional ByVal pWithconfirmation As Boolean = False, Optional ByVal pNbCopy As Integer = 1) As Boolean
        Sub ExportToFile(ByVal pExportFileName As String)
        Function getRowsCount() As Integer
        ''' <summary>
        ''' ICrystalReport does not inherit IDisposable, so callers holding this type call Dispose
        ''' explicitly rather than through Using.
        ''' </summary>
        Sub Dispose()
    End Interface

    Function loadreport(ByVal pfileName As String) As ICrystalReport

    Property SilentMode() As Boolean
    Function RuntimeCrystalReportVersion() As String

End Interface
