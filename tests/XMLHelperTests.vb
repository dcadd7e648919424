Imports System.IO
Imports LorriNo
Imports LorriNo.XMLHelper
Imports Xunit

' XMLHelper's documents, saved through the DI API stand-in in a company schema of their own.
Public Class XMLHelperTests
    ''' <summary>
    ''' The field is Shared, so the schema script and the Connect call run once for the whole class,
    ''' although xUnit builds an instance per test.
    ''' </summary>
    Private Shared oComp As SAPbobsCOM.Company
    Private Const Orders As SAPbobsCOM.BoObjectTypes = SAPbobsCOM.BoObjectTypes.oOrders

    Public Sub New()
        If oComp Is Nothing Then
            Dim sRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../.."))
            ' WaitForExit holds the test until the script has prepared the LORRINO_XML company, so
            ' Connect below finds it.
            Process.Start(New ProcessStartInfo("bash", "stubs/pg.sh company LORRINO_XML") With {.UseShellExecute = False, .WorkingDirectory = sRoot}).WaitForExit()
            oComp = New SAPbobsCOM.Company With {.Server = "127.0.0.1:" & If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329"),
                                                 .CompanyDB = "LORRINO_XML", .DbUserName = "b1", .DbPassword = "b1"}
            ' Connect returns 0 on success; any other code fails the first test to be built.
            Assert.Equal(0, oComp.Connect())
        End If
        ' clsDocument reaches the database through SBOTools.SBOcomp, so it is set again for each
        ' test instance.
        SBOTools.SBOcomp = oComp
    End Sub

    ' An order: a customer, an enum given as its database value, a date, a user field; two lines with their
    ' own fields, the second with a batch; an expense; a ship-to city and street number.
    Private Shared Function NewOrder() As clsDocument
        Dim d As New clsDocument(Orders)
        d.SetProp("CardCode", "C001")
        ' "Y" is the stored value of the enum; GetAsXML shows it as tYES, and reading back after a
        ' save gives "1".
        d.SetProp("Confirmed", "Y")
        ' The dash-separated date reaches the XML as eight digits with no separators.
        d.SetProp("DocDueDate", "2027-01-31")
        d.UserFields.SetField("U_Ref", "R-1")
        d.Lines.SetProp("ItemCode", "A1")
        d.Lines.SetProp("Quantity", "2")
        d.Lines.UserFields.SetField("U_Note", "n1")
        ' Add starts a new line and makes it current, so the following SetProp and BatchNumbers
        ' calls go to the second line; its batch row gets BaseLineNumber 1.
        d.Lines.Add()
        d.Lines.SetProp("ItemCode", "B2")
        d.Lines.SetProp("Quantity", "3")
        d.Lines.BatchNumbers.BatchNumber = "LOT-B"
        d.Lines.BatchNumbers.Quantity = "3"
        d.Expenses.ExpenseCode = 1
        d.Expenses.LineTotal = 12.5
        ' Ship-to values set on TaxExtension also appear in AddressExtension as ShipToCity and
        ' ShipToStreetNo, as the next test checks.
        d.TaxExtension.SetProp("CityS", "Lyon")
        d.TaxExtension.SetProp("StreetNoS", "12")
        Return d
    End Function

    <Fact>
    Public Sub OrderBuiltInMemoryHoldsItsHeaderLinesExpenseAddressesAndBatch()
        Dim sXml As String = NewOrder().GetAsXML
        ' Each fragment is matched as an exact substring, so both element order and adjacency
        ' inside a fragment count.
        For Each s As String In {"<Object>17</Object>", "<CardCode>C001</CardCode><Confirmed>tYES</Confirmed><DocDueDate>20270131</DocDueDate><U_Ref>R-1</U_Ref>",
                                 "<row><ItemCode>A1</ItemCode><Quantity>2</Quantity><U_Note>n1</U_Note></row><row><ItemCode>B2</ItemCode><Quantity>3</Quantity></row>",
                                 "<DocumentsAdditionalExpenses><row><ExpenseCode>1</ExpenseCode><LineTotal> 12.5</LineTotal></row>",
                                 "<TaxExtension><row><CityS>Lyon</CityS></row>", "<AddressExtension><row><ShipToCity>Lyon</ShipToCity><ShipToStreetNo>12</ShipToStreetNo></row>",
                                 "<BatchNumbers><row><BaseLineNumber>1</BaseLineNumber><BatchNumber>LOT-B</BatchNumber><Quantity>3</Quantity></row>"}
            Assert.Contains(s, sXml)
        Next
    End Sub

    <Fact>
    Public Sub AddGivesANewKeyWhoseDocumentGetByKeyReadsBack()
        Dim iLast As Integer = 0
        ' Both save modes must store the same order and read it back identically.
        For Each m As clsDocument.enXmlSaveMode In {clsDocument.enXmlSaveMode.Normal_En1_Passe, clsDocument.enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE}
            Dim d As clsDocument = NewOrder(), r As New clsDocument(Orders)
            d.SaveMode = m
            Assert.Equal(0, d.Add())
            ' GetNewObjectKey gives the key as text; each Add must yield a larger key than the one
            ' before.
            Dim iKey As Integer = CInt(oComp.GetNewObjectKey)
            Assert.True(iKey > iLast)
            iLast = iKey
            Assert.True(r.GetByKey(iKey))
            ' The read-back XML equals the built XML, except that DocEntry is added as the last
            ' element of the header row.
            Assert.Equal(d.GetAsXML.Replace("</row></Documents>", "<DocEntry>" & iKey & "</DocEntry></row></Documents>"), r.GetAsXML)
            Assert.Equal("1|R-1", r.GetProp("Confirmed") & "|" & r.UserFields.GetField("U_Ref"))
        Next
    End Sub

    <Fact>
    Public Sub LoadedFromXmlTextOrFileAnUpdatedQuantityIsSavedWithNothingToCorrect()
        ' The order is added and read back, so r holds the stored XML, DocEntry included.
        Assert.Equal(0, NewOrder().Add())
        Dim iKey As Integer = CInt(oComp.GetNewObjectKey), r As New clsDocument(Orders)
        r.GetByKey(iKey)
        ' A trace listener writes to an in-memory log, which must stay empty through both loads
        ' and updates.
        Dim sFile As String = Path.GetTempFileName, log As New StringWriter, oListener As New TextWriterTraceListener(log)
        File.WriteAllText(sFile, r.GetAsXML)
        Trace.Listeners.Add(oListener)
        Try
            For Each bAsString As Boolean In {True, False}
                ' XMLAsString True makes LoadFromXML take the XML text; False makes it take the
                ' temporary file's path.
                oComp.XMLAsString = bAsString
                Dim d As New clsDocument(Orders)
                d.LoadFromXML(If(bAsString, r.GetAsXML, sFile))
                d.Lines.SetCurrentLine(1)
                ' Different quantities, 5 then 7, prove that each pass saved its own change to the
                ' second line.
                d.Lines.SetProp("Quantity", If(bAsString, "5", "7"))
                Assert.Equal(0, d.Update())
                r.GetByKey(iKey)
                r.Lines.SetCurrentLine(1)
                ' CityS still reads Lyon, so the update did not drop the ship-to data.
                Assert.Equal(If(bAsString, "5", "7") & "|Lyon", r.Lines.GetProp("Quantity") & "|" & r.TaxExtension.GetProp("CityS"))
            Next
        Finally
            Trace.Listeners.Remove(oListener)
        End Try
        oListener.Flush()
        Assert.Equal("", log.ToString)
    End Sub

    <Fact>
    Public Sub CancelCancelsTheLoadedDocumentAndRefusesWithoutOne()
        ' A document that was never loaded has nothing to cancel, so Cancel returns -1.
        Assert.Equal(-1, New clsDocument(Orders).Cancel())
        Assert.Equal(0, NewOrder().Add())
        Dim r As New clsDocument(Orders)
        r.GetByKey(CInt(oComp.GetNewObjectKey))
        ' Cancelled is absent from a freshly loaded order and only appears after the cancel is
        ' saved.
        Assert.False(r.PropExists("Cancelled"))
        Assert.Equal(0, r.Cancel())
        r.GetByKey(CInt(oComp.GetNewObjectKey))
        Assert.Equal(SAPbobsCOM.BoYesNoEnum.tYES, CType(r.GetProp("Cancelled"), SAPbobsCOM.BoYesNoEnum))
    End Sub

    <Fact>
    Public Sub LineNavigationFindsMovesInsertsAndDeletesRowsAndKeepsAddressesInStep()
        Dim d As New clsDocument(Orders), L As clsDocumentLines = d.Lines
        ' Rows lists each line as its ItemCode followed by its LineNum, if any: a line with no
        ' LineNum shows its code alone.
        Dim Rows As Func(Of String) = Function() String.Join(",", d.XMLDoc.SelectNodes("//Document_Lines/row").Cast(Of Xml.XmlNode).Select(Function(n) n.Item("ItemCode")?.InnerText & n.Item("LineNum")?.InnerText))
        For i As Integer = 0 To 2
            If i > 0 Then L.Add()
            L.SetProp("ItemCode", "ABC".Substring(i, 1))
            L.SetProp("LineNum", i.ToString)
        Next
        L.SetCurrentLine(0)
        L.SetProp("LineStatus", "bost_Close")

        Assert.True(L.SetCurrentLineByField("ItemCode", "B"))
        Assert.Equal(1, L.CurrentLine)
        Assert.False(L.SetCurrentLineByField("ItemCode", "Z"))
        ' The overload with True throws instead of returning False; its message names the field
        ' and the value.
        Assert.StartsWith("ItemCode Z not found : Not found", Assert.Throws(Of Exception)(Function() L.SetCurrentLineByField("ItemCode", "Z", True)).Message)
        ' Both fields must match on the same row: C has LineNum 2, not 0.
        Assert.False(L.SetCurrentLineBy2Fields("ItemCode", "C", "LineNum", "0"))
        Assert.True(L.SetCurrentLineBy2Fields("ItemCode", "C", "LineNum", "2"))
        ' Moving C to index 0 shifts A and B down without changing their LineNum.
        L.MoveCurrentLineToIndex(0)
        Assert.Equal("C2,A0,B1", Rows())
        ' InsertToIndex puts an empty line at index 1 and makes it current, so D is written there,
        ' with no LineNum.
        L.InsertToIndex(1)
        L.SetProp("ItemCode", "D")
        Assert.Equal("C2,D,A0,B1", Rows())
        L.SetCurrentLine(3)
        ' Deleting the last line (index 3) leaves the current line at 2, the new last index.
        L.Delete()
        Assert.Equal("C2,D,A0|2", Rows() & "|" & L.CurrentLine)
        ' Only A keeps its LineNum; it is the line whose LineStatus was set to closed.
        L.RemoveAllLineNum()
        Assert.Equal("C,D,A0", Rows())

        d.TaxExtension.Add()
        d.AddressExtension.InsertToIndex(0)
        d.AddressExtension.SetProp("ShipToCity", "Paris")
        Assert.Equal("2|0|Paris", d.TaxExtension.Count & "|" & d.TaxExtension.CurrentLine & "|" & d.TaxExtension.GetProp("CityS"))
    End Sub

    <Fact>
    Public Sub AfterADeleteTheRowNowAtTheCurrentLineIsReadAndWritten()
        Dim d As New clsDocument(Orders), L As clsDocumentLines = d.Lines
        For i As Integer = 0 To 2
            If i > 0 Then L.Add()
            L.SetProp("ItemCode", "ABC".Substring(i, 1))
        Next
        ' The middle line B is removed and the current index stays 1, so C is now current.
        L.SetCurrentLine(1)
        L.Delete()
        L.SetProp("Quantity", "4")
        ' XPath positions count from 1, so row[2] is the line at index 1; the quantity landed on
        ' C.
        Assert.Equal("1|C|4", L.CurrentLine & "|" & L.GetProp("ItemCode") & "|" & d.XMLDoc.SelectSingleNode("//Document_Lines/row[2]/Quantity")?.InnerText)
    End Sub

    <Fact>
    Public Sub TwoPassSaveDropsOnlyEmptyValuesFromItsFirstPass()
        Dim d As clsDocument = NewOrder(), r As New clsDocument(Orders)
        ' The date is set to an empty value, which the single-pass Add passes on as is.
        d.SetProp("DocDueDate", "")
        ' One pass: the empty date reaches the DI API's Add, which refuses it.
        Assert.Equal(-1, d.Add())
        ' The DI API's error description names the refused field in square brackets.
        Assert.Contains("[DocDueDate]", oComp.GetLastErrorDescription)
        ' Two passes: the first one goes without it, the second one (an update) clears the date.
        d.SaveMode = clsDocument.enXmlSaveMode.En2_Passe_CorrectionBugSAP_NULL_VIDE
        Assert.Equal(0, d.Add())
        r.GetByKey(CInt(oComp.GetNewObjectKey))
        ' The date reads back empty, while the user field and the customer from the first pass are
        ' kept.
        Assert.Equal("|R-1|C001", r.GetProp("DocDueDate") & "|" & r.UserFields.GetField("U_Ref") & "|" & r.GetProp("CardCode"))
        ' A blank value is not empty: it stays in the first pass.
        d.SetProp("DocDueDate", " ")
        ' A single space counts as a value, not an empty one, so the two-pass mode sends it in its
        ' first pass and Add fails again.
        Assert.Equal(-1, d.Add())
    End Sub

End Class
