' Stand-in for the GenericParsing library (not served by any package registry here): a small
' delimited and fixed-width text parser with only the members this repo calls.

Public Class GenericParserAdapter
    Private sourcePath As String
    Private sourceEncoding As Encoding = Encoding.Default

    Public Property ColumnDelimiter As Char = ","c
    Public Property ColumnWidths As Integer()
    Public Property TextQualifier As Char = """"c
    Public Property CommentCharacter As Char = "#"c
    Public Property TrimResults As Boolean
    Public Property FirstRowHasHeader As Boolean
    Public Property IncludeFileLineNumber As Boolean
    Public Property MaxRows As Integer
    ''' <summary>
    ''' This stub never reads MaxBufferSize, because GetDataTable loads the whole file with
    ''' ReadToEnd. In the GenericParsing library, this property sets the size of the internal buffer
    ''' the parser reads data through.
    ''' </summary>
    Public Property MaxBufferSize As Integer = 4096
    Public Property SkipStartingDataRows As Integer
    Public Property SkipEndingDataRows As Integer

    Public Sub SetDataSource(ByVal path As String)
        SetDataSource(path, Encoding.Default)
    End Sub

    Public Sub SetDataSource(ByVal path As String, ByVal enc As Encoding)
        sourcePath = path
        sourceEncoding = enc
    End Sub

    ''' <summary>Reads the source from its start: header, SkipStartingDataRows, then up to MaxRows rows.</summary>
    Public Function GetDataTable() As DataTable
        Dim text As String
        Using reader As New StreamReader(sourcePath, sourceEncoding, True)
            text = reader.ReadToEnd()
        End Using
        Dim records As List(Of KeyValuePair(Of Integer, List(Of String))) = ReadRecords(text)
        Dim dt As New DataTable()
        Dim first As Integer = 0
        If FirstRowHasHeader AndAlso records.Count > 0 Then
            For Each name As String In records(0).Value
                AddColumn(dt, name)
            Next
            first = 1
        End If
        If IncludeFileLineNumber Then dt.Columns.Add("FileLineNumber", GetType(Integer)).SetOrdinal(0)
        Dim last As Integer = records.Count - 1 - SkipEndingDataRows
        Dim index As Integer = first + SkipStartingDataRows
        While index <= last AndAlso (MaxRows <= 0 OrElse dt.Rows.Count < MaxRows)
            Dim values As List(Of String) = records(index).Value
            Dim offset As Integer = If(IncludeFileLineNumber, 1, 0)
            While dt.Columns.Count - offset < values.Count
                AddColumn(dt, "Column" & (dt.Columns.Count - offset + 1))
            End While
            Dim row As DataRow = dt.NewRow()
            If IncludeFileLineNumber Then row(0) = records(index).Key
            For i As Integer = 0 To values.Count - 1
                row(i + offset) = values(i)
            Next
            dt.Rows.Add(row)
            index += 1
        End While
        Return dt
    End Function

    Private Shared Sub AddColumn(ByVal dt As DataTable, ByVal name As String)
        Dim unique As String = name
        Dim n As Integer = 1
        While dt.Columns.Contains(unique)
            n += 1
            unique = name & n
        End While
        dt.Columns.Add(unique)
    End Sub

    ' Each record with the file line it starts on; comment and empty lines are left out (a line
    ' starting with CommentCharacter, "#" unless the caller sets another or Nothing).
    Private Function ReadRecords(ByVal text As String) As List(Of KeyValuePair(Of Integer, List(Of String)))
        Dim records As New List(Of KeyValuePair(Of Integer, List(Of String)))
        Dim pos As Integer = 0
        Dim line As Integer = 1
        While pos < text.Length
            Dim startLine As Integer = line
            Dim values As List(Of String)
            If CommentCharacter <> ChrW(0) AndAlso text(pos) = CommentCharacter Then
                values = Nothing
                SkipLine(text, pos, line)
            ElseIf ColumnWidths IsNot Nothing AndAlso ColumnWidths.Length > 0 Then
                values = ReadFixed(text, pos, line)
            Else
                values = ReadDelimited(text, pos, line)
            End If
            If values IsNot Nothing AndAlso Not (values.Count = 1 AndAlso values(0) = "") Then
                records.Add(New KeyValuePair(Of Integer, List(Of String))(startLine, values))
            End If
        End While
        Return records
    End Function

    Private Shared Function SkipLine(ByVal text As String, ByRef pos As Integer, ByRef line As Integer) As String
        Dim start As Integer = pos
        While pos < text.Length AndAlso text(pos) <> vbLf
            pos += 1
        End While
        Dim result As String = text.Substring(start, pos - start).TrimEnd(ChrW(13))
        pos += 1
        line += 1
        Return result
    End Function

    Private Function ReadFixed(ByVal text As String, ByRef pos As Integer, ByRef line As Integer) As List(Of String)
        Dim raw As String = SkipLine(text, pos, line)
        If raw = "" Then Return Nothing
        Dim values As New List(Of String)
        Dim start As Integer = 0
        For Each width As Integer In ColumnWidths
            Dim part As String = If(start < raw.Length, raw.Substring(start, Math.Min(width, raw.Length - start)), "")
            values.Add(If(TrimResults, part.Trim(), part))
            start += width
        Next
        Return values
    End Function

    Private Function ReadDelimited(ByVal text As String, ByRef pos As Integer, ByRef line As Integer) As List(Of String)
        Dim values As New List(Of String)
        Dim field As New StringBuilder()
        Dim quoted As Boolean = False
        Dim inQuotes As Boolean = False
        While pos < text.Length
            Dim c As Char = text(pos)
            pos += 1
            If inQuotes Then
                If c = TextQualifier Then
                    If pos < text.Length AndAlso text(pos) = TextQualifier Then
                        field.Append(c)
                        pos += 1
                    Else
                        inQuotes = False
                    End If
                Else
                    If c = vbLf Then line += 1
                    field.Append(c)
                End If
            ElseIf TextQualifier <> ChrW(0) AndAlso c = TextQualifier AndAlso field.ToString().Trim() = "" Then
                inQuotes = True
                quoted = True
                field.Clear()
            ElseIf c = ColumnDelimiter Then
                values.Add(Finish(field, quoted))
                quoted = False
            ElseIf c = vbLf Then
                line += 1
                Exit While
            ElseIf c <> vbCr Then
                field.Append(c)
            End If
        End While
        values.Add(Finish(field, quoted))
        Return values
    End Function

    Private Function Finish(ByVal field As StringBuilder, ByVal quoted As Boolean) As String
        Dim value As String = field.ToString()
        field.Clear()
        Return If(TrimResults AndAlso Not quoted, value.Trim(), value)
    End Function
End Class
