' Stand-in for the Excel interop assembly (Microsoft.Office.Interop.Excel; there is no COM and no
' spreadsheet host here): opens a workbook with the ExcelDataReader package and saves its first
' sheet as comma-separated (xlCSVWindows) or tab-delimited (xlTextWindows) text in the system's
' code page. Only the members this repo calls.

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlTextWindows = 20
        xlCSVWindows = 23
    End Enum

    Public Class Application
        Public Sub New()
            Workbooks = New Workbooks()
        End Sub
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean
        Public ReadOnly Property Workbooks As Workbooks
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>Reads every cell of the first sheet; a missing file fails as the host does, with "could not be found".</summary>
        Public Function Open(ByVal fileName As String) As Workbook
            If Not File.Exists(fileName) Then
                Throw New FileNotFoundException("'" & fileName & "' could not be found.", fileName)
            End If
            Dim rows As New List(Of Object())
            Using stream As FileStream = File.Open(fileName, FileMode.Open, FileAccess.Read)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        For i As Integer = 0 To values.Length - 1
                            values(i) = reader.GetValue(i)
                        Next
                        rows.Add(values)
                    End While
                End Using
            End Using
            Return New Workbook(rows)
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly rows As List(Of Object())

        Friend Sub New(ByVal rows As List(Of Object()))
            Me.rows = rows
        End Sub

        Public Sub SaveAs(ByVal fileName As String, ByVal fileFormat As XlFileFormat)
            Dim separator As String = If(fileFormat = XlFileFormat.xlCSVWindows, ",", vbTab)
            Using writer As New StreamWriter(fileName, False, Encoding.Default)
                For Each values As Object() In rows
                    Dim cells As New List(Of String)
                    For Each value As Object In values
                        cells.Add(Cell(value, separator))
                    Next
                    writer.WriteLine(String.Join(separator, cells))
                Next
            End Using
        End Sub

        Public Sub Close(ByVal saveChanges As Boolean)
        End Sub

        ' Text holding the separator, a quote or a line break is quoted with inner quotes doubled.
        Private Shared Function Cell(ByVal value As Object, ByVal separator As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Dim text As String
            If TypeOf value Is DateTime Then
                Dim d As DateTime = CDate(value)
                text = If(d.TimeOfDay = TimeSpan.Zero, d.ToString("d"), d.ToString("g"))
            Else
                text = Convert.ToString(value)
            End If
            If text.Contains(separator) OrElse text.Contains("""") OrElse text.Contains(vbLf) Then
                text = """" & text.Replace("""", """""") & """"
            End If
            Return text
        End Function
    End Class

End Namespace
