' Stand-in for the marketing documents of the SAP Business One DI API (SAPbobsCOM: Documents, Document_Lines,
' TaxExtension, DataBrowser, SBObob, and the interfaces IDocuments, IDocument_Lines, … that describe the DI
' properties). A document is held as the DI API's XML in import/export form (BOM/BO/AdmInfo, Documents/row,
' Document_Lines/row, TaxExtension/row, …: enum values by member name, dates as yyyyMMdd) and saved in the
' company schema's table DI_DOCS (stubs/company.sql) by object type and key; Add gives the next free DocEntry
' of the type. The interfaces only carry the names and types (enums, dates) of the properties, which callers
' read by reflection; the values live in the XML.
Imports System.Xml

Namespace SAPbobsCOM

    Public Enum BoXmlExportTypes
        xet_AllNodes = 0
        xet_ValidNodesOnly = 1
        xet_NodesAsProperties = 2
        xet_ExportImportMode = 3
    End Enum

    Public Enum BoStatus
        bost_Open = 0
        bost_Close = 1
        bost_Paid = 2
        bost_Delivered = 3
    End Enum

    Public Interface IDocuments
        ReadOnly Property DocEntry As Integer
        Property Series As Integer
        ReadOnly Property SeriesString As String
        Property AttachmentEntry As Integer
        Property CardCode As String
        Property NumAtCard As String
        Property Comments As String
        Property DocDate As Date
        Property DocDueDate As Date
        Property Confirmed As BoYesNoEnum
        ReadOnly Property Cancelled As BoYesNoEnum
    End Interface

    Public Interface IDocument_Lines
        ReadOnly Property LineNum As Integer
        Property ItemCode As String
        Property Quantity As Double
        Property Price As Double
        ReadOnly Property LineStatus As BoStatus
    End Interface

    Public Interface IDocumentsAdditionalExpenses
        Property ExpenseCode As Integer
        Property LineTotal As Double
    End Interface

    Public Interface IDocument_LinesAdditionalExpenses
        Property ExpenseCode As Integer
        Property LineTotal As Double
    End Interface

    Public Interface IBatchNumbers
        Property BaseLineNumber As Integer
        Property BatchNumber As String
        Property Quantity As Double
    End Interface

    Public Interface ITaxExtension
        Property StreetS As String
        Property BlockS As String
        Property BuildingS As String
        Property CityS As String
        Property ZipCodeS As String
        Property StateS As String
        Property CountryS As String
        Property StreetB As String
        Property BlockB As String
        Property BuildingB As String
        Property CityB As String
        Property ZipCodeB As String
        Property StateB As String
        Property CountryB As String
    End Interface

    Public Interface IAddressExtension
        Property ShipToStreet As String
        Property ShipToStreetNo As String
        Property ShipToBlock As String
        Property ShipToBuilding As String
        Property ShipToCity As String
        Property ShipToZipCode As String
        Property ShipToState As String
        Property ShipToCountry As String
        Property BillToStreet As String
        Property BillToStreetNo As String
        Property BillToBlock As String
        Property BillToBuilding As String
        Property BillToCity As String
        Property BillToZipCode As String
        Property BillToState As String
        Property BillToCountry As String
    End Interface

    ' A marketing document (order, quotation): GetByKey loads a saved one, Add / Update / Cancel save it.
    Public Class Documents
        Friend _Comp As Company
        Friend _Xml As New XmlDocument
        Private _Key As Integer ' DocEntry of the document loaded (0: none)

        Public ReadOnly Property Browser As DataBrowser
        Public ReadOnly Property Lines As Document_Lines
        Public ReadOnly Property TaxExtension As TaxExtension

        Friend Sub New(ByVal pComp As Company, ByVal pType As BoObjectTypes)
            _Comp = pComp
            _Xml.LoadXml("<BOM><BO><AdmInfo><Object>" & CInt(pType) & "</Object></AdmInfo><Documents><row/></Documents><Document_Lines/></BO></BOM>")
            Browser = New DataBrowser With {._Doc = Me}
            Lines = New Document_Lines With {._Doc = Me}
            TaxExtension = New TaxExtension
        End Sub

        ' The tax addresses from the XML (pFromXml) or, those that changed, back into it.
        Private Sub SyncTaxExtension(ByVal pFromXml As Boolean)
            For Each p As Reflection.PropertyInfo In GetType(TaxExtension).GetProperties
                If pFromXml Then
                    p.SetValue(TaxExtension, Value("TaxExtension", 0, p.Name))
                ElseIf CStr(p.GetValue(TaxExtension)) <> Value("TaxExtension", 0, p.Name) Then
                    Value("TaxExtension", 0, p.Name) = p.GetValue(TaxExtension)
                End If
            Next
        End Sub

        Private ReadOnly Property ObjType As Integer
            Get
                Return CInt(_Xml.SelectSingleNode("/BOM/BO/AdmInfo/Object").InnerText)
            End Get
        End Property

        ' A field of a row (0-based) of a part of the document ("Documents", "Document_Lines", …); "" when
        ' missing. Setting it creates the part, the row and the field as needed.
        Friend Property Value(ByVal pPart As String, ByVal pRow As Integer, ByVal pName As String) As String
            Get
                Dim n As XmlNode = _Xml.SelectSingleNode("/BOM/BO/" & pPart & "/row[" & (pRow + 1) & "]/" & pName)
                Return If(n Is Nothing, "", n.InnerText)
            End Get
            Set(value As String)
                Dim oPart As XmlNode = _Xml.SelectSingleNode("/BOM/BO/" & pPart)
                If oPart Is Nothing Then oPart = _Xml.SelectSingleNode("/BOM/BO").AppendChild(_Xml.CreateElement(pPart))
                While oPart.SelectNodes("row").Count <= pRow
                    oPart.AppendChild(_Xml.CreateElement("row"))
                End While
                Dim oRow As XmlNode = oPart.SelectNodes("row").Item(pRow)
                If oRow.Item(pName) Is Nothing Then oRow.AppendChild(_Xml.CreateElement(pName))
                oRow.Item(pName).InnerText = value
            End Set
        End Property

        ' The XML text, or the file that holds it when the company's XMLAsString is False.
        Friend Sub Load(ByVal pXml As String)
            Dim x As New XmlDocument
            If _Comp.XMLAsString Then x.LoadXml(pXml) Else x.Load(pXml)
            _Xml = x
            SyncTaxExtension(True)
        End Sub

        Public Function GetByKey(ByVal DocEntry As Integer) As Boolean
            Dim dt As System.Data.DataTable = _Comp.Run("SELECT ""XML"" FROM ""DI_DOCS"" WHERE ""ObjType"" = ? AND ""DocEntry"" = ?", ObjType, DocEntry)
            If dt.Rows.Count = 0 Then Return False
            _Xml.LoadXml(dt.Rows(0)(0).ToString)
            SyncTaxExtension(True)
            _Key = DocEntry
            Return True
        End Function

        Public Function GetAsXML() As String
            SyncTaxExtension(False)
            Return _Xml.DocumentElement.OuterXml
        End Function

        Public Function Add() As Integer
            Return _Comp.Attempt(Function()
                ' A date of the header must be a date: an empty one is refused, as the DI API's Add does (its
                ' fault with empty values that a second pass, an Update, works around).
                For Each n As XmlNode In _Xml.SelectNodes("/BOM/BO/Documents/row/*")
                    Dim p As Reflection.PropertyInfo = GetType(IDocuments).GetProperty(n.Name)
                    If p IsNot Nothing AndAlso p.PropertyType Is GetType(Date) AndAlso
                       Not Date.TryParseExact(n.InnerText, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Nothing) Then
                        Return _Comp.SetError(-10, "Valeur de date non valide [" & n.Name & "] : '" & n.InnerText & "'")
                    End If
                Next
                Dim iKey As Integer = CInt(_Comp.Run("SELECT COALESCE(MAX(""DocEntry""), 0) + 1 FROM ""DI_DOCS"" WHERE ""ObjType"" = ?", ObjType).Rows(0)(0))
                Value("Documents", 0, "DocEntry") = iKey.ToString
                _Comp.Run("INSERT INTO ""DI_DOCS"" (""ObjType"", ""DocEntry"", ""XML"") VALUES (?, ?, ?)", ObjType, iKey, GetAsXML)
                _Comp._NewObjectKey = iKey.ToString
                Return 0
            End Function)
        End Function

        ' Saves the document loaded by GetByKey (its content may come from Browser.ReadXml).
        Public Function Update() As Integer
            Return _Comp.Attempt(Function()
                If _Key <> 0 Then Value("Documents", 0, "DocEntry") = _Key.ToString
                Return Save()
            End Function)
        End Function

        ' Updates the saved document whose DocEntry the XML holds with that XML.
        Public Function UpdateFromXML(ByVal FileName As String) As Integer
            Return _Comp.Attempt(Function()
                Load(FileName)
                _Key = CInt(Val(Value("Documents", 0, "DocEntry")))
                Return Save()
            End Function)
        End Function

        Public Function Cancel() As Integer
            Return _Comp.Attempt(Function()
                Value("Documents", 0, "Cancelled") = BoYesNoEnum.tYES.ToString
                Return Save()
            End Function)
        End Function

        Private Function Save() As Integer
            If _Comp.Run("UPDATE ""DI_DOCS"" SET ""XML"" = ? WHERE ""ObjType"" = ? AND ""DocEntry"" = ? RETURNING 1", GetAsXML, ObjType, _Key).Rows.Count = 0 Then
                Return _Comp.SetError(-2028, "Aucun document correspondant (clé " & _Key & ")")
            End If
            Return 0
        End Function
    End Class

    ' Reads XML into the document (its key stays the one GetByKey loaded).
    Public Class DataBrowser
        Friend _Doc As Documents

        Public Sub ReadXml(ByVal XmlFileStr As String, Optional ByVal Index As Integer = 0)
            _Doc.Load(XmlFileStr)
        End Sub
    End Class

    ' The lines of a document; the properties are those of the current line (SetCurrentLine).
    Public Class Document_Lines
        Friend _Doc As Documents
        Private _Current As Integer

        Public ReadOnly Property Count As Integer
            Get
                Return _Doc._Xml.SelectNodes("/BOM/BO/Document_Lines/row").Count
            End Get
        End Property

        Public Sub SetCurrentLine(ByVal LineNum As Integer)
            If LineNum < 0 OrElse LineNum >= Count Then Throw New Exception("Numéro de ligne hors limites : " & LineNum)
            _Current = LineNum
        End Sub

        Public Property Quantity As Double
            Get
                Return Val(_Doc.Value("Document_Lines", _Current, "Quantity"))
            End Get
            Set(value As Double)
                _Doc.Value("Document_Lines", _Current, "Quantity") = value.ToString(Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property
    End Class

    ' The addresses of a document's tax data (ship to: …S, bill to: …B); the document reads them from its XML
    ' (TaxExtension/row) and writes back those that changed.
    Public Class TaxExtension
        Public Property StreetS As String = ""
        Public Property BlockS As String = ""
        Public Property CityS As String = ""
        Public Property ZipCodeS As String = ""
        Public Property StateS As String = ""
        Public Property CountryS As String = ""
        Public Property StreetB As String = ""
        Public Property BlockB As String = ""
        Public Property CityB As String = ""
        Public Property ZipCodeB As String = ""
        Public Property StateB As String = ""
        Public Property CountryB As String = ""
    End Class

    ' The bridge object: conversions between database values and the DI API's enums.
    Public Class SBObob
        ' The database values of an enum, in the order of its members' numbers.
        Private Shared ReadOnly ValidValues As New Dictionary(Of String, String()) From {{"BoYesNoEnum", {"N", "Y"}}}

        Public Function ConvertValidValueToEnumValue(ByVal EnumName As String, ByVal ValidValue As String) As Integer
            Dim aValues() As String = Nothing
            If ValidValues.TryGetValue(EnumName, aValues) AndAlso Array.IndexOf(aValues, ValidValue) >= 0 Then Return Array.IndexOf(aValues, ValidValue)
            Throw New Exception("Valeur non valide '" & ValidValue & "' pour " & EnumName)
        End Function
    End Class

End Namespace
