''' <summary>
''' Tests the helpers that turn source DataTable rows into objects or looked-up values. NewMapping
''' builds a six-column mapping table from string rows, and Source gives two rows of string data.
''' The Order types offer plain, nullable, enum, Guid, nested-object and list targets. The tests
''' cover filling objects with expressions and hard-coded values, the old-style lookup table and its
''' defaults, and duplicate removal.
''' </summary>
Public Class MappingTests
    Public Enum OrderStatus
        Open = 1
        Closed = 2
    End Enum

    Public Class Address
        Public Property City As String
    End Class

    Public Class Line
        Public Property Sku As String
    End Class

    Public Class Order
        Public Property Number As String
        Public Property Qty As Integer
        Public Property Total As Decimal?
        Public Property Status As OrderStatus
        Public Property Id As Guid
        Public Property ShipTo As Address
        Public Property Lines As List(Of Line)
        Public Property Note As String
    End Class

    Private Shared Function NewMapping(ParamArray rows As String()()) As DataTable
        Dim tbl As New DataTable()
        For Each name As String In {"TargetCustomName", "TargetFixedName", "SourceFixedName", "SourceCustomName", "SourceConstValue", "TargetObject_ColumnName"}
            tbl.Columns.Add(name)
        Next
        For Each row As String() In rows
            tbl.Rows.Add(row)
        Next
        Return tbl
    End Function

    Private Shared Function Source() As DataTable
        Dim tbl As New DataTable()
        ' Every source column holds strings, so typed targets depend on the mapping's conversions.
        For Each name As String In {"num", "qty", "price", "state", "guid", "city", "sku", "phone"}
            tbl.Columns.Add(name)
        Next
        tbl.Rows.Add("A-1", "3", "2.5", "Closed", "0f8fad5b-d9cb-469f-a165-70867728950e", "Haifa", "S1", "555")
        tbl.Rows.Add("A-2", "1", "4", "Open", "7c9e6679-7425-40de-944b-e07fc1f90ae7", "Eilat", "S2", "")
        Return tbl
    End Function

    <Fact>
    Public Sub PopulateMappedObjects_FillsFieldsNestedClassesListsAndEnums()
        ' A constant that holds an expression is evaluated per row: 3 * 2.5 gives A-1's Total of
        ' 7.5. A dotted target fills a nested object (ShipTo.City) or one list item (Lines.Sku).
        Dim mapping As DataTable = GPCommon.Main.GetMappingSourceTarget(NewMapping(
            {"", "Number", "num", "", "", ""},
            {"", "Qty", "qty", "", "", ""},
            {"", "Total", "", "", "Convert(qty, 'System.Decimal') * Convert(price, 'System.Decimal')", ""},
            {"", "Status", "", "state", "", ""},
            {"", "Id", "guid", "", "", ""},
            {"", "ShipTo.City", "city", "", "", ""},
            {"", "Lines.Sku", "sku", "", "", ""}))
        ' Note has no mapping row; this table is expected to set it by property name.
        Dim hard As New Hashtable From {{"Note", "fixed"}}
        Dim orders As Object() = GPCommon.Main.PopulateMappedArrayObjects(Source(), mapping, GetType(Order), hard)
        Assert.Equal(2, orders.Length)
        Dim first As Order = orders(0)
        Assert.Equal("A-1", first.Number)
        Assert.Equal(3, first.Qty)
        Assert.Equal(7.5D, first.Total)
        Assert.Equal(OrderStatus.Closed, first.Status)
        Assert.Equal(Guid.Parse("0f8fad5b-d9cb-469f-a165-70867728950e"), first.Id)
        Assert.Equal("Haifa", first.ShipTo.City)
        Assert.Equal("S1", first.Lines.Single().Sku)
        Assert.Equal("fixed", first.Note)
        Dim one As Order = GPCommon.Main.PopulateMappedSingleObject(Source().Rows(1), mapping, GetType(Order))
        Assert.Equal(OrderStatus.Open, one.Status)
        Assert.Equal("Eilat", one.ShipTo.City)
    End Sub

    <Fact>
    Public Sub MappingLookups_TakeTheSourceOrTheDefault()
        Dim data As DataRow = Source().Rows(1)
        Dim rows As DataTable = NewMapping(
            {"", "Name", "num", "", "", "name_col"},
            {"Phone", "", "", "", "", ""},
            {"", "Country", "", "", "IL", ""})
        ' Row 1 has only a custom target, so it gets is_custom; row 2's constant becomes its
        ' source, with is_const set.
        Dim mapping As DataTable = GPCommon.Main.GetOldSourceValueTable(rows)
        ' Reduced to target and source, the custom name stands in for the target: Phone with no
        ' source.
        Assert.Equal({"Phone", ""}, GPCommon.Main.GetMappingSourceTarget(rows).Rows(1).ItemArray.Select(Function(v) v.ToString()))
        Assert.Equal({"Name", "num", "", "", "name_col"}, {0, 1, 2, 3, 5}.Select(Function(i) mapping.Rows(0)(i).ToString()))
        Assert.Equal({"Phone", "1"}, {mapping.Rows(1)("target").ToString(), mapping.Rows(1)("is_custom").ToString()})
        Assert.Equal({"IL", "1"}, {mapping.Rows(2)("source").ToString(), mapping.Rows(2)("is_const").ToString()})
        ' Lowercase "name" still finds the Name row and reads its num source, giving A-2.
        Assert.Equal("A-2", GPCommon.Main.GetSourceValueFromRow(mapping, data, "name", "num"))
        ' Phone has no source, so the given column is read: city gives Eilat, while the empty
        ' phone column falls back to "none".
        Assert.Equal("Eilat", GPCommon.Main.GetSourceValueFromRow(mapping, data, "Phone", "city"))
        Assert.Equal("none", GPCommon.Main.GetSourceValueFromRow(mapping, data, "Phone", "phone", "none"))
        Assert.Equal("num", GPCommon.Main.GetMappedSourceByTarget("Name", mapping))
        Assert.Equal("dflt", GPCommon.Main.GetMappedSourceByTarget("Other", mapping, "dflt"))
        ' qty is "1" in row 1, so the expression gives 1 * 4 = 4.
        Assert.Equal("4", GPCommon.Main.GetValFromRowOrExpression("Convert(qty, 'System.Int32') * 4", data).ToString())
    End Sub

    <Fact>
    Public Sub RemoveDuplicates_KeepsTheFirstRowOfEachKey()
        Dim tbl As DataTable = Source()
        ' Keyed on num, the later A-1 row is dropped and the kept A-1 row is marked Y; the rest
        ' are expected in qty order, A-2's 1 before A-1's 3.
        tbl.Rows.Add("A-1", "9", "1", "Open", "", "", "", "")
        GPCommon.Main.RemoveDuplicates(tbl, "num", "qty")
        Assert.Equal(2, tbl.Rows.Count)
        Assert.Equal({"1", "3"}, tbl.Rows.Cast(Of DataRow)().Select(Function(r) r("qty").ToString()))
        Assert.Equal("Y", tbl.Select("num = 'A-1'")(0)("duplicates"))
    End Sub
End Class
