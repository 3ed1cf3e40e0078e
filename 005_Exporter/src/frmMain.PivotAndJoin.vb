Imports GPCommon
Imports GenericParsing
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports Pepperi.SDK

Partial Public Class frmMain
  Inherits Form

  Private iJoinNum As Integer

#Region " Tasks "

#Region " Pivot "


  ''' <summary>
  ''' Each settings row is applied in turn, and every pivot result replaces tblSource, so later
  ''' rows pivot onto the output of earlier ones.
  ''' </summary>
  Private Sub PivotFiles(ByVal tblSource As DataTable)

    Dim iFixedColsSize() As Integer

    WriteInfoLog("starting pivot....")

    Dim pPivotDS As New DataSet
    Dim path As String = System.AppDomain.CurrentDomain.BaseDirectory

    ' This local shadows the field, which is why the web-service branch reads Me.pPivotTable
    ' explicitly.
    Dim pPivotTable As DataTable
    If RunFromWebService Then
      pPivotTable = Me.pPivotTable
    Else
      pPivotDS.ReadXml(path & "\pivot.xml")
      pPivotTable = pPivotDS.Tables(CurrentFile)
    End If

    'loop on all files setting to run the pivot
    For Each rowPivot As DataRow In pPivotTable.Rows

      WriteInfoLog("starting pivot....")

      'get the new table that represent the file , in many cases it will read the file and convert it to a table

      'file=c:\test
      'sql=select {fields} from table1 where size>10
      Dim dtNewTable As DataTable

      Dim strFilepath As String = ""

      ' A null or blank file entry switches this row to the sql branch.
      If Not IsDBNull(rowPivot("file")) AndAlso rowPivot("file").Replace(vbCrLf, "").Trim <> "" Then
        strFilepath = rowPivot("file").Replace(vbCrLf, "").Trim()
      End If

      If strFilepath <> "" Then
        'it is a file not sql table
        strFilepath = GetFilePath(rowPivot("file").Replace(vbCrLf, "").Trim())

        'check that file exists
        If Not (File.Exists(strFilepath)) Then
          WriteInfoLog("Not performing Pivot on file path : " + strFilepath + ". Reason: file does not exists.")
          Continue For
        End If

        'check if file is excel then save first as a csv file and use it instead
        Dim strExt As String = strFilepath.Substring(strFilepath.LastIndexOf("."), strFilepath.Length - strFilepath.LastIndexOf("."))
        ' The comparison is case-sensitive, so only lowercase .xls and .xlsx are converted to
        ' CSV first.
        If strExt = ".xls" Or strExt = ".xlsx" Then
          strFilepath = saveExcelAsCsv(strFilepath)
        End If
        'load the file data
        Dim theReader As New GenericParsing.GenericParserAdapter()

        theReader.SetDataSource(strFilepath, selectedEncoding)

        'handle fixed columns row in pivot file
        ' if we have fixed cols then we have to get the delimeter from the pivot file too
        If rowPivot.Table.Columns.Contains("fixed_cols") Then
          ' DBNull.ToString() is "", so a null fixed_cols falls back to the delimiter setting
          ' just like a blank one.
          If rowPivot("fixed_cols").ToString().Replace(vbCrLf, "").Trim() <> "" Then
            ' "5,10,3" gives the widths {5,10,3}. Each entry is converted to Integer on
            ' assignment, so a non-numeric entry throws.
            Dim sArr As String() = rowPivot("fixed_cols").ToString().Split(",")
            Dim i As Integer = 0
            Dim s As String
            For Each s In sArr
              i = i + 1
              Array.Resize(iFixedColsSize, i)
              iFixedColsSize(i - 1) = s
            Next s

            theReader.ColumnWidths = iFixedColsSize
          Else
            theReader.ColumnDelimiter = GetDelimeter(GetSettings("delim", ""))
          End If
        Else
          theReader.ColumnDelimiter = GetDelimeter(GetSettings("delim", ""))
        End If

        'check if line number needed
        If GetSettings("linenumber", "") = "1" Then
          theReader.IncludeFileLineNumber = True
        End If

        'comment character support
        Dim strComment As String = GetSettings("commentchar", "")
        If strComment <> "" Then
          If IsNumeric(strComment) Then
            ' A numeric setting is read as a character code: "35" gives Chr(35), "#".
            theReader.CommentCharacter = Chr(strComment)
          Else
            theReader.CommentCharacter = strComment
          End If
        Else
          theReader.CommentCharacter = Nothing
        End If


        theReader.TrimResults = True

        'loop on the buffer to take all data
        If GetSettings("maxbuffer", "") <> "" Then theReader.MaxBufferSize = GetSettings("maxbuffer", "")

        'headers
        theReader.FirstRowHasHeader = IIf(GetSettings("headers", "") = "0", False, True)


        'text qualifier
        If GetSettings("text_qualifier_in", "") = "" Then
          ' With no setting, a double quote is the qualifier. "null" turns qualifying off.
          theReader.TextQualifier = """"c
        ElseIf GetSettings("text_qualifier_in", "") = "null" Then
          theReader.TextQualifier = ""
        Else
          theReader.TextQualifier = GetQualifier(GetSettings("text_qualifier_in", ""))
        End If

        'load data table from file
        dtNewTable = theReader.GetDataTable()
      Else
        'it is a sql table
        If Not IsDBNull(rowPivot("sql")) AndAlso rowPivot("sql").Replace(vbCrLf, "").Trim() <> "" Then
          Dim sTableName As String
          Dim sql As String = rowPivot("sql").ToString()
          sTableName = GetSettings("connection", "")
          dtNewTable = GetDataTable(sql, sTableName, False)
        Else
          ' With neither a file nor sql given, the row pivots against a copy of the current
          ' source, so it reads a snapshot instead of the table being rebuilt.
          dtNewTable = tblSource.Copy()
        End If

      End If

      Dim strKeys() As String, strKeysValues() As String

      Dim strKey As String = rowPivot("key").Replace(vbCrLf, "").Trim

      ' This only affects comparisons made on the newly loaded table.
      If GetSettings("case-sensitive", "") = "1" Then dtNewTable.CaseSensitive = True

      ' Each comma-separated entry splits at its first "=": for "id=custid", "id" goes to
      ' strKeys and "custid" to strKeysValues. An entry without "=" makes Substring throw.
      Dim strParam() As String = strKey.Split(",") 'key=a*,key=b*,....

      ReDim strKeys(strParam.Length - 1)
      ReDim strKeysValues(strParam.Length - 1)

      'loop on all keys to copy the source key value to the new table
      For i As Integer = 0 To strParam.Length - 1
        strKeys(i) = strParam(i).Substring(0, strParam(i).IndexOf("=")).Replace(vbCrLf, "").Trim
        strKeysValues(i) = strParam(i).Substring(strParam(i).IndexOf("=") + 1, strParam(i).Length - strParam(i).IndexOf("=") - 1).Replace(vbCrLf, "").Trim
      Next

      'get functions in pivot table
      Dim strPivotFunctions As String = rowPivot("functions").Replace(vbCrLf, "").Trim()

      'get pivot column in pivot table
      Dim strPivotColumn As String = rowPivot("pivotcolumn").Replace(vbCrLf, "").Trim()
      ' Any "[" drops the first and last characters, so "[Amount]" becomes "Amount".
      If strPivotColumn.Contains("[") Then strPivotColumn = strPivotColumn.Substring(1, strPivotColumn.Length - 2)

      'get pivot value in pivot table
      Dim strPivotValue As String = rowPivot("pivotvalue").Replace(vbCrLf, "").Trim()

      'get map in pivot table
      Dim strPivotMap As String = ""

      If pPivotTable.Columns.Contains("map") Then
        ' A null map is written back to the settings row as "" so the Replace below never sees
        ' DBNull.
        If IsDBNull(rowPivot("map")) Then rowPivot("map") = ""
        strPivotMap = rowPivot("map").Replace(vbCrLf, "").Trim()
      End If


      'start de pivot creation
      Dim strValueList() As String = strPivotFunctions.Split(",")


      'MYDATA: the return datatable
      tblSource = GeneratePivot(tblSource, dtNewTable, strKeys, strKeysValues, strPivotColumn, strPivotValue, strValueList, strPivotMap)

      WriteInfoLog("pivot finished successfully.")

    Next

  End Sub

#End Region

#Region " Join "


  ''' <summary>
  ''' Perform join task using data tables, this function is used from backend when we have the join programatically 
  ''' </summary>
  ''' <param name="FirstTable">First Table to be joined </param>
  ''' <param name="JoinSettingsDataTable">join table name</param>
  ''' <param name="JoinTablesDataSet">join table dataset</param>
  ''' <remarks>if JoinSettingsDataTable is null then loading data from default path </remarks>
  Public Sub JoinDataTables(ByVal FirstTable As DataTable, Optional ByVal JoinSettingsDataTable As DataTable = Nothing, Optional ByVal JoinTablesDataSet As DataSet = Nothing)

    Dim isXMLInput As Boolean = False
    iJoinNum = 0

    Dim dsJoin As New DataSet
    Dim path As String = System.AppDomain.CurrentDomain.BaseDirectory

    Dim strOtherKeys() As String, strInternalKeys() As String
    Dim iFixedColsSize() As Integer

    Dim pJoinTable As DataTable

    ' Without caller settings, rows come from join.xml next to the executable, using the table
    ' named by CurrentFile.
    If JoinSettingsDataTable Is Nothing Then
      dsJoin.ReadXml(path & "\join.xml")
      pJoinTable = dsJoin.Tables(CurrentFile)
    Else
      pJoinTable = JoinSettingsDataTable
    End If

    For Each rowJoin As DataRow In pJoinTable.Rows
      isXMLInput = False

      Dim strOtherFilepath As String
      Dim strOtherTables As String
      Dim strColsJoin() As String
      Dim strKeys As String
      Dim strExt As String
      Dim bAdvanced As Boolean

      ' With a dataset given, "file" names a table in it. strExt and strOtherFilepath stay
      ' Nothing, which VB compares equal to "", so the Excel and XML checks fail and the status
      ' call is used instead of the file log.
      If JoinTablesDataSet Is Nothing Then
        strOtherFilepath = GetFilePath(rowJoin("file").Replace(vbCrLf, "").Trim)
        strExt = strOtherFilepath.Substring(strOtherFilepath.LastIndexOf("."), strOtherFilepath.Length - strOtherFilepath.LastIndexOf("."))
        'check that file exists
        If Not (File.Exists(strOtherFilepath)) Then
          WriteInfoLog("Not performing Join on file path : " & strOtherFilepath & ". Reason: file does not exists.")
          Continue For
        End If
      Else
        strOtherTables = rowJoin("file").Replace(vbCrLf, "").Trim
      End If

      'check if advanced join checkbox checked
      bAdvanced = False

      If rowJoin.Table.Columns.Contains("advanced") Then
        If IsDBNull(rowJoin("advanced")) Then rowJoin("advanced") = ""
        ' Only the exact value "1" turns advanced mode on. Blank, null or any other value keeps
        ' the key=key form.
        If rowJoin("advanced") = "1" Then bAdvanced = True
      End If

      'if it is an excel file then save as csv and use it instead
      If strExt = ".xls" Or strExt = ".xlsx" Then
        strOtherFilepath = saveExcelAsCsv(strOtherFilepath)
      ElseIf strExt = ".xml" Then
        isXMLInput = True
      End If

      'fix the "*" value to load all columns when a * sign is sent to join
      If rowJoin("colsJoin").ToString().Replace(vbCrLf, "").Trim() = "*" Then
        rowJoin("colsJoin") = ""
      End If

      ' A missing colsJoin (null) joins all columns, as "" does.
      If rowJoin("colsJoin").ToString() <> "" Then
        strColsJoin = rowJoin("colsJoin").Replace(vbCrLf, "").Trim.Split(",")
      Else
        strColsJoin = Nothing
      End If

      strKeys = rowJoin("key").Replace(vbCrLf, "").Trim

      'load the join data
      'MYDATA: the return datatable


      Dim otherDataTable As DataTable

      Dim theReader As New GenericParsing.GenericParserAdapter()

      If JoinTablesDataSet Is Nothing Then
        If Not isXMLInput Then
          theReader.SetDataSource(strOtherFilepath, selectedEncoding)
          'handle fixed columns row in pivot file
          ' if we have fixed cols then we have to get the delimeter from the pivot file too
          If rowJoin.Table.Columns.Contains("fixed_cols") Then

            ' Nulls are replaced by "" in the settings row so the string calls below work.
            If IsDBNull(rowJoin("fixed_cols")) Then rowJoin("fixed_cols") = ""
            If rowJoin("fixed_cols").ToString().Replace(vbCrLf, "").Trim() <> "" Then
              Dim sArr As String() = rowJoin("fixed_cols").ToString().Split(",")
              Dim i As Integer = 0
              Dim s As String
              For Each s In sArr
                i = i + 1
                Array.Resize(iFixedColsSize, i)
                iFixedColsSize(i - 1) = s
              Next s
              theReader.ColumnWidths = iFixedColsSize
            Else
              theReader.ColumnDelimiter = GetDelimeter(GetSettings("delim", ""))
            End If
          Else
            theReader.ColumnDelimiter = GetDelimeter(GetSettings("delim", ""))
          End If

          'check if line number needed
          If GetSettings("linenumber", "") = "1" Then
            theReader.IncludeFileLineNumber = True
          End If

          'comment character support
          Dim strComment As String = GetSettings("commentchar", "")
          If strComment <> "" Then
            If IsNumeric(strComment) Then
              theReader.CommentCharacter = Chr(strComment)
            Else
              theReader.CommentCharacter = strComment
            End If
          Else
            theReader.CommentCharacter = Nothing
          End If
          theReader.TrimResults = True
          'loop on the buffer to take all data
          If GetSettings("maxbuffer", "") <> "" Then theReader.MaxBufferSize = GetSettings("maxbuffer", "")

          'headers
          theReader.FirstRowHasHeader = IIf(GetSettings("headers", "") = "0", False, True)

          If GetSettings("text_qualifier_in", "") = "" Then
            theReader.TextQualifier = """"c
          ElseIf GetSettings("text_qualifier_in", "") = "null" Then
            theReader.TextQualifier = ""
          Else
            theReader.TextQualifier = GetQualifier(GetSettings("text_qualifier_in", ""))
          End If

          otherDataTable = theReader.GetDataTable()
        Else
          Dim otherDataSet As New DataSet
          Dim xmlSettings As New System.Xml.XmlReaderSettings()
          ' Ignoring DTDs and clearing the resolver stops the reader from loading DTD or
          ' external resources while the file is parsed.
          xmlSettings.DtdProcessing = System.Xml.DtdProcessing.Ignore
          xmlSettings.XmlResolver = Nothing
          Using xmlInput As System.Xml.XmlReader = System.Xml.XmlReader.Create(strOtherFilepath, xmlSettings)
            otherDataSet.ReadXml(xmlInput)
          End Using
          ' Only the first table of the XML file is joined.
          otherDataTable = otherDataSet.Tables(0)
        End If

      Else
        otherDataTable = JoinTablesDataSet.Tables(strOtherTables)
      End If


      If GetSettings("case-sensitive", "") = "1" Then otherDataTable.CaseSensitive = True

      ' join with fixed contstants
      'spmap=a*,b*,....
      ' the new structure of join is that we can join tables with constants values by adding them with []
      If Not strColsJoin Is Nothing Then
        ' A plain name such as "price" becomes "price[price]". Entries that already contain a
        ' bracket are kept as written, which is how constants are joined.
        For iJoin As Integer = 0 To strColsJoin.Length - 1
          If strColsJoin(iJoin).IndexOf("[") = -1 Then
            strColsJoin(iJoin) = strColsJoin(iJoin) + "[" + strColsJoin(iJoin) + "]"
          End If
        Next
      End If

      Dim newParam As String() = strKeys.Split(",")


      Array.Resize(strOtherKeys, newParam.Length)
      Array.Resize(strInternalKeys, newParam.Length)

      'loop on all keys to copy the source key value to the new table
      If Not bAdvanced Then
        For iIndex As Integer = 0 To newParam.Length - 1
          strOtherKeys(iIndex) = newParam(iIndex).Substring(0, newParam(iIndex).IndexOf("=")).Replace(vbCrLf, "").Trim
          strInternalKeys(iIndex) = newParam(iIndex).Substring(newParam(iIndex).IndexOf("=") + 1, newParam(iIndex).Length - newParam(iIndex).IndexOf("=") - 1).Replace(vbCrLf, "").Trim
        Next
      Else
        ' In advanced mode the whole key text is passed on as one entry. Line breaks become
        ' spaces so that words on different lines stay apart.
        strOtherKeys(0) = strKeys.Replace(vbCrLf, " ").Trim
        strInternalKeys(0) = ""
      End If
      If (strColsJoin Is Nothing) Then
        ' ReDim Preserve on a Nothing array allocates one slot per column. Each column is then
        ' paired with its own name.
        ReDim Preserve strColsJoin(otherDataTable.Columns.Count - 1)
        Dim iCount As Integer = 0
        For Each col As DataColumn In otherDataTable.Columns
          strColsJoin(iCount) = col.ColumnName + "[" + col.ColumnName + "]"
          iCount = iCount + 1
        Next
      End If
      If Not strOtherFilepath = "" Then
        WriteInfoLog("joining file : " + strOtherFilepath + ".... rows: " & otherDataTable.Rows.Count.ToString & " columns: " & otherDataTable.Columns.Count.ToString())
      Else
        InvokeProcessStatus(statusCodes.ProcessingData, "joining data table : " + strOtherTables + "....")
      End If
      'SPMAP DATA: the return datatable

      FirstTable = MergeDataMulti(FirstTable, otherDataTable, strColsJoin, strOtherKeys, strInternalKeys, bAdvanced)

    Next

  End Sub

#End Region

#End Region

End Class
