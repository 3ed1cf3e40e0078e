Imports System.IO

Public Class CsvTests
    <Fact>
    Public Sub ReadUTF8FileDelim_FiltersAndSortsQuotedRows()
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllText(path, "id,name" & vbCrLf & "2,""b, quoted""" & vbCrLf & "1,a" & vbCrLf & "3,c" & vbCrLf)
        Dim table As DataTable = GPCommon.Main.ReadUTF8FileDelim(path, ",", """", "id <> '3'", "id")
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal("a", table.Rows(0)("name"))
        Assert.Equal("b, quoted", table.Rows(1)("name"))
    End Sub
End Class
