''' <summary>The company file, settings and program folder the tests write.</summary>
Public Module Company
    ''' <summary>
    ''' Company data the exporter tests open as their company file. Invoice 1001 has two lines,
    ''' 80.00 + 40.00 = 120.00, which matches the customer's Balance and the aging and
    ''' balance-detail reports. The credit memo lines add up to 1.00 + 40.00 = 41.00, matching the
    ''' -41.00 detail row. In each ReportRet, the ColData cells are tied to their ColDesc titles
    ''' only through colID, and the last two reports leave out colID 1, so cells can only be matched
    ''' by id and not by position.
    ''' </summary>
    Public Const Records As String = "<QBCompany>" &
        "<ItemServiceRet><ListID>10-1</ListID><Name>Labor</Name><FullName>Labor</FullName><SalesOrPurchase><Desc>Work, hourly</Desc><Price>40.00</Price></SalesOrPurchase>" &
        "<DataExtRet><OwnerID>0</OwnerID><DataExtName>Color</DataExtName><DataExtValue>Blue</DataExtValue></DataExtRet></ItemServiceRet>" &
        "<ItemInventoryRet><ListID>11-1</ListID><Name>Bolt</Name><FullName>Bolt</FullName><SalesPrice>0.50</SalesPrice></ItemInventoryRet>" &
        "<ItemGroupRet><ListID>12-1</ListID><Name>Kit</Name><ItemGroupLine><ItemRef><ListID>11-1</ListID><FullName>Bolt</FullName></ItemRef><Quantity>4</Quantity></ItemGroupLine></ItemGroupRet>" &
        "<PriceLevelRet><ListID>20-1</ListID><Name>Wholesale</Name><PriceLevelType>PerItem</PriceLevelType>" &
        "<PriceLevelPerItemRet><ItemRef><ListID>11-1</ListID><FullName>Bolt</FullName></ItemRef><CustomPrice>0.40</CustomPrice></PriceLevelPerItemRet></PriceLevelRet>" &
        "<PriceLevelRet><ListID>21-1</ListID><Name>Plus</Name><PriceLevelType>FixedPercentage</PriceLevelType><PriceLevelFixedPercentage>10.00</PriceLevelFixedPercentage></PriceLevelRet>" &
        "<CustomerRet><ListID>30-1</ListID><Name>Ann Lee</Name><FullName>Ann Lee</FullName>" &
        "<ShipToAddress><Name>Home</Name><Addr1>1 Main St</Addr1></ShipToAddress><ShipToAddress><Name>Shop</Name><Addr1>2 Side St</Addr1></ShipToAddress><Phone>555-1000</Phone><Phone>555-1001</Phone><Balance>120.00</Balance></CustomerRet>" &
        "<InvoiceRet><TxnID>40-1</TxnID><RefNumber>1001</RefNumber><CustomerRef><ListID>30-1</ListID><FullName>Ann Lee</FullName></CustomerRef><IsPaid>false</IsPaid>" &
        "<InvoiceLineRet><TxnLineID>41-1</TxnLineID><ItemRef><ListID>10-1</ListID><FullName>Labor</FullName></ItemRef><Quantity>2</Quantity><Amount>80.00</Amount></InvoiceLineRet>" &
        "<InvoiceLineRet><TxnLineID>42-1</TxnLineID><ItemRef><ListID>11-1</ListID><FullName>Bolt</FullName></ItemRef><Quantity>80</Quantity><Amount>40.00</Amount></InvoiceLineRet></InvoiceRet>" &
        "<InvoiceRet><TxnID>43-1</TxnID><RefNumber>1000</RefNumber><IsPaid>true</IsPaid><InvoiceLineRet><TxnLineID>44-1</TxnLineID><Amount>5.00</Amount></InvoiceLineRet></InvoiceRet>" &
        "<CreditMemoRet><TxnID>50-1</TxnID><RefNumber>C1</RefNumber>" &
        "<CreditMemoLineRet><TxnLineID>51-1</TxnLineID><Quantity>2</Quantity><Amount>1.00</Amount></CreditMemoLineRet>" &
        "<CreditMemoLineRet><TxnLineID>52-1</TxnLineID><Quantity>1</Quantity><Amount>40.00</Amount></CreditMemoLineRet></CreditMemoRet>" &
        "<InventorySiteRet><ListID>60-1</ListID><Name>Main store</Name></InventorySiteRet>" &
        "<ItemSitesRet><ListID>61-1</ListID><ItemInventoryRef><ListID>11-1</ListID><FullName>Bolt</FullName></ItemInventoryRef><QuantityOnHand>100</QuantityOnHand></ItemSitesRet>" &
        "<ReportRet reportType=""ARAgingSummary""><ColDesc colID=""1""><ColType>Blank</ColType></ColDesc><ColDesc colID=""2""><ColTitle value=""Current""/></ColDesc><ColDesc colID=""3""><ColTitle value=""1 - 30""/></ColDesc>" &
        "<ReportData><DataRow><RowData value=""Ann Lee""/><ColData colID=""1"" value=""Ann Lee""/><ColData colID=""2"" value=""120.00""/><ColData colID=""3"" value=""0.00""/></DataRow>" &
        "<TotalRow><RowData value=""TOTAL""/><ColData colID=""2"" value=""120.00""/></TotalRow></ReportData></ReportRet>" &
        "<ReportRet reportType=""CustomerBalanceDetail""><ColDesc colID=""1""><ColType>Blank</ColType></ColDesc><ColDesc colID=""2""><ColTitle value=""Date""/></ColDesc><ColDesc colID=""3""><ColTitle value=""Amount""/></ColDesc>" &
        "<ReportData><DataRow><RowData value=""Ann Lee""/><ColData colID=""2"" value=""2024-03-01""/><ColData colID=""3"" value=""120.00""/></DataRow>" &
        "<DataRow><RowData value=""Ann Lee""/><ColData colID=""2"" value=""2024-03-02""/><ColData colID=""3"" value=""-41.00""/></DataRow></ReportData></ReportRet>" &
        "<ReportRet reportType=""LotNumberInStockBySite""><ColDesc colID=""1""><ColType>Blank</ColType></ColDesc><ColDesc colID=""2""><ColTitle value=""Lot Number""/></ColDesc><ColDesc colID=""3""><ColTitle value=""Qty""/></ColDesc>" &
        "<ReportData><DataRow><RowData value=""Bolt""/><ColData colID=""2"" value=""L-7""/><ColData colID=""3"" value=""60""/></DataRow></ReportData></ReportRet>" &
        "</QBCompany>"

    ''' <summary>
    ''' Creates a new folder under the temp path, named with a hyphen-free GUID, so that each test
    ''' class instance works in its own directory and its Dispose can delete that directory
    ''' recursively.
    ''' </summary>
    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "qbexp-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Writes the company file into dir and returns its path.</summary>
    Public Function WriteFile(dir As String) As String
        ' Each call overwrites company.xml with the same records, so a test starts from unmodified
        ' data even after an earlier session has appended to the file.
        Dim file As String = Path.Combine(dir, "company.xml")
        IO.File.WriteAllText(file, Records)
        Return file
    End Function

    ''' <summary>A key/value settings table named tableName (settings_table for online mode).</summary>
    Public Function Table(tableName As String, ParamArray kv As String()) As DataTable
        ' kv alternates key and value and must have an even count, since kv(i + 1) would otherwise
        ' run past the end of the array.
        Dim t As New DataTable(tableName)
        t.Columns.Add("key")
        t.Columns.Add("value")
        For i As Integer = 0 To kv.Length - 1 Step 2
            t.Rows.Add(kv(i), kv(i + 1))
        Next
        Return t
    End Function

    Public Function ReadCsv(file As String) As String()
        ' Returns whole lines without parsing the CSV, so tests compare exact text, including the
        ' separators and any quoting.
        Return IO.File.ReadAllLines(file)
    End Function

    Public Function FreePort() As Integer
        ' Port 0 asks the operating system for an unused loopback port. The listener is stopped at
        ' once so that the test's HttpListener can bind the same number.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function
End Module
