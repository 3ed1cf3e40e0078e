''' <summary>
''' Exercises XmlConvertor and Main.GetTransactionTable on small inline documents, checking the
''' column names and cell values of the DataTables they return.
''' </summary>
Public Class XmlTests
    <Fact>
    Public Sub XmlConvertor_TurnsRepeatedElementsIntoRows()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<Items><Item><Id>1</Id><Ship><City>Haifa</City></Ship><Tag>a</Tag><Tag>b</Tag><Skip>x</Skip></Item>" &
                                   "<Item><Id>2</Id><Extra>e</Extra></Item></Items>")
        Dim tbl As DataTable = New GPCommon.XmlConvertor().GetDataTableFromXmlFile(file, "Item", New List(Of String) From {"Skip"})
        IO.File.Delete(file)
        ' Flattening rules: a nested element becomes Parent_Child, a repeated leaf gets a _2
        ' suffix, and the excluded Skip element gets no column. Extra is first seen in the second
        ' record, so its column is appended last.
        Assert.Equal({"Id", "Ship_City", "Tag", "Tag_2", "Extra"}, tbl.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        Assert.Equal(2, tbl.Rows.Count)
        Assert.Equal({"1", "Haifa", "a", "b"}, {tbl.Rows(0)("Id"), tbl.Rows(0)("Ship_City"), tbl.Rows(0)("Tag"), tbl.Rows(0)("Tag_2")})
        Assert.Equal("e", tbl.Rows(1)("Extra"))

        Dim doc As New XmlDocument()
        doc.LoadXml("<Customer code=""C1""><Name>Dan</Name></Customer>")
        ' With Name in the list and the final flag True, the root element's code attribute also
        ' becomes a column next to the element value.
        Dim one As DataTable = New GPCommon.XmlConvertor().Get1RowFromXmlDocument(doc, Nothing, New List(Of String) From {"Name"}, "", True)
        Assert.Equal(1, one.Rows.Count)
        Assert.Equal({"Dan", "C1"}, {one.Rows(0)("Name"), one.Rows(0)("code")})
    End Sub

    <Fact>
    Public Sub GetTransactionTable_CopiesTheHeaderIntoEachLine()
        Dim doc As New XmlDocument()
        doc.LoadXml("<Transaction><TransactionHeader><OrderNo>7</OrderNo><TransactionLines>" &
                    "<TransactionLine><Sku>S1</Sku><Qty>2</Qty></TransactionLine>" &
                    "<TransactionLine><Sku>S2</Sku><Qty>5</Qty></TransactionLine></TransactionLines></TransactionHeader></Transaction>")
        Dim lines As DataTable = GPCommon.Main.GetTransactionTable(doc)
        Assert.Equal(2, lines.Rows.Count)
        ' The second line row still carries OrderNo 7 from the header, so header fields are
        ' repeated on line rows and not only on the first one.
        Assert.Equal({"7", "S2", "5"}, {lines.Rows(1)("OrderNo"), lines.Rows(1)("Sku"), lines.Rows(1)("Qty")})
    End Sub
End Class
