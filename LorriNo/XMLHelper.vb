' Wraps a SAP Business One DI API document as an in-memory XML tree in the BOM/BO layout, so that
' header fields, lines, expenses, tax and address extensions and batch numbers can be read and
' edited as text before being written back through SBOcomp. clsDocument owns the XmlDocument and
' builds one row-collection object per child section. Each collection keeps a pointer to its
' wrapper node and a current row, and all its reads and writes go to that row. Values are
' converted on the way in: user-field and ordinary dates are reformatted, and enum fields become
' enum member names found by reflection over the DI API interfaces. clsTaxExtension and
' clsAddressExtension mirror each other row by row and field by field through the two
' correspondence tables the document builds. Add and Update clone the tree, may strip empty
' elements for a first pass and retry by a second DI API route when no error text comes back;
' Update then rereads the saved document to correct addresses and quantities.
Imports IXVINOR_ClassLib.Objets

''' <summary>
''' Groups the helper classes; it has no members of its own.
''' </summary>
Public Class XMLHelper
    ''' <summary>
    ''' Holds the whole document XML and the header row. The sub-collections all point into this
    ''' same XMLDoc, so any change made through them shows up in Add, Update and GetAsXML without
    ''' copying.
    ''' </summary>
    Public Class clsDocument
        Implements IDisposable
        ''' <summary>
        ''' Chooses how Add and Update write. With Normal_En1_Passe the XML goes to the DI API once,
        ''' as is. With En2_Passe_CorrectionBugSAP_NULL_VIDE, a copy stripped of empty elements by
        ''' Clean is written first, then the full XML is written again onto the saved document.
        ''' </summary>
        Public Enum enXmlSaveMode
            Normal_En1_Passe
            En2_Passe_CorrectionBugSAP_NULL_VIDE
        End Enum
        Public Property SaveMode As enXmlSaveMode = enXmlSaveMode.Normal_En1_Passe
        ''' <summary>
        ''' Owned by this instance. LoadXml in GetByKey and LoadFromXMLString replaces its content
        ''' in place, so the object reference stays the same while all of its nodes change.
        ''' </summary>
        Public XMLDoc As New Xml.XmlDocument
        ''' <summary>
        ''' Object type passed to GetBusinessObject in Add, Update, GetByKey and VerifUpdate;
        ''' DocObjectCode keeps it in step with AdmInfo/Object.
        ''' </summary>
        Public DocType As SAPbobsCOM.BoObjectTypes
        ''' <summary>
        ''' The /BOM/BO/Documents/row node set by InitObjetsFromXML. Header SetProp, GetProp,
        ''' PropExists and RemoveProp all work on its direct children, so it must be set before any
        ''' of them is called.
        ''' </summary>
        Public _DocNodes As Xml.XmlNode = Nothing
        Public UserFields As clsEnteteUserFields
        Public Lines As clsDocumentLines
        Public Expenses As clsAdditionalExpenses
        Public TaxExtension As clsTaxExtension
        Public AddressExtension As clsAddressExtension
        ''' <summary>
        ''' Shared batch collection; clsLineBatchNumbers reads it through the document each time a
        ''' line batch helper is created.
        ''' </summary>
        Friend Lines_BatchNumbers As clsGlobalBatchNumbers
        ''' <summary>
        ''' DI API object filled by GetByKey and kept so Cancel can act on the loaded document.
        ''' </summary>
        Private oDoc As SAPbobsCOM.Documents = Nothing
        ''' <summary>
        ''' Interface whose properties are looked up by reflection in SetProp and GetProp to tell
        ''' enum and DateTime header fields apart.
        ''' </summary>
        Private IDoc As Type = GetType(SAPbobsCOM.IDocuments)
        ''' <summary>
        ''' Stays -1 until GetByKey succeeds; VerifUpdate uses it as the key when the header has no
        ''' DocEntry.
        ''' </summary>
        Private _DocEntry As Integer = -1
        ''' <summary>
        ''' Comma-separated pairs, each made of a TaxExtension field name and an AddressExtension
        ''' field name joined by '='.
        ''' </summary>
        Private Const _strCorrespTaxAdr As String = "StreetS=ShipToStreet, BlockS=ShipToBlock, BuildingS=ShipToBuilding, CityS=ShipToCity, ZipCodeS=ShipToZipCode, StateS=ShipToState, CountryS=ShipToCountry, StreetB=BillToStreet, BlockB=BillToBlock, BuildingB=BillToBuilding, CityB=BillToCity, ZipCodeB=BillToZipCode, StateB=BillToState, CountryB=BillToCountry"
        ''' <summary>
        ''' Filled in the constructor: htCorrespTaxAdr maps a TaxExtension name to its
        ''' AddressExtension name (StreetS to ShipToStreet), and htCorrespAdrTax maps it back. The
        ''' extension collections hold these same Hashtable instances.
        ''' </summary>
        Public htCorrespTaxAdr As New Hashtable
        Public htCorrespAdrTax As New Hashtable

        ''' <summary>
        ''' Builds an empty document of the given type from a skeleton with one empty header row and
        ''' no lines, then fills the correspondence tables. The tables are filled after
        ''' LoadFromXMLString has already built TaxExtension and AddressExtension. This works
        ''' because those collections store references to the Hashtables created by the field
        ''' initializers, so they see the entries added here.
        ''' </summary>
        Public Sub New(ByVal pDocType As SAPbobsCOM.BoObjectTypes)
            DocType = pDocType
            ' CInt of the enum value is written, so the XML carries the numeric object code rather
            ' than the enum name.
            LoadFromXMLString("<BOM><BO><AdmInfo><Object>" & CInt(pDocType).ToString & "</Object><Version>2</Version></AdmInfo><Documents><row></row></Documents><Document_Lines></Document_Lines></BO></BOM>")

            Dim Aduo() As String
            ' Each pair is split at '=' and both halves are trimmed. "StreetS=ShipToStreet" adds
            ' StreetS to ShipToStreet in the first table and ShipToStreet to StreetS in the
            ' second; a key already present is not added again.
            For Each PairStr As String In _strCorrespTaxAdr.Split(",")
                Aduo = PairStr.Split("=")
                If Not htCorrespTaxAdr.ContainsKey(Aduo(0).Trim) Then htCorrespTaxAdr.Add(Aduo(0).Trim, Aduo(1).Trim)
                If Not htCorrespAdrTax.ContainsKey(Aduo(1).Trim) Then htCorrespAdrTax.Add(Aduo(1).Trim, Aduo(0).Trim)
            Next
        End Sub

        ''' <summary>
        ''' Must run after any change of XMLDoc content: it re-selects the header row and rebuilds
        ''' every sub-collection. Objects taken from Lines, TaxExtension and the others before a
        ''' reload keep pointing to nodes that are no longer in the document.
        ''' </summary>
        Public Sub InitObjetsFromXML()
            _DocNodes = XMLDoc.SelectSingleNode("/BOM/BO/Documents/row")
            InitSousObjets()
        End Sub

        ''' <summary>
        ''' Order matters because each collection's base constructor selects its wrapper node once
        ''' by XPath, so a missing wrapper is appended under /BOM/BO before the object that uses it
        ''' is built. Document_LinesAdditionalExpenses must exist before Lines, whose constructor
        ''' builds the line expenses. AddressExtension must exist before TaxExtension, whose
        ''' constructor builds the address collection. Documents/row and Document_Lines are not
        ''' created here, so loaded XML must already contain them.
        ''' </summary>
        Private Sub InitSousObjets()
            UserFields = New clsEnteteUserFields(Me)
            If XMLDoc.SelectSingleNode("/BOM/BO/DocumentsAdditionalExpenses") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(Xml.XmlNodeType.Element, "DocumentsAdditionalExpenses", ""))
            Expenses = New clsAdditionalExpenses(Me)
            If XMLDoc.SelectSingleNode("/BOM/BO/Document_LinesAdditionalExpenses") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(Xml.XmlNodeType.Element, "Document_LinesAdditionalExpenses", ""))
            Lines = New clsDocumentLines(Me)
            If XMLDoc.SelectSingleNode("/BOM/BO/TaxExtension") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(Xml.XmlNodeType.Element, "TaxExtension", ""))
            If XMLDoc.SelectSingleNode("/BOM/BO/AddressExtension") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(Xml.XmlNodeType.Element, "AddressExtension", ""))
            TaxExtension = New clsTaxExtension(Me)
            If XMLDoc.SelectSingleNode("/BOM/BO/BatchNumbers") Is Nothing Then XMLDoc.SelectSingleNode("/BOM/BO").AppendChild(XMLDoc.CreateNode(Xml.XmlNodeType.Element, "BatchNumbers", ""))
            Lines_BatchNumbers = New clsGlobalBatchNumbers(Me)
            ' Lines is built before the batch wrapper, so it is handed the new one here.
            Lines.GlobalBatchNumbers = Lines_BatchNumbers
        End Sub

        ''' <summary>
        ''' Releases only the COM object held for GetByKey and Cancel; the COM objects made inside
        ''' Add, Update and VerifUpdate are released by those methods.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If oDoc IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(oDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oDoc)
                oDoc = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Writes a header field as text, converting it first when pVal is not blank. A blank value
        ''' skips all conversion and is stored as given, spaces included. When either flag is set, a
        ''' non-U_ name with a non-blank value is typed by reflection on IDocuments, so the name
        ''' must be a property of that interface or GetProperty returns Nothing and the call fails.
        ''' The element is created under the header row when absent; otherwise its text is replaced.
        ''' </summary>
        Public Sub SetProp(ByVal pProperty As String, ByVal pVal As String, Optional ByVal pTranslateEnum As Boolean = True, Optional ByVal pReformatDate As Boolean = True)
            Dim DocProp As Xml.XmlNode = _DocNodes.Item(pProperty)
            ' Static locals in an instance method belong to that instance, so each clsDocument
            ' keeps its own recordset, SBObob bridge and type cache for its lifetime. The SBObob
            ' is created the first time this method runs.
            Static rsFieldTypes As SAPbobsCOM.Recordset = Nothing
            Static SBObob As SAPbobsCOM.SBObob = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
            Static htTypesOfFields As Hashtable = Nothing

            Select Case pVal.Trim
                Case ""
                Case Else
                    If pReformatDate AndAlso pProperty.StartsWith("U_") Then
                        'UDF
                        If htTypesOfFields Is Nothing Then htTypesOfFields = New Hashtable
                        ' Field types are cached by name. The first U_ field queries a recordset
                        ' on OQUT with WHERE 1=2, which returns no rows but still exposes the
                        ' column definitions, and later names read their type from that same
                        ' recordset.
                        If Not htTypesOfFields.ContainsKey(pProperty) Then
                            If rsFieldTypes Is Nothing Then
                                rsFieldTypes = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                                rsFieldTypes.DoQuery("SELECT * FROM OQUT WHERE 1=2")
                            End If
                            htTypesOfFields.Add(pProperty, rsFieldTypes.Fields.Item(pProperty).Type)
                        End If
                        ' A date equal to 1899-12-30 or to Date's default value is stored empty,
                        ' and any other date is reformatted by Date2Str. A value that cannot be
                        ' converted to Date makes CType throw.
                        If pReformatDate AndAlso htTypesOfFields(pProperty) = SAPbobsCOM.BoFieldTypes.db_Date Then
                            'UDF de type DATE
                            If CType(pVal, Date) = DateSerial(1899, 12, 30) OrElse CType(pVal, Date) = Nothing Then
                                pVal = ""
                            Else
                                pVal = Date2Str(CType(pVal, Date))
                            End If
                        End If
                    ElseIf pTranslateEnum AndAlso Not pProperty.StartsWith("U_") AndAlso IDoc.GetProperty(pProperty).PropertyType.Name.EndsWith("Enum") Then
                        'on reconvertie la valeur de la EnumValue en valeur de la table, pour pouvoir traiter le champ dans l'import via SBObob
                        Dim EnumType As Type = Type.GetType("SAPbobsCOM." & IDoc.GetProperty(pProperty).PropertyType.Name & ",Interop.SAPbobsCOM", False, True)
                        ' EnumType is looked up by name in the Interop.SAPbobsCOM assembly,
                        ' case-insensitively and without throwing. ConvertValidValueToEnumValue
                        ' turns the stored database value into the enum's integer, and
                        ' Enum.GetName turns that integer into the member name written to the XML.
                        ' If the conversion throws, pVal is read as the integer itself: "1" is
                        ' stored as the name of the member whose value is 1. A value that is
                        ' neither makes CInt raise.
                        Try
                            pVal = System.Enum.GetName(EnumType, SBObob.ConvertValidValueToEnumValue(IDoc.GetProperty(pProperty).PropertyType.Name, pVal))
                        Catch ex As Exception
                            AddLog("XMLHelper.clsDocument.SetProp(" & pProperty & "," & pVal & ") : ConvertValidValueToEnumValue a échoué, on considère que c'est une EnumValue qui a été transmise ; pour de meilleurs performance, systématiquement envoyer la valeur présente en base et non la valeur de la EnumValue. (" & ex.Message & ")", AddLogLevel.Error)
                            pVal = System.Enum.GetName(EnumType, CInt(pVal))
                        End Try
                    ElseIf pReformatDate AndAlso IDoc.GetProperty(pProperty).PropertyType.Name = "DateTime" Then
                        'champ normal de type DATE
                        Dim sDate As String = pVal
                        ' A string that IsDate rejects is retried wrapped in # signs, the VB
                        ' date-literal form. If both forms fail, the field is stored empty instead
                        ' of raising.
                        If Not IsDate(sDate) Then sDate = "#" & sDate & "#"
                        If IsDate(sDate) Then
                            If CType(sDate, Date) = DateSerial(1899, 12, 30) OrElse CType(sDate, Date) = Nothing Then
                                pVal = ""
                            Else
                                pVal = Date2Str(CType(sDate, Date))
                            End If
                        Else
                            pVal = ""
                        End If
                    End If
            End Select

            ' The possibly converted pVal is what gets written, so an enum name or a reformatted
            ' date replaces the text the caller passed.
            If DocProp Is Nothing Then
                DocProp = XMLDoc.CreateNode(Xml.XmlNodeType.Element, pProperty, "")
                DocProp.InnerText = pVal
                _DocNodes.AppendChild(DocProp)
            Else
                DocProp.InnerText = pVal
            End If
        End Sub

        ''' <summary>
        ''' Reads a header field as HTML-decoded text, or an empty string when the element is
        ''' absent. For enum properties of IDocuments, when pTranslateEnum is set, the stored member
        ''' name is parsed back to the enum and the function returns its numeric value as text.
        ''' Enum.Parse throws on an empty or unknown name, so an absent enum field raises rather
        ''' than returning an empty string.
        ''' </summary>
        Public Function GetProp(ByVal pProperty As String, Optional ByVal pTranslateEnum As Boolean = True) As String
            Dim DocProp As Xml.XmlNode = _DocNodes.Item(pProperty)

            If DocProp Is Nothing Then
                GetProp = ""
            Else
                GetProp = Web.HttpUtility.HtmlDecode(DocProp.InnerText)
            End If

            If pTranslateEnum AndAlso Not pProperty.StartsWith("U_") AndAlso IDoc.GetProperty(pProperty).PropertyType.Name.EndsWith("Enum") Then
                'on convertie la valeur de la table en valeur de la EnumValue
                Dim EnumType As Type = Type.GetType("SAPbobsCOM." & IDoc.GetProperty(pProperty).PropertyType.Name & ",Interop.SAPbobsCOM", False, True)
                GetProp = System.Enum.Parse(EnumType, GetProp)
            End If
        End Function

        ''' <summary>
        ''' True when the header row has a direct child element of that name, even if its text is
        ''' empty.
        ''' </summary>
        Public Function PropExists(ByVal pProperty As String) As Boolean
            Return (_DocNodes.Item(pProperty) IsNot Nothing)
        End Function

        Public Sub RemoveProp(ByVal pProperty As String)
            If PropExists(pProperty) Then _DocNodes.RemoveChild(_DocNodes.Item(pProperty))
        End Sub

        ''' <summary>
        ''' Unlike GetAsXML, which returns InnerXml unchanged, this passes the XML through
        ''' StrCleanInnerXML first.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return StrCleanInnerXML(XMLDoc.InnerXml, False)
        End Function

        ''' <summary>
        ''' Returns True as soon as any of the fourteen address fields exists in the current
        ''' TaxExtension row. When no row is current, PropExists selects row 0 first; on an empty
        ''' collection that adds a row to both TaxExtension and AddressExtension.
        ''' </summary>
        Private Function UseRDR12() As Boolean
            UseRDR12 = False
            Dim AddressFieldNames As String = "StreetS, BlockS, BuildingS, CityS, ZipCodeS, StateS, CountryS, StreetB, BlockB, BuildingB, CityB, ZipCodeB, StateB, CountryB".Replace(" ", "")
            For Each AddressFieldName As String In AddressFieldNames.Split(",")
                If TaxExtension.PropExists(AddressFieldName) Then
                    Return True
                End If
            Next
        End Function

        ''' <summary>
        ''' DocTaxProp is passed ByRef from a COM property, so VB copies the property into a
        ''' temporary and writes it back after the call. Setting it here therefore changes the DI
        ''' API object. Returns True only when the value differed, which is how VerifUpdate learns
        ''' it must call Doc.Update.
        ''' </summary>
        Private Function CheckAndUpdateTaxExtensionField(ByRef DocTaxProp As Object, Val As String) As Boolean
            If DocTaxProp <> Val Then
                DocTaxProp = Val
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Runs after a successful Update. It reads the saved document back from the database,
        ''' compares its TaxExtension address fields and line quantities with the XML, writes any
        ''' differences and saves again. Lines are matched by position: line i of the saved document
        ''' is compared with row i of Lines, so the XML rows must be in the saved order. Throws,
        ''' after releasing the object, when the corrective update fails.
        ''' </summary>
        Private Sub VerifUpdate()
            Dim DocEntry As Integer
            Dim DocEntrySAP As String
            Dim NeedUpdate As Boolean = False

            DocEntrySAP = GetProp("DocEntry")
            ' IIf evaluates both branches, so xVal runs even on an empty string. Its result is
            ' used only when DocEntrySAP is not blank; otherwise the key remembered by GetByKey is
            ' used.
            DocEntry = IIf(DocEntrySAP.Trim <> "", xVal(DocEntrySAP), _DocEntry)

            Dim Doc As SAPbobsCOM.Documents = SBOcomp.GetBusinessObject(DocType)
            ' The comparisons below read whatever this load puts into Doc. The address block runs
            ' only when UseRDR12 finds address fields in the XML, and each comparison writes the
            ' XML value onto Doc.TaxExtension when the two differ.
            Doc.GetByKey(DocEntry)

            'Test des adresses pour correction éventuelle (un bug au niveau de DIAPI1000000 fait que les adresses ne sont pas toujours bien instanciées)
            If UseRDR12() Then
                'Mise à jour de l'adresse
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.StreetS, TaxExtension.GetProp("StreetS")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.BlockS, TaxExtension.GetProp("BlockS")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.CityS, TaxExtension.GetProp("CityS")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.ZipCodeS, TaxExtension.GetProp("ZipCodeS")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.StateS, TaxExtension.GetProp("StateS")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.CountryS, TaxExtension.GetProp("CountryS")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.StreetB, TaxExtension.GetProp("StreetB")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.BlockB, TaxExtension.GetProp("BlockB")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.CityB, TaxExtension.GetProp("CityB")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.ZipCodeB, TaxExtension.GetProp("ZipCodeB")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.StateB, TaxExtension.GetProp("StateB")) Then NeedUpdate = True
                If CheckAndUpdateTaxExtensionField(Doc.TaxExtension.CountryB, TaxExtension.GetProp("CountryB")) Then NeedUpdate = True
            End If

            ' Loops over the saved document's line count, not the XML's, and moves both cursors to
            ' the same index.
            For i = 0 To Doc.Lines.Count - 1
                Doc.Lines.SetCurrentLine(i)
                Lines.SetCurrentLine(i)
                ' The XML text goes through xVal before the comparison; any difference copies that
                ' value onto the saved line and marks an update.
                If Doc.Lines.Quantity <> xVal(Lines.GetProp("Quantity")) Then
                    Doc.Lines.Quantity = xVal(Lines.GetProp("Quantity"))
                    NeedUpdate = True
                End If
            Next

            If NeedUpdate Then
                AddLog(My.Application.Info.ProductName & " : SBOTools : XMLHelper.clsDocument : VerifUpdate : Adresses ou quantités incorrectes. Correction automatique.", AddLogLevel.Warning)
                ' A non-zero DI API code means the correction failed; SBOcomp's last error text is
                ' put into the message shown to the user.
                If Doc.Update <> 0 Then
                    If System.Runtime.InteropServices.Marshal.IsComObject(Doc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Doc)
                    Throw New Exception("Document enregistré, mais adresses ou quantités incorrectes et la correction automatique a échouée !" & vbCrLf & _
                                        "Veuillez corriger manuellement l'adresse dans SAP Business One." & vbCrLf & vbCrLf &
                                        "Détail=" & SBOcomp.GetLastErrorDescription)
                End If
            End If
            If System.Runtime.InteropServices.Marshal.IsComObject(Doc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Doc)
        End Sub


        'Entete
        Public Property Series As Integer
            Get
                Return xVal(Me.GetProp("Series"))
            End Get
            Set(ByVal value As Integer)
                ' Str puts a leading space before non-negative numbers, so Series 12 is stored as
                ' " 12". That value is not blank, so it also goes through the reflection type
                ' check in SetProp.
                SetProp("Series", Str(value))
            End Set
        End Property

        Public Property SeriesString As String
            Get
                Return Me.GetProp("SeriesString")
            End Get
            Set(ByVal value As String)
                SetProp("SeriesString", value)
            End Set
        End Property

        Public Property AttachmentEntry As Integer
            Get
                Return xVal(GetProp("AttachmentEntry"))
            End Get
            Set(value As Integer)
                SetProp("AttachmentEntry", Str(value))
            End Set
        End Property

        ''' <summary>
        ''' Returns DocType as an integer. The setter changes both the type used by later DI API
        ''' calls and the object code inside the XML, without reloading anything.
        ''' </summary>
        Public Property DocObjectCode As Integer
            Get
                Return DocType
            End Get
            Set(value As Integer)
                DocType = value
                XMLDoc.SelectSingleNode("/BOM/BO/AdmInfo/Object").InnerText = value.ToString
            End Set
        End Property

        ''' <summary>
        ''' Loads an existing document into this object. On success the DI API export is read as XML
        ''' in export-import mode, the previous export type is restored, the key is remembered for
        ''' VerifUpdate and every sub-collection is rebuilt. On failure, oDoc is released and set to
        ''' Nothing, and XMLDoc keeps its previous content.
        ''' </summary>
        Public Function GetByKey(ByVal pDocEntry As Integer) As Boolean
            ' oDoc is kept for Cancel and released in Dispose; a second call releases and replaces it.
            If oDoc IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(oDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oDoc)
            oDoc = SBOcomp.GetBusinessObject(DocType)
            GetByKey = oDoc.GetByKey(pDocEntry)
            If GetByKey Then
                Dim BOTExport As SAPbobsCOM.BoXmlExportTypes
                BOTExport = SBOcomp.XmlExportType
                ' Export-import mode is set only around GetAsXML. XMLAsString is set to True and
                ' left that way, which also makes LoadFromXML treat its argument as an XML string
                ' afterwards.
                SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
                SBOcomp.XMLAsString = True
                XMLDoc.LoadXml(StrCleanInnerXML(oDoc.GetAsXML, False))
                SBOcomp.XmlExportType = BOTExport
                _DocEntry = pDocEntry
                Me.InitObjetsFromXML()
            Else
                If System.Runtime.InteropServices.Marshal.IsComObject(oDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oDoc)
                oDoc = Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns -1 when no document has been loaded with GetByKey; otherwise returns the DI API
        ''' code of Cancel on the loaded object, 0 on success.
        ''' </summary>
        Public Function Cancel() As Integer
            If oDoc Is Nothing Then Return -1
            Return oDoc.Cancel
        End Function

        ''' <summary>
        ''' Creates a new document from the XML. The returned Integer is the Boolean error flag
        ''' converted by VB: 0 when everything succeeded, -1 when the add failed or, in two-pass
        ''' mode, when the follow-up update failed. The DI API error code itself is not returned.
        ''' Unlike Update, Add does not run VerifUpdate, and it leaves SBOcomp.XmlExportType set to
        ''' export-import mode.
        ''' </summary>
        Public Function Add() As Integer
            Dim NewDoc As SAPbobsCOM.Documents, DocXML As Xml.XmlDocument
            Dim Err As Boolean
            SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
            NewDoc = SBOcomp.GetBusinessObject(DocType)
            SBOcomp.XMLAsString = True
            ' Clean works on this clone, so XMLDoc keeps its empty elements for the second pass.
            DocXML = XMLDoc.Clone
            If SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE Then Clean(DocXML.DocumentElement)
            NewDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(DocXML.InnerXml))
            Err = (NewDoc.Add <> 0)
            ' The fallback runs only when the failure came with no error text or with text
            ' containing "Erreur interne"; a specific error message is logged and returned without
            ' a retry. The retry builds the object from XMLDoc itself, not from the cleaned clone,
            ' so in two-pass mode this route sends the empty elements too.
            If Err AndAlso (SBOcomp.GetLastErrorDescription = "" OrElse SBOcomp.GetLastErrorDescription.Contains("Erreur interne")) Then
                AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Add : Echec d'enregistrement avec NewDoc.Browser.ReadXml+Add sans message d'erreur en retour. -> Tentative avec GetBusinessObjectFromXML", AddLogLevel.Warning)
                SBOcomp.XMLAsString = True
                If System.Runtime.InteropServices.Marshal.IsComObject(NewDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NewDoc)
                NewDoc = SBOcomp.GetBusinessObjectFromXML(StrCleanInnerXMLForDIAPI(XMLDoc.InnerXml), 0)
                Err = (NewDoc.Add <> 0)
            End If
            If Err Then AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Add failed : " & SBOcomp.GetLastErrorDescription, AddLogLevel.Error)
            ' In two-pass mode the new key is read back, and the full XML, including the elements
            ' Clean removed, is applied to the saved document as an update.
            If SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE AndAlso Not Err AndAlso NewDoc.GetByKey(SBOcomp.GetNewObjectKey) Then
                '27/04/2015 : En deux fois à cause de bug DIAPI lors d'un ADD
                NewDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(XMLDoc.InnerXml))
                Err = (NewDoc.Update <> 0)
                If Err Then AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update failed : " & SBOcomp.GetLastErrorDescription, AddLogLevel.Error)
            End If
            If System.Runtime.InteropServices.Marshal.IsComObject(NewDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NewDoc)
            Return Err
        End Function


        ''' <summary>
        ''' Removes, at any depth below Node, every element whose only child is a text node with
        ''' empty text; elements with no child at all are recursed into and kept. After a removal
        ''' the scan restarts on the same node, because ChildNodes changed under the For Each. A
        ''' node with many empty fields is therefore rescanned from its first child after each
        ''' removal.
        ''' </summary>
        Private Sub Clean(ByRef Node As Xml.XmlNode)
            For Each ChildNodeTmp As Xml.XmlNode In Node.ChildNodes
                If ChildNodeTmp.ChildNodes.Count = 1 AndAlso ChildNodeTmp.FirstChild.NodeType = Xml.XmlNodeType.Text Then
                    If ChildNodeTmp.InnerText = "" Then
                        Node.RemoveChild(ChildNodeTmp)
                        Clean(Node)
                        Exit For
                    End If
                Else
                    Clean(ChildNodeTmp)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The current XMLAsString setting of SBOcomp decides whether pXML is XML text or a file
        ''' path. GetByKey, Add and Update all set it to True.
        ''' </summary>
        Public Sub LoadFromXML(ByVal pXML As String)
            If SBOcomp.XMLAsString Then
                LoadFromXMLString(pXML)
            Else
                LoadFromXMLFile(pXML)
            End If
        End Sub

        ''' <summary>
        ''' Passes the text through StrCleanInnerXML before parsing, then rebuilds the header
        ''' pointer and all sub-collections.
        ''' </summary>
        Public Sub LoadFromXMLString(ByVal pXMLString As String)
            XMLDoc.LoadXml(StrCleanInnerXML(pXMLString, False))
            Me.InitObjetsFromXML()
        End Sub

        ''' <summary>
        ''' Loads from a path without the StrCleanInnerXML step used for strings, then rebuilds the
        ''' header pointer and all sub-collections.
        ''' </summary>
        Public Sub LoadFromXMLFile(ByVal pFile As String)
            XMLDoc.Load(pFile)
            Me.InitObjetsFromXML()
        End Sub

        ''' <summary>
        ''' Updates the document described by the XML and returns the DI API code, 0 on success. Any
        ''' failure is logged and returned at once, before VerifUpdate. When the last write
        ''' succeeded, VerifUpdate then rereads the document and may save it once more, and it
        ''' throws if that correction fails.
        ''' </summary>
        Public Function Update(Optional pAutoVerif As Boolean = True) As Integer
            Dim NewDoc As SAPbobsCOM.Documents, DocXML As Xml.XmlDocument

            SBOcomp.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
            NewDoc = SBOcomp.GetBusinessObject(DocType)
            SBOcomp.XMLAsString = True
            DocXML = XMLDoc.Clone
            If SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE Then Clean(DocXML.DocumentElement)
            ' The first attempt runs UpdateFromXML on the clone, which has had its empty elements
            ' removed in two-pass mode.
            Update = NewDoc.UpdateFromXML(StrCleanInnerXMLForDIAPI(DocXML.InnerXml))
            If Update <> 0 Then
                ' Retries once, through Browser.ReadXml and Update on a new object, only when the
                ' DI API gave no error text or an "Erreur interne" message. A specific error is
                ' kept and reported as is.
                If SBOcomp.GetLastErrorDescription = "" OrElse SBOcomp.GetLastErrorDescription.Contains("Erreur interne") Then
                    'l'erreur n'a pas été retourné, on va refaire une tentative avec Browser.ReadXML+Update
                    AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update : Echec d'enregistrement avec NewDoc.UpdateFromXML sans message d'erreur en retour. -> Tentative avec NewDoc.Browser.ReadXML+Update", AddLogLevel.Warning)
                    If System.Runtime.InteropServices.Marshal.IsComObject(NewDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NewDoc)
                    NewDoc = SBOcomp.GetBusinessObject(DocType)
                    SBOcomp.XMLAsString = True
                    NewDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(DocXML.InnerXml))
                    Update = NewDoc.Update
                End If
            End If
            If Update <> 0 Then
                'Arrêt direct si échec ET avant la correction du bug avec AddressExtension car un échec probable
                '  empêcherait de détecter la raison exacte de l'erreur dans l'analyse du Retour
                AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update failed : " & SBOcomp.GetLastErrorDescription, AddLogLevel.Error)
                If System.Runtime.InteropServices.Marshal.IsComObject(NewDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NewDoc)
                Exit Function
            ElseIf SaveMode = enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE Then
                '29/04/2015 : En deux fois à cause de bug DIAPI lors d'un ADD
                Update = NewDoc.UpdateFromXML(StrCleanInnerXMLForDIAPI(XMLDoc.InnerXml))
                If Update <> 0 Then
                    If SBOcomp.GetLastErrorDescription = "" OrElse SBOcomp.GetLastErrorDescription.Contains("Erreur interne") Then
                        'l'erreur n'a pas été retourné, on va refaire une tentative avec Browser.ReadXML+Update
                        AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update : Echec d'enregistrement avec NewDoc.UpdateFromXML sans message d'erreur en retour. -> Tentative avec NewDoc.Browser.ReadXML+Update", AddLogLevel.Warning)
                        If System.Runtime.InteropServices.Marshal.IsComObject(NewDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NewDoc)
                        NewDoc = SBOcomp.GetBusinessObject(DocType)
                        SBOcomp.XMLAsString = True
                        NewDoc.Browser.ReadXml(StrCleanInnerXMLForDIAPI(XMLDoc.InnerXml))
                        Update = NewDoc.Update
                    End If
                End If
                If Update <> 0 Then
                    'Arrêt direct si échec ET avant la correction du bug avec AddressExtension car un échec probable
                    '  empêcherait de détecter la raison exacte de l'erreur dans l'analyse du Retour
                    AddLog(My.Application.Info.ProductName & " : XMLHelper.clsDocument.Update failed : " & SBOcomp.GetLastErrorDescription, AddLogLevel.Error)
                    If System.Runtime.InteropServices.Marshal.IsComObject(NewDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NewDoc)
                    Exit Function
                End If
            End If

            If System.Runtime.InteropServices.Marshal.IsComObject(NewDoc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(NewDoc)
            ' VerifUpdate runs only after NewDoc is released and only when the last write returned
            ' 0.
            If Update = 0 Then VerifUpdate()
        End Function

        ''' <summary>
        ''' Returns the raw InnerXml, without the StrCleanInnerXML pass that ToString applies.
        ''' </summary>
        Public Function GetAsXML() As String
            Return XMLDoc.InnerXml
        End Function
    End Class

    ''' <summary>
    ''' Thin access to header user fields. Both methods go through clsDocument.SetProp and GetProp
    ''' with the default flags, so a U_ date is reformatted on write. A name without the U_ prefix
    ''' is handled like any header property.
    ''' </summary>
    Public Class clsEnteteUserFields
        Private ReadOnly Entete As clsDocument
        Public Sub New(ByVal pEntete As clsDocument)
            Entete = pEntete
        End Sub

        Public Sub SetField(ByVal pUserFieldName As String, ByVal pVal As String)
            Entete.SetProp(pUserFieldName, pVal)
        End Sub

        Public Function GetField(ByVal pUserFieldName As String) As String
            Return Entete.GetProp(pUserFieldName)
        End Function
    End Class

    ''' <summary>
    ''' Base for every row collection. It holds the wrapper node selected once at construction, plus
    ''' a current row and its index, and it reads and writes fields as child elements of that row.
    ''' Only child elements named row are counted and searched, while moves and inserts by index use
    ''' all child nodes of the wrapper. Reads and writes with no current row first select row 0,
    ''' which adds an empty row when there are none, so merely reading a field can grow the XML by
    ''' one row.
    ''' </summary>
    Public MustInherit Class clsObjectWithRows
        Protected ReadOnly Doc As clsDocument
        ''' <summary>
        ''' Nothing when the XPath matched nothing at construction, which is why clsDocument creates
        ''' the wrapper nodes before building the collections.
        ''' </summary>
        Protected _Rows As Xml.XmlNode
        ''' <summary>
        ''' Current row node. It can be Nothing after SetCurrentLine moves to an index past the end,
        ''' since XmlNodeList.Item returns Nothing there.
        ''' </summary>
        Protected _Row As Xml.XmlNode = Nothing
        ''' <summary>
        ''' Database table whose column types are read for U_ fields; the name is quoted with double
        ''' quotes in the query.
        ''' </summary>
        Protected _Table As String
        ''' <summary>
        ''' DI API interface searched by reflection to tell enum and DateTime properties apart.
        ''' </summary>
        Protected _Type As Type
        ''' <summary>
        ''' Built in the field initializer with Me, so its calls reach this instance's SetProp and
        ''' GetProp, including overrides such as the tax and address mirroring.
        ''' </summary>
        Public UserFields As New clsObjectUserFields(Me)

        ''' <summary>
        ''' Index of the current row, -1 before any row is selected.
        ''' </summary>
        Private _CurrentLine As Integer = -1
        Public Property CurrentLine As Integer
            Get
                Return _CurrentLine
            End Get
            Private Set(value As Integer)
                ' CurrentLine_Changed is raised on every assignment, even of the same value.
                ' clsDocumentLines relies on this to rebuild its line batch helper.
                _CurrentLine = value
                CurrentLine_Changed()
            End Set
        End Property

        ''' <summary>
        ''' Selects the wrapper node once. Later reloads of XMLDoc do not update _Rows, which is why
        ''' clsDocument builds new collection objects after each load.
        ''' </summary>
        Public Sub New(ByVal pDoc As clsDocument, ByVal pXPath As String, pTable As String, pType As Type)
            Doc = pDoc
            _Rows = pDoc.XMLDoc.SelectSingleNode(pXPath)
            _Table = pTable
            _Type = pType
        End Sub

        ''' <summary>
        ''' Same conversion rules as clsDocument.SetProp, but U_ types come from _Table and other
        ''' fields are checked against _Type. A non-blank non-U_ name must be a property of _Type
        ''' when either flag is set. Ordinary DateTime fields get no IsDate test and no # retry
        ''' here, so a value that is not a date makes CType throw.
        ''' </summary>
        Public Overridable Sub SetProp(ByVal pProperty As String, ByVal pVal As String, Optional ByVal pTranslateEnum As Boolean = True, Optional ByVal pReformatDate As Boolean = True)
            ' Static locals are per instance here too, and an override that calls MyBase.SetProp
            ' uses this same cache.
            Static rsFieldTypes As SAPbobsCOM.Recordset = Nothing
            Static SBObob As SAPbobsCOM.SBObob = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)
            Static htTypesOfFields As Hashtable = Nothing

            Select Case pVal.Trim
                Case ""
                Case Else
                    If pReformatDate AndAlso pProperty.StartsWith("U_") Then
                        'UDF
                        If htTypesOfFields Is Nothing Then htTypesOfFields = New Hashtable
                        If Not htTypesOfFields.ContainsKey(pProperty) Then
                            If rsFieldTypes Is Nothing Then
                                rsFieldTypes = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                                ' The first U_ field seen by this instance fixes the recordset.
                                ' WHERE 1=2 returns no rows, only the columns of _Table, such as
                                ' QUT1 for document lines.
                                rsFieldTypes.DoQuery("SELECT * FROM " & Chr(34) & _Table & Chr(34) & " WHERE 1=2")
                            End If
                            htTypesOfFields.Add(pProperty, rsFieldTypes.Fields.Item(pProperty).Type)
                        End If
                        If pReformatDate AndAlso htTypesOfFields(pProperty) = SAPbobsCOM.BoFieldTypes.db_Date Then
                            'UDF de type DATE
                            If CType(pVal, Date) = DateSerial(1899, 12, 30) OrElse CType(pVal, Date) = Nothing Then
                                pVal = ""
                            Else
                                pVal = Date2Str(CType(pVal, Date))
                            End If
                        End If
                    ElseIf pTranslateEnum AndAlso Not pProperty.StartsWith("U_") AndAlso _Type.GetProperty(pProperty).PropertyType.Name.EndsWith("Enum") Then
                        'on reconvertie la valeur de la EnumValue en valeur de la table, pour pouvoir traiter le champ dans l'import via SBObob
                        Dim EnumType As Type = Type.GetType("SAPbobsCOM." & _Type.GetProperty(pProperty).PropertyType.Name & ",Interop.SAPbobsCOM", False, True)
                        ' Same translation as for the header: SBObob turns the stored value into
                        ' an integer, then GetName gives the member name. On failure, pVal is read
                        ' as that integer directly.
                        Try
                            pVal = System.Enum.GetName(EnumType, SBObob.ConvertValidValueToEnumValue(_Type.GetProperty(pProperty).PropertyType.Name, pVal))
                        Catch ex As Exception
                            AddLog("XMLHelper.clsDocument.SetProp(" & pProperty & "," & pVal & ") : ConvertValidValueToEnumValue a échoué, on considère que c'est une EnumValue qui a été transmise ; pour de meilleurs performance, systématiquement envoyer la valeur présente en base et non la valeur de la EnumValue. (" & ex.Message & ")", AddLogLevel.Error)
                            pVal = System.Enum.GetName(EnumType, CInt(pVal))
                        End Try
                    ElseIf pReformatDate AndAlso _Type.GetProperty(pProperty).PropertyType.Name = "DateTime" Then
                        'champ normal de type DATE
                        If CType(pVal, Date) = DateSerial(1899, 12, 30) OrElse CType(pVal, Date) = Nothing Then
                            pVal = ""
                        Else
                            pVal = Date2Str(CType(pVal, Date))
                        End If
                    End If
            End Select


            ' Placed after conversion, so a conversion error leaves the rows untouched. On an
            ' empty collection, SetCurrentLine(0) adds the row that receives the field.
            If _Row Is Nothing Then SetCurrentLine(0)
            Dim DocProp As Xml.XmlNode = _Row.Item(pProperty)

            If DocProp Is Nothing Then
                DocProp = Doc.XMLDoc.CreateNode(Xml.XmlNodeType.Element, pProperty, "")
                DocProp.InnerText = pVal
                _Row.AppendChild(DocProp)
            Else
                DocProp.InnerText = pVal
            End If
        End Sub

        ''' <summary>
        ''' Returns the raw text of the field in the current row, without the HTML decoding and enum
        ''' translation done by clsDocument.GetProp. An absent field gives an empty string.
        ''' </summary>
        Public Function GetProp(ByVal pProperty As String) As String
            With Doc
                If _Row Is Nothing Then SetCurrentLine(0)
                Dim DocProp As Xml.XmlNode = _Row.Item(pProperty)

                If DocProp Is Nothing Then
                    Return ""
                Else
                    Return DocProp.InnerText
                End If
            End With
        End Function

        ''' <summary>
        ''' Like GetProp, it may add a first row when the collection is empty.
        ''' </summary>
        Public Function PropExists(ByVal pProperty As String) As Boolean
            If _Row Is Nothing Then SetCurrentLine(0)
            Return (_Row.Item(pProperty) IsNot Nothing)
        End Function

        Public Sub RemoveProp(ByVal pProperty As String)
            If _Row Is Nothing Then SetCurrentLine(0)
            If PropExists(pProperty) Then _Row.RemoveChild(_Row.Item(pProperty))
        End Sub

        ''' <summary>
        ''' Hook raised by the CurrentLine setter after each change of index; clsDocumentLines
        ''' overrides it to recreate its batch helper for the new line.
        ''' </summary>
        Public Overridable Sub CurrentLine_Changed()
            'à utiliser dans le cas où le CurrentLine change et qu'on a à faire qqchose
        End Sub

        ''' <summary>
        ''' Appends an empty row and makes it current. _Row is set directly, and the index becomes
        ''' Count - 1, so three existing rows give index 3.
        ''' </summary>
        Public Overridable Sub Add()
            _Row = Doc.XMLDoc.CreateNode(Xml.XmlNodeType.Element, "row", "")
            _Rows.AppendChild(_Row)
            CurrentLine = Me.Count - 1
        End Sub

        Public Overridable Sub Delete()
            _Rows.RemoveChild(_Row)
            ' The index is clamped to the new last row: deleting index 2 of 3 rows leaves
            ' CurrentLine at 1. Deleting the only row gives -1. The row at that index becomes the
            ' current row (this class's own SetCurrentLine, so a paired collection moves only when
            ' its own Delete runs).
            MyClass.SetCurrentLine(Min(_CurrentLine, Me.Count - 1))
        End Sub

        ''' <summary>
        ''' Counts only row children of the wrapper. Other nodes placed there do not change Count,
        ''' but they do shift the positions used by MoveCurrentLineToIndex and InsertToIndex.
        ''' </summary>
        Public Overridable Function Count() As Integer
            Return (_Rows.SelectNodes("row")).Count
        End Function

        ''' <summary>
        ''' Selects a row by index among the row children. Index 0 on an empty collection first adds
        ''' a row through the overridable Add, so paired collections both get one. Any other
        ''' out-of-range index leaves _Row Nothing while CurrentLine still takes the index.
        ''' </summary>
        Public Overridable Sub SetCurrentLine(ByVal pIndex As Integer)
            If pIndex = 0 AndAlso Me.Count = 0 Then Me.Add()
            _Row = _Rows.SelectNodes("row").Item(pIndex)
            CurrentLine = pIndex
        End Sub

        ''' <summary>
        ''' Scans the rows in order and selects the first one whose pFieldName text equals
        ''' pFieldValue exactly: case-sensitive, with no trimming. Rows without that field are
        ''' skipped. A found row is selected through the overridable SetCurrentLine, so paired
        ''' collections follow. With no match the method returns False, or throws when
        ''' pExceptionIfNotFound is set. That "Not found" exception, like any other error, is caught
        ''' below and rethrown wrapped with the field, value and stack trace.
        ''' </summary>
        Public Overridable Function SetCurrentLineByField(ByVal pFieldName As String, ByVal pFieldValue As String, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            Dim i, l As Integer, Trouve As Boolean = False
            i = 0
            Try
                l = Me.Count
                While i < l AndAlso Not Trouve
                    ' SelectNodes runs again for each row visited, so the scan costs one XPath
                    ' evaluation per row.
                    Dim xn As Xml.XmlNode = _Rows.SelectNodes("row").Item(i).Item(pFieldName)
                    If xn IsNot Nothing Then Trouve = (xn.InnerText = pFieldValue)
                    If Not Trouve Then i += 1
                End While
                If Trouve Then
                    SetCurrentLine(i)
                    Return True
                ElseIf pExceptionIfNotFound Then
                    Throw New Exception("Not found")
                Else
                    Return False
                End If
            Catch Ex As Exception
                Throw New Exception(pFieldName & " " & pFieldValue & " not found : " & Ex.Message & Ex.StackTrace, Ex)
            End Try
        End Function

        ''' <summary>
        ''' Same scan as SetCurrentLineByField, but a row matches only when both fields exist and
        ''' both texts match. A row where the first field matches and the second does not is
        ''' skipped, and the scan goes on.
        ''' </summary>
        Public Overridable Function SetCurrentLineBy2Fields(ByVal pField1Name As String, ByVal pField1Value As String, ByVal pField2Name As String, ByVal pField2Value As String, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            Dim i, l As Integer, Trouve As Boolean = False
            i = 0
            Try
                l = Me.Count
                While i < l AndAlso Not Trouve
                    Dim xn As Xml.XmlNode = _Rows.SelectNodes("row").Item(i).Item(pField1Name)
                    If xn IsNot Nothing Then Trouve = (xn.InnerText = pField1Value)
                    If Trouve Then
                        xn = _Rows.SelectNodes("row").Item(i).Item(pField2Name)
                        If xn Is Nothing Then
                            Trouve = False
                        Else
                            Trouve = (xn.InnerText = pField2Value)
                        End If
                    End If
                    If Not Trouve Then i += 1
                End While
                If Trouve Then
                    SetCurrentLine(i)
                    Return True
                ElseIf pExceptionIfNotFound Then
                    Throw New Exception("Not found")
                Else
                    Return False
                End If
            Catch Ex As Exception
                Throw New Exception(pField1Name & "=" & pField1Value & " + " & pField2Name & "=" & pField2Value & "  not found : " & Ex.Message & Ex.StackTrace, Ex)
            End Try
        End Function

        Public Overridable Sub MoveCurrentLineToIndex(ByVal pIndex As Integer)
            ' Indexes count all child nodes of the container. Moving the row at 2 to 0 turns A,B,C
            ' into C,A,B; moving the row at 0 to 2 turns it into B,C,A.
            ' Moving down, the row goes before the one after the target, since it leaves its own place.
            _Rows.InsertBefore(_Rows.ChildNodes.Item(_CurrentLine), _Rows.ChildNodes.Item(If(pIndex > _CurrentLine, pIndex + 1, pIndex)))
            ' Only the index changes here; _Row already refers to the moved node, which stays
            ' current.
            CurrentLine = pIndex
        End Sub

        ''' <summary>
        ''' Creates an empty row before the child node now at pIndex and makes it current. When
        ''' pIndex equals the number of child nodes, Item returns Nothing and InsertBefore appends
        ''' at the end, so index 3 with rows A,B,C gives A,B,C,new.
        ''' </summary>
        Public Overridable Sub InsertToIndex(ByVal pIndex As Integer)
            _Row = Doc.XMLDoc.CreateNode(Xml.XmlNodeType.Element, "row", "")
            _Rows.InsertBefore(_Row, _Rows.ChildNodes.Item(pIndex))
            CurrentLine = pIndex
        End Sub

        ''' <summary>
        ''' Visits every row through the overridable SetCurrentLine and drops LineNum from each row
        ''' whose LineStatus is not bost_Close. Rows with no LineStatus read as an empty string, so
        ''' they lose LineNum too. The last row is current afterwards; an empty collection is left
        ''' unchanged.
        ''' </summary>
        Public Overridable Sub RemoveAllLineNum()
            For l = 0 To Me.Count - 1
                SetCurrentLine(l)
                If GetProp("LineStatus") <> "bost_Close" Then RemoveProp("LineNum")
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Forwards to the owning collection's SetProp and GetProp, so fields land on that collection's
    ''' current row and any override in the collection applies.
    ''' </summary>
    Public Class clsObjectUserFields
        Private ReadOnly ParentObject As clsObjectWithRows
        Public Sub New(ByVal pParentObject As clsObjectWithRows)
            ParentObject = pParentObject
        End Sub

        Public Sub SetField(ByVal pUserFieldName As String, ByVal pVal As String)
            ParentObject.SetProp(pUserFieldName, pVal)
        End Sub

        Public Function GetField(ByVal pUserFieldName As String) As String
            Return ParentObject.GetProp(pUserFieldName)
        End Function
    End Class


    ''' <summary>
    ''' Document lines under /BOM/BO/Document_Lines, with U_ types read from QUT1 and other fields
    ''' checked against IDocument_Lines. It carries the line expenses collection and a batch helper
    ''' that is replaced whenever the current line changes.
    ''' </summary>
    Public Class clsDocumentLines
        Inherits clsObjectWithRows
        Public Expenses As clsLinesAdditionalExpenses
        Public GlobalBatchNumbers As clsGlobalBatchNumbers
        Public BatchNumbers As clsLineBatchNumbers

        Public Sub New(ByVal pDoc As clsDocument)
            MyBase.New(pDoc, "/BOM/BO/Document_Lines", "QUT1", GetType(SAPbobsCOM.IDocument_Lines))
            Expenses = New clsLinesAdditionalExpenses(pDoc)
            ' At this point the document's Lines_BatchNumbers is still the one from before the
            ' rebuild, or Nothing on the first load.
            GlobalBatchNumbers = pDoc.Lines_BatchNumbers
        End Sub

        ''' <summary>
        ''' LineNum is matched as text, so it must be stored exactly as Integer.ToString writes it:
        ''' "5", not " 5".
        ''' </summary>
        Public Overloads Function SetCurrentLineByNum(ByVal LineNum As Integer, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            Return SetCurrentLineByField("LineNum", LineNum.ToString, pExceptionIfNotFound)
        End Function

        ''' <summary>
        ''' Each change of current line gets a fresh helper bound to the new index; this includes
        ''' the changes made by Add, InsertToIndex, Delete and MoveCurrentLineToIndex. The helper
        ''' starts uninitialized, so its GetProp returns empty until something is set through it.
        ''' Before the first change, BatchNumbers is Nothing.
        ''' </summary>
        Public Overrides Sub CurrentLine_Changed()
            MyBase.CurrentLine_Changed()
            BatchNumbers = New clsLineBatchNumbers(Me)
        End Sub

        ''' <summary>
        ''' Adds batch rows on behalf of one document line. The first SetProp appends a row to the
        ''' shared batch collection with BaseLineNumber set to the line's index. Later calls write
        ''' to whatever row is current in that shared collection, and GetProp reads that same shared
        ''' row once this helper has added one.
        ''' </summary>
        Public Class clsLineBatchNumbers
            Private _GlobalBatchNumbers As clsGlobalBatchNumbers
            Private _BaseLineNumber = -1
            Friend ReadOnly Property BaseLineNumber As Integer
                Get
                    Return _BaseLineNumber
                End Get
            End Property
            Private _Line As clsDocumentLines
            Protected ReadOnly Property Line As clsDocumentLines
                Get
                    Return _Line
                End Get
            End Property
            Private _Initialized As Boolean = False

            Sub New(pLine As clsDocumentLines)
                _Line = pLine
                ' Takes the batch collection from the document, not from the line collection's
                ' GlobalBatchNumbers field.
                _GlobalBatchNumbers = _Line.Doc.Lines_BatchNumbers
                ' The index is captured once, so moving the line later does not change the
                ' BaseLineNumber written by Add.
                _BaseLineNumber = _Line.CurrentLine
            End Sub

            Public Sub SetProp(ByVal pProperty As String, ByVal pVal As String, Optional ByVal pTranslateEnum As Boolean = True, Optional ByVal pReformatDate As Boolean = True)
                ' Only the first SetProp on this helper adds a row; a second batch for the same
                ' line needs an explicit Add.
                If Not _Initialized Then Add()
                _GlobalBatchNumbers.SetProp(pProperty, pVal, pTranslateEnum, pReformatDate)
            End Sub

            Public Function GetProp(ByVal pProperty As String) As String
                Return If(_Initialized = False, "", _GlobalBatchNumbers.GetProp(pProperty))
            End Function

            Public Sub Add()
                _GlobalBatchNumbers.Add()
                ' A batch row is linked to a line by the line's position index (0 for the first
                ' line), not by its LineNum.
                _GlobalBatchNumbers.SetProp("BaseLineNumber", BaseLineNumber.ToString)
                _Initialized = True
            End Sub

            Public Property BatchNumber As String
                Get
                    Return GetProp("BatchNumber")
                End Get
                Set(value As String)
                    SetProp("BatchNumber", value)
                End Set
            End Property

            Public Property Quantity As String
                Get
                    Return GetProp("Quantity")
                End Get
                Set(value As String)
                    SetProp("Quantity", value)
                End Set
            End Property

        End Class
    End Class


    ''' <summary>
    ''' Header-level expenses under DocumentsAdditionalExpenses, typed from QUT3 and
    ''' IDocumentsAdditionalExpenses, with typed wrappers for the expense code and the line total.
    ''' </summary>
    Public Class clsAdditionalExpenses
        Inherits clsObjectWithRows
        Public Sub New(ByVal pDoc As clsDocument)
            MyBase.New(pDoc, "/BOM/BO/DocumentsAdditionalExpenses", "QUT3", GetType(SAPbobsCOM.IDocumentsAdditionalExpenses))
        End Sub

        Public Overloads Function SetCurrentLineByExpenseCode(ByVal ExpenseCode As Integer, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            Return SetCurrentLineByField("ExpenseCode", ExpenseCode.ToString, pExceptionIfNotFound)
        End Function

        Public Property ExpenseCode As Integer
            Get
                Return xVal(Me.GetProp("ExpenseCode"))
            End Get
            Set(ByVal value As Integer)
                ' The Integer becomes text through VB's implicit conversion, with no leading space
                ' (5 gives "5"), so the ToString value used by SetCurrentLineByExpenseCode can
                ' match it. LineTotal instead uses Str, which gives " 12.5", with a leading space
                ' and a period as decimal separator.
                SetProp("ExpenseCode", value)
            End Set
        End Property

        Public Property LineTotal As Double
            Get
                Return xVal(Me.GetProp("LineTotal"))
            End Get
            Set(ByVal value As Double)
                SetProp("LineTotal", Str(value))
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Same shape as clsAdditionalExpenses, but over Document_LinesAdditionalExpenses, typed from
    ''' QUT2 and IDocument_LinesAdditionalExpenses. Its rows form one flat list for the whole
    ''' document, not a list nested under each line.
    ''' </summary>
    Public Class clsLinesAdditionalExpenses
        Inherits clsObjectWithRows
        Public Sub New(ByVal pDoc As clsDocument)
            MyBase.New(pDoc, "/BOM/BO/Document_LinesAdditionalExpenses", "QUT2", GetType(SAPbobsCOM.IDocument_LinesAdditionalExpenses))
        End Sub

        Public Overloads Function SetCurrentLineByExpenseCode(ByVal ExpenseCode As Integer, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            Return SetCurrentLineByField("ExpenseCode", ExpenseCode.ToString, pExceptionIfNotFound)
        End Function

        Public Property ExpenseCode As Integer
            Get
                Return xVal(Me.GetProp("ExpenseCode"))
            End Get
            Set(ByVal value As Integer)
                SetProp("ExpenseCode", value)
            End Set
        End Property

        Public Property LineTotal As Double
            Get
                Return xVal(Me.GetProp("LineTotal"))
            End Get
            Set(ByVal value As Double)
                SetProp("LineTotal", Str(value))
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Tax extension rows kept aligned with clsAddressExtension: each row operation is done on both
    ''' collections, and mapped address fields are copied across. Each operation has an overload
    ''' that takes pFromAddressExtension. True acts on this collection only, and it is what the
    ''' partner calls, which stops the two from calling each other without end; False behaves like
    ''' the plain call.
    ''' </summary>
    Public Class clsTaxExtension
        Inherits clsObjectWithRows
        ''' <summary>
        ''' Partner collection, created by this constructor and also stored as the document's
        ''' AddressExtension.
        ''' </summary>
        Dim _AddressExtension As clsAddressExtension = Nothing
        Private _htCorresp As Hashtable = Nothing

        Public Sub New(ByVal pDoc As clsDocument)
            ' U_ types for both extensions are read from QUT12.
            MyBase.New(pDoc, "/BOM/BO/TaxExtension", "QUT12", GetType(SAPbobsCOM.ITaxExtension))
            pDoc.AddressExtension = New clsAddressExtension(pDoc, Me)
            _AddressExtension = pDoc.AddressExtension
            _htCorresp = pDoc.htCorrespTaxAdr
        End Sub

        ''' <summary>
        ''' Street numbers are not stored here. A name starting with StreetNo goes to
        ''' AddressExtension as BillToStreetNo when it ends in B, in any case, and as ShipToStreetNo
        ''' otherwise. Other fields are stored, then copied to the mapped AddressExtension field
        ''' when its text differs. SetProp("CityS","X") stores X, finds ShipToCity empty and sets
        ''' it; AddressExtension then compares CityS with ShipToCity, finds X in both and stops.
        ''' </summary>
        Public Overrides Sub SetProp(ByVal pProperty As String, ByVal pVal As String, Optional ByVal pTranslateEnum As Boolean = True, Optional ByVal pReformatDate As Boolean = True)
            ' Nothing becomes an empty string so that the Trim in the base SetProp does not fail.
            If pVal Is Nothing Then pVal = ""
            If pProperty.StartsWith("StreetNo", StringComparison.CurrentCultureIgnoreCase) Then
                If pProperty.EndsWith("B", StringComparison.CurrentCultureIgnoreCase) Then
                    _AddressExtension.SetProp("BillToStreetNo", pVal, pTranslateEnum, pReformatDate)
                Else
                    _AddressExtension.SetProp("ShipToStreetNo", pVal, pTranslateEnum, pReformatDate)
                End If
            Else
                MyBase.SetProp(pProperty, pVal, pTranslateEnum, pReformatDate)

                If _htCorresp.ContainsKey(pProperty) Then
                    ' The stored text is compared, but the raw pVal is what gets sent, so the
                    ' partner applies its own conversion rules to it.
                    If _AddressExtension.GetProp(_htCorresp(pProperty)) <> MyBase.GetProp(pProperty) Then
                        _AddressExtension.SetProp(_htCorresp(pProperty), pVal, pTranslateEnum, pReformatDate)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Appends a row to both collections; the partner's Add(True) appends on its own side only.
        ''' </summary>
        Public Overrides Sub Add()
            MyBase.Add()
            _AddressExtension.Add(True)
        End Sub
        Public Overloads Sub Add(ByVal pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.Add()
            Else
                Me.Add()
            End If
        End Sub

        ''' <summary>
        ''' Removes the current row on both sides. Each side clamps its own current index, so the
        ''' two stay aligned only if they were aligned before.
        ''' </summary>
        Public Overrides Sub Delete()
            MyBase.Delete()
            _AddressExtension.Delete(True)
        End Sub
        Public Overloads Sub Delete(ByVal pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.Delete()
            Else
                Me.Delete()
            End If
        End Sub

        ''' <summary>
        ''' Moves the partner to the same index. The base call may itself add a row to both
        ''' collections when they are empty.
        ''' </summary>
        Public Overrides Sub SetCurrentLine(ByVal pIndex As Integer)
            MyBase.SetCurrentLine(pIndex)
            _AddressExtension.SetCurrentLine(pIndex, True)
        End Sub
        Public Overloads Sub SetCurrentLine(ByVal pIndex As Integer, ByVal pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.SetCurrentLine(pIndex)
            Else
                Me.SetCurrentLine(pIndex)
            End If
        End Sub

        Public Overrides Sub InsertToIndex(ByVal pIndex As Integer)
            MyBase.InsertToIndex(pIndex)
            _AddressExtension.InsertToIndex(pIndex, True)
        End Sub
        Public Overloads Sub InsertToIndex(ByVal pIndex As Integer, ByVal pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.InsertToIndex(pIndex)
            Else
                Me.InsertToIndex(pIndex)
            End If
        End Sub

        ''' <summary>
        ''' Each side moves the row at its own current index, so both must have the same current
        ''' line beforehand.
        ''' </summary>
        Public Overrides Sub MoveCurrentLineToIndex(ByVal pIndex As Integer)
            MyBase.MoveCurrentLineToIndex(pIndex)
            _AddressExtension.MoveCurrentLineToIndex(pIndex, True)
        End Sub
        Public Overloads Sub MoveCurrentLineToIndex(ByVal pIndex As Integer, ByVal pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.MoveCurrentLineToIndex(pIndex)
            Else
                Me.MoveCurrentLineToIndex(pIndex)
            End If
        End Sub

        ''' <summary>
        ''' The base loop moves both collections row by row through the overridden SetCurrentLine,
        ''' then the partner runs its own loop.
        ''' </summary>
        Public Overrides Sub RemoveAllLineNum()
            MyBase.RemoveAllLineNum()
            _AddressExtension.RemoveAllLineNum(True)
        End Sub
        Public Overloads Sub RemoveAllLineNum(ByVal pFromAddressExtension As Boolean)
            If pFromAddressExtension Then
                MyBase.RemoveAllLineNum()
            Else
                Me.RemoveAllLineNum()
            End If
        End Sub

        ''' <summary>
        ''' A found row is already mirrored by the base call, through the overridden SetCurrentLine.
        ''' The extra call also aligns the partner with this collection's current index when nothing
        ''' is found.
        ''' </summary>
        Public Overrides Function SetCurrentLineByField(ByVal pFieldName As String, ByVal pFieldValue As String, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            SetCurrentLineByField = MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            _AddressExtension.SetCurrentLine(CurrentLine, True)
        End Function
        Public Overloads Function SetCurrentLineByField(ByVal pFieldName As String, ByVal pFieldValue As String, ByVal pExceptionIfNotFound As Boolean, ByVal pFromAddressExtension As Boolean) As Boolean
            If pFromAddressExtension Then
                SetCurrentLineByField = MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            Else
                SetCurrentLineByField = Me.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            End If
        End Function

        ''' <summary>
        ''' The base search selects through the overridden SetCurrentLine, so a found row moves the
        ''' partner too; with no match, neither side moves.
        ''' </summary>
        Public Overrides Function SetCurrentLineBy2Fields(ByVal pField1Name As String, ByVal pField1Value As String, ByVal pField2Name As String, ByVal pField2Value As String, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            SetCurrentLineBy2Fields = MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
        End Function
        Public Overloads Function SetCurrentLineBy2Fields(ByVal pField1Name As String, ByVal pField1Value As String, ByVal pField2Name As String, ByVal pField2Value As String, ByVal pExceptionIfNotFound As Boolean, ByVal pFromAddressExtension As Boolean) As Boolean
            If pFromAddressExtension Then
                SetCurrentLineBy2Fields = MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            Else
                SetCurrentLineBy2Fields = Me.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            End If
        End Function

    End Class


    ''' <summary>
    ''' Mirror image of clsTaxExtension over /BOM/BO/AddressExtension. It uses htCorrespAdrTax to
    ''' copy mapped fields back to the tax side, and its pFromTaxExtension overloads act on one side
    ''' only.
    ''' </summary>
    Public Class clsAddressExtension
        Inherits clsObjectWithRows
        Dim _TaxExtension As clsTaxExtension = Nothing
        Private _htCorresp As Hashtable = Nothing

        ''' <summary>
        ''' When no partner is given, it uses the document's TaxExtension, creating one if needed. A
        ''' TaxExtension created this way builds and registers its own AddressExtension, so the
        ''' document's AddressExtension then refers to that object and not to this one.
        ''' </summary>
        Public Sub New(ByVal pDoc As clsDocument, Optional ByVal pTaxExtension As clsTaxExtension = Nothing)
            MyBase.New(pDoc, "/BOM/BO/AddressExtension", "QUT12", GetType(SAPbobsCOM.IAddressExtension))
            If pTaxExtension Is Nothing Then
                If pDoc.TaxExtension Is Nothing Then pDoc.TaxExtension = New clsTaxExtension(pDoc)
                _TaxExtension = pDoc.TaxExtension
            Else
                _TaxExtension = pTaxExtension
            End If
            _htCorresp = pDoc.htCorrespAdrTax
        End Sub

        ''' <summary>
        ''' No street-number routing on this side. A mapped name such as ShipToCity is copied to its
        ''' tax field, CityS, when the texts differ, and the tax side's own check then finds them
        ''' equal and stops.
        ''' </summary>
        Public Overrides Sub SetProp(ByVal pProperty As String, ByVal pVal As String, Optional ByVal pTranslateEnum As Boolean = True, Optional ByVal pReformatDate As Boolean = True)
            MyBase.SetProp(pProperty, pVal, pTranslateEnum, pReformatDate)

            If _htCorresp.ContainsKey(pProperty) Then
                If _TaxExtension.GetProp(_htCorresp(pProperty)) <> MyBase.GetProp(pProperty) Then
                    _TaxExtension.SetProp(_htCorresp(pProperty), pVal, pTranslateEnum, pReformatDate)
                End If
            End If
        End Sub

        Public Overrides Sub Add()
            MyBase.Add()
            _TaxExtension.Add(True)
        End Sub
        Public Overloads Sub Add(ByVal pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.Add()
            Else
                Me.Add()
            End If
        End Sub

        Public Overrides Sub Delete()
            MyBase.Delete()
            _TaxExtension.Delete(True)
        End Sub
        Public Overloads Sub Delete(ByVal pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.Delete()
            Else
                Me.Delete()
            End If
        End Sub

        ''' <summary>
        ''' Same two-way move as on the tax side; the partner is called through its True overload,
        ''' so it does not call back.
        ''' </summary>
        Public Overrides Sub SetCurrentLine(ByVal pIndex As Integer)
            MyBase.SetCurrentLine(pIndex)
            _TaxExtension.SetCurrentLine(pIndex, True)
        End Sub
        Public Overloads Sub SetCurrentLine(ByVal pIndex As Integer, ByVal pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.SetCurrentLine(pIndex)
            Else
                Me.SetCurrentLine(pIndex)
            End If
        End Sub

        Public Overrides Sub InsertToIndex(ByVal pIndex As Integer)
            MyBase.InsertToIndex(pIndex)
            _TaxExtension.InsertToIndex(pIndex, True)
        End Sub
        Public Overloads Sub InsertToIndex(ByVal pIndex As Integer, ByVal pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.InsertToIndex(pIndex)
            Else
                Me.InsertToIndex(pIndex)
            End If
        End Sub

        Public Overrides Sub MoveCurrentLineToIndex(ByVal pIndex As Integer)
            MyBase.MoveCurrentLineToIndex(pIndex)
            _TaxExtension.MoveCurrentLineToIndex(pIndex, True)
        End Sub
        Public Overloads Sub MoveCurrentLineToIndex(ByVal pIndex As Integer, ByVal pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.MoveCurrentLineToIndex(pIndex)
            Else
                Me.MoveCurrentLineToIndex(pIndex)
            End If
        End Sub

        Public Overrides Sub RemoveAllLineNum()
            MyBase.RemoveAllLineNum()
            _TaxExtension.RemoveAllLineNum(True)
        End Sub
        Public Overloads Sub RemoveAllLineNum(ByVal pFromTaxExtension As Boolean)
            If pFromTaxExtension Then
                MyBase.RemoveAllLineNum()
            Else
                Me.RemoveAllLineNum()
            End If
        End Sub

        ''' <summary>
        ''' A found row is mirrored through the overridden SetCurrentLine; the extra call aligns the
        ''' tax side with this collection's index even when nothing is found.
        ''' </summary>
        Public Overrides Function SetCurrentLineByField(ByVal pFieldName As String, ByVal pFieldValue As String, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            SetCurrentLineByField = MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            _TaxExtension.SetCurrentLine(CurrentLine, True)
        End Function
        Public Overloads Function SetCurrentLineByField(ByVal pFieldName As String, ByVal pFieldValue As String, ByVal pExceptionIfNotFound As Boolean, ByVal pFromTaxExtension As Boolean) As Boolean
            If pFromTaxExtension Then
                SetCurrentLineByField = MyBase.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            Else
                SetCurrentLineByField = Me.SetCurrentLineByField(pFieldName, pFieldValue, pExceptionIfNotFound)
            End If
        End Function

        Public Overrides Function SetCurrentLineBy2Fields(ByVal pField1Name As String, ByVal pField1Value As String, ByVal pField2Name As String, ByVal pField2Value As String, Optional ByVal pExceptionIfNotFound As Boolean = False) As Boolean
            SetCurrentLineBy2Fields = MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
        End Function
        Public Overloads Function SetCurrentLineBy2Fields(ByVal pField1Name As String, ByVal pField1Value As String, ByVal pField2Name As String, ByVal pField2Value As String, ByVal pExceptionIfNotFound As Boolean, ByVal pFromTaxExtension As Boolean) As Boolean
            If pFromTaxExtension Then
                SetCurrentLineBy2Fields = MyBase.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            Else
                SetCurrentLineBy2Fields = Me.SetCurrentLineBy2Fields(pField1Name, pField1Value, pField2Name, pField2Value, pExceptionIfNotFound)
            End If
        End Function

    End Class


    ''' <summary>
    ''' One flat list of batch rows for all lines under /BOM/BO/BatchNumbers, typed from OBTN and
    ''' IBatchNumbers. Each row's BaseLineNumber ties it to a line by index.
    ''' </summary>
    Public Class clsGlobalBatchNumbers
        Inherits clsObjectWithRows
        Public Sub New(ByVal pDoc As clsDocument)
            MyBase.New(pDoc, "/BOM/BO/BatchNumbers", "OBTN", GetType(SAPbobsCOM.IBatchNumbers))
        End Sub
    End Class

End Class
