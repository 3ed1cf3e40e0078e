' Flattens XML into a DataTable whose columns are all strings. GetDataTableFromXmlDocument makes
' one row per element with the given tag name, and Get1RowFromXmlDocument makes a single row from
' the document root. Both first add any XPath-selected values and, optionally, attributes, then
' pass child nodes to CreateRowFromNodeList, which recurses and writes each leaf through
' AddColumnOrValue. GetColumnNameFromNode builds leaf column names by joining ancestor names with
' underscores. The four private fields carry per-call state between these methods, so concurrent
' calls on one instance would mix their state.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class XmlConvertor

    ''' <summary>
    ''' Names already written in the current row, keyed by the name itself; recreated for every row
    ''' so repeats are counted per row.
    ''' </summary>
    Private columnCol As Collection
    ''' <summary>
    ''' Per-row repeat counter for a name; the first repeat is numbered 2.
    ''' </summary>
    Private repeatCol As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Tag name at which GetColumnNameFromNode stops climbing ancestors.
    ''' </summary>
    Private pRowsElement As String
    ''' <summary>
    ''' Element names whose whole subtree is left out; Nothing means none are skipped.
    ''' </summary>
    Private pSkipElements As List(Of String)

    Public Function GetDataTableFromXmlFile(ByVal FileName As String, RowsElement As String, Optional SkipElements As List(Of String) = Nothing) As DataTable
        Dim xd As XmlDocument

        xd = New XmlDocument()
        ' With no resolver, external resources such as DTDs are not fetched while loading.
        xd.XmlResolver = Nothing
        xd.LoadXml(File.ReadAllText(FileName))
        ' Only skip elements are passed on, so no XPath values and no attributes are added.
        Return GetDataTableFromXmlDocument(xd, RowsElement, SkipElements,)
    End Function 'GetDataTableFromXmlFile

    Public Function GetDataTableFromXmlDocument(XmlDocumentObject As XmlDocument, RowsElement As String, Optional SkipElements As List(Of String) = Nothing, Optional XpathAddNode As List(Of String) = Nothing, Optional NameSpaceURI As String = "", Optional isIncludeAttributes As Boolean = False _
                                                , Optional isIncludeAllParentChild As Boolean = False) As DataTable
        Dim rowNodes As XmlNodeList
        Dim dt As DataTable

        dt = New DataTable()
        pRowsElement = RowsElement
        pSkipElements = SkipElements

        ' Matches the tag name anywhere in the document, in document order, so a nested element
        ' with the same name gives its own row as well as columns in its ancestor's row.
        rowNodes = XmlDocumentObject.GetElementsByTagName(RowsElement)
        Dim i As Integer

        ' add all rows
        For Each xmlnode As XmlNode In rowNodes
            ' create new collections
            columnCol = New Collection()
            ' Fresh counters per row mean a row with two Tel leaves gets columns Tel and Tel_2,
            ' and every row starts numbering again from the plain name.
            repeatCol = New Dictionary(Of String, Integer)()


            Dim dr As DataRow
            dr = dt.NewRow
            ' The row is added before it is filled, so columns created later appear as nulls in
            ' rows that were filled earlier.
            dt.Rows.Add(dr)

            ' add all columns in current row
            If Not XpathAddNode Is Nothing Then
                For Each addnode As String In XpathAddNode
                    addnode = addnode.Trim()
                    Dim xmlnodenew As XmlNode
                    ' XPath is evaluated relative to the row node, and with a namespace URI the
                    ' expressions must use the prefix ns for it.
                    If NameSpaceURI <> "" Then
                        Dim namespaceManager As XmlNamespaceManager
                        namespaceManager = New XmlNamespaceManager(XmlDocumentObject.NameTable)
                        namespaceManager.AddNamespace("ns", NameSpaceURI)
                        xmlnodenew = xmlnode.SelectSingleNode(addnode, namespaceManager)
                    Else
                        xmlnodenew = xmlnode.SelectSingleNode(addnode)
                    End If
                    If Not xmlnodenew Is Nothing Then

                        If isIncludeAttributes Then
                            If Not xmlnodenew.Attributes Is Nothing Then
                                For Each attr As XmlAttribute In xmlnodenew.Attributes
                                    AddColumnOrValue(dr, attr.Name, attr.Value)
                                Next
                            End If
                        End If

                        ' InnerText joins the text of all descendants, so this one column holds
                        ' the node's whole text content.
                        AddColumnOrValue(dr, xmlnodenew.Name, xmlnodenew.InnerText)
                        If isIncludeAllParentChild Then
                            ' Additionally flattens the selected node's children into their own
                            ' columns.
                            i = CreateRowFromNodeList(xmlnodenew.ChildNodes, dr, i, isIncludeAttributes)
                        End If

                    End If
                Next
            End If


            ' The row element's own attributes come after the XPath values; because duplicate
            ' names are suffixed in arrival order, this order decides which value keeps the plain
            ' name.
            If isIncludeAttributes Then
                If Not xmlnode.Attributes Is Nothing Then
                    For Each attr As XmlAttribute In xmlnode.Attributes
                        AddColumnOrValue(dr, attr.Name, attr.Value)
                    Next
                End If
            End If

            ' start from first column
            i = CreateRowFromNodeList(xmlnode.ChildNodes, dr, i, isIncludeAttributes)
        Next xmlnode


        ' return filled datatable
        Return dt

    End Function 'GetDataTableFromXmlDocument


    Public Function Get1RowFromXmlDocument(XmlDocumentObject As XmlDocument, Optional SkipElements As List(Of String) = Nothing, Optional XpathAddNode As List(Of String) = Nothing, Optional NameSpaceURI As String = "", Optional isIncludeAttributes As Boolean = False) As DataTable
        Dim dt As DataTable

        dt = New DataTable()
        pSkipElements = SkipElements


        ' The root element plays the part of the single row element.
        Dim xmlnodeRoot As XmlElement = XmlDocumentObject.DocumentElement

        ' create new collections
        columnCol = New Collection()
        repeatCol = New Dictionary(Of String, Integer)()


        Dim i As Integer

        Dim dr As DataRow
        dr = dt.NewRow
        dt.Rows.Add(dr)

        ' add all columns in current row
        If Not XpathAddNode Is Nothing Then
            For Each addnode As String In XpathAddNode
                addnode = addnode.Trim()
                Dim xmlnodenew As XmlNode
                If NameSpaceURI <> "" Then
                    Dim namespaceManager As XmlNamespaceManager
                    namespaceManager = New XmlNamespaceManager(XmlDocumentObject.NameTable)
                    namespaceManager.AddNamespace("ns", NameSpaceURI)
                    ' Expressions are evaluated relative to the root element.
                    xmlnodenew = xmlnodeRoot.SelectSingleNode(addnode, namespaceManager)

                Else
                    xmlnodenew = xmlnodeRoot.SelectSingleNode(addnode)

                End If
                If Not xmlnodenew Is Nothing Then


                    If isIncludeAttributes Then
                        If Not xmlnodenew.Attributes Is Nothing Then
                            For Each attr As XmlAttribute In xmlnodenew.Attributes
                                AddColumnOrValue(dr, attr.Name, attr.Value)
                            Next
                        End If
                    End If

                    AddColumnOrValue(dr, xmlnodenew.Name, xmlnodenew.InnerText)
                End If
            Next
        End If

        If isIncludeAttributes Then
            If Not xmlnodeRoot.Attributes Is Nothing Then
                For Each attr As XmlAttribute In xmlnodeRoot.Attributes
                    AddColumnOrValue(dr, attr.Name, attr.Value)
                Next
            End If

        End If


        ' start from first column
        i = CreateRowFromNodeList(xmlnodeRoot.ChildNodes, dr, i, isIncludeAttributes)


        ' return filled datatable
        Return dt

    End Function 'Get1RowFromXmlDocument

    ''' <summary>
    ''' Walks nodes depth-first, adding one column value per leaf and returning the counter advanced
    ''' once per leaf it handles, skipped ones excluded.
    ''' </summary>
    Private Function CreateRowFromNodeList(nodes As XmlNodeList, ByRef row As DataRow, iColumn As Integer, Optional ByVal isIncludeAttributes As Boolean = False) As Integer
        Dim dt As DataTable = row.Table
        Dim columnname As String = ""

        For Each xmlnode As XmlNode In nodes
            If Not pSkipElements Is Nothing Then
                ' Matching is by node name, so skipping an element drops its attributes and
                ' everything beneath it.
                If pSkipElements.Contains(xmlnode.Name) Then
                    Continue For
                End If
            End If

            ' An element holding only text still has a child, its text node, so it recurses and
            ' the text node becomes the leaf; an empty element such as an empty Note element is
            ' itself the leaf, giving column Note with an empty value.
            If xmlnode.HasChildNodes Then


                If isIncludeAttributes Then
                    If Not xmlnode.Attributes Is Nothing Then
                        For Each attr As XmlAttribute In xmlnode.Attributes
                            AddColumnOrValue(row, attr.Name, attr.Value)
                        Next
                    End If
                End If

                ' this node has childs
                iColumn = CreateRowFromNodeList(xmlnode.ChildNodes, row, iColumn, isIncludeAttributes)
            Else
                ' this node has no child nodes
                ' so, in tableName_columnName the underscore will be added with table name 
                ' simply add column here
                Try

                    columnname = GetColumnNameFromNode(xmlnode, pRowsElement)
                    If isIncludeAttributes Then
                        If Not xmlnode.Attributes Is Nothing Then
                            For Each attr As XmlAttribute In xmlnode.Attributes
                                AddColumnOrValue(row, attr.Name, attr.Value)
                            Next
                        End If
                    End If
                    AddColumnOrValue(row, columnname, xmlnode.InnerText)
                Catch ex As Exception
                    ' A failing leaf is logged and skipped, and the rest of the row is still
                    ' filled.
                    GPLogger.WriteErrorLog(ex.ToString)
                End Try

                iColumn += 1

            End If

        Next xmlnode


        Return iColumn
    End Function 'CreateRowFromNodeList

    ''' <summary>
    ''' Builds the name of a leaf column by prefixing ancestor names until the parent is the rows
    ''' element. Example with rows element Order and path Order/Customer/Name/text: the text node
    ''' starts with an empty name, takes Name from its parent, and becomes Customer_Name one level
    ''' up, where the next parent is Order, so the climb stops.
    ''' </summary>
    Private Function GetColumnNameFromNode(objXmlNode As XmlNode, RowsElement As String) As String
        ' name of the column which has no childs
        Dim xmlNodeSingle As XmlNode
        Dim columnName As String

        ' A text node contributes no name of its own, so its value is named after its parent
        ' element.
        If objXmlNode.NodeType = XmlNodeType.Text Then
            columnName = ""
        Else
            ' if node is not text node then take the element name
            columnName = objXmlNode.Name
        End If

        xmlNodeSingle = objXmlNode

        ' If the rows element is never met, the climb reaches the document node, whose name
        ' #document is prefixed; AddColumnOrValue later strips the #.
        While (xmlNodeSingle.ParentNode IsNot Nothing)
            If xmlNodeSingle.ParentNode.Name = RowsElement Then
                ' if parent is repeating element then mean column name is just columnName; text held
                ' by the row element itself is named after it
                If columnName = "" Then columnName = RowsElement
                Exit While
            ElseIf columnName <> "" Then
                columnName = xmlNodeSingle.ParentNode.Name.Trim + "_" + columnName.Trim
            Else
                columnName = xmlNodeSingle.ParentNode.Name
            End If

            ' go to parent
            xmlNodeSingle = xmlNodeSingle.ParentNode

        End While

        Return columnName
    End Function 'GetColumnNameFromNode

    ''' <summary>
    ''' Writes one value into the row, creating a String column on first use of a name. A repeated
    ''' name in the same row gets a numeric suffix: the first Phone uses Phone, the second becomes
    ''' Phone_2 and the third Phone_3.
    ''' </summary>
    Private Sub AddColumnOrValue(tmpRow As DataRow, colName As String, colValue As String)

        ' Strips # and $ from the name, so #text-style names and $-marked names become plain
        ' names.
        colName = colName.Replace("#", "").Replace("$", "")
        If columnCol.Contains(colName) Then
            ' increase the column name repetition counter
            If Not repeatCol.ContainsKey(colName) Then
                repeatCol.Add(colName, 2)
            Else
                repeatCol(colName) = repeatCol(colName) + 1
            End If

            colName = colName.Trim + "_" + repeatCol(colName).ToString().Trim
        Else
            columnCol.Add(colName, colName)
        End If

        ' Columns are shared by all rows, so the same name in a later row writes into the same
        ' column, and any earlier value there is overwritten.
        If Not tmpRow.Table.Columns.Contains(colName) Then
            tmpRow.Table.Columns.Add(colName, GetType(String))
        End If
        tmpRow(colName) = colValue
    End Sub

End Class
