''' <summary>
''' Issue 7: each transform step of a profile, run by ProcessCurrentFile on a source the test
''' writes, with the step's own settings file (a table named after the profile, "t").
''' </summary>
Public Class TransformTests
    Inherits ProgramFolder

    ''' <summary>
    ''' With remove 1, only mapped columns are kept, so c is dropped. zz is missing from the source,
    ''' yet its new name Z still appears as an empty column.
    ''' </summary>
    <Fact>
    Public Sub Rename_WithRemove_KeepsOnlyMappedColumns_HeaderAndRowsAligned()
        Save("changer.xml", Table("t", "old,new", "a", "A", "b", "B", "zz", "Z"))
        Assert.Equal({"A,B,Z", "1,2,", "4,5,"}, Export("a,b,c|1,2,3|4,5,6", "change", "1", "remove", "1"))
    End Sub

    <Fact>
    Public Sub Rename_ThatFails_StopsTheJob_UnlessContinueOnError_AndChangeFirstRenamesBeforeReplace()
        ' Renaming a to an empty name fails. The replace rule names column "B", which exists only
        ' after b has been renamed.
        Save("changer.xml", Table("t", "old,new", "a", "", "b", "B"))
        Save("replace.xml", Table("t", "col,old,new", "B", "y", "why"))
        ' Without continueonerror, the failed rename stops the job, and the run returns False with
        ' the column named in the log.
        Assert.False(Run("a,b|1,2", "change", "1"))
        Assert.Contains("error while changing column: a to new name: ", lastRun.logText)
        ' With continueonerror, a keeps its old name. change_first renames b to B before the
        ' replace runs, so the rule on B turns y into why.
        Assert.Equal({"a,B", "1,why"}, Export("a,b|1,y", "change", "1", "continueonerror", "1", "change_first", "1", "replace", "1"))
    End Sub

    ''' <summary>
    ''' The join rows apply in file order, which gives the column order price, color, size. The XML
    ''' file's record elements act as rows. Source row 2 has no price in j.csv, so it gets an empty
    ''' price, blue from j.xml and L from j2.csv.
    ''' </summary>
    <Fact>
    Public Sub Join_AddsColumnsFromDelimitedAndXmlFiles_InTheirOrder()
        Save("join.xml", Table("t", "file,colsJoin,key",
                               TempFile("j.csv", "id,price|1,10|3,30"), "price", "id=id",
                               TempFile("j.xml", "<root><r><id>1</id><color>red</color></r><r><id>2</id><color>blue</color></r></root>"), "color", "id=id",
                               TempFile("j2.csv", "id,size|2,L|3,S"), "size", "id=id"))
        Assert.Equal({"id,name,price,color,size", "1,one,10,red,", "2,two,,blue,L", "3,three,30,,S"},
                     Export("id,name|1,one|2,two|3,three", "join", "1"))
    End Sub

    <Fact>
    Public Sub Join_InEveryBulkBatch_WithTheDate_AndARowWithoutColsJoinJoinsAllColumns()
        Save("join.xml", Table("t", "file,colsJoin,key", TempFile("j.csv", "id,price|1,10|3,30|5,50"), "price", "id=id"))
        Dim today As String = Date.Now.ToShortDateString()
        ' rowbulks 2 splits the five rows into the batches 1-2, 3-4 and 5, and the join runs on
        ' each batch, so row 5 still gets 50. add_nowdate inserts NowDateCol holding today's short
        ' date ahead of the joined price.
        Assert.Equal({"id,NowDateCol,price", "1," & today & ",10", "2," & today & ",", "3," & today & ",30", "4," & today & ",", "5," & today & ",50"},
                     Export("id|1|2|3|4|5", "rowbulks", "2", "add_nowdate", "1", "join", "1"))
        ' TempFile without text only returns the path, so j.csv keeps the prices written above.
        ' The second join row has no colsJoin, so all of j2's columns are joined, and the clashing
        ' id becomes id_2.
        Save("join.xml", Table("t", "file,colsJoin,key", TempFile("j.csv"), "price", "id=id", TempFile("j2.csv", "id,size,color|1,L,red"), Nothing, "id=id"))
        Assert.Equal({"id,price,id_2,size,color", "1,10,1,L,red", "2,,,,"}, Export("id|1|2", "join", "1"))
    End Sub

    <Fact>
    Public Sub Join_SelectMode_FillsPlaceholdersFromTheRow_AndAFailingFilterMatchesNothing()
        ' With advanced 1, the key is a filter in which $$$id$$$ is replaced by each row's id. For
        ' the row with an empty id, the filter "id = " fails and matches nothing, which leaves
        ' price empty without stopping the job.
        Save("join.xml", Table("t", "file,colsJoin,key,advanced", TempFile("j.csv", "id,price|1,10|3,30"), "price", "id = $$$id$$$", "1"))
        Assert.Equal({"id,name,price", "1,one,10", ",none,", "3,three,30"}, Export("id,name|1,one|,none|3,three", "join", "1"))
    End Sub

    <Fact>
    Public Sub Pivot_AddsAColumnPerValueAndFunction_BlankAsZeroOrAsTextWithPivotText()
        Save("pivot.xml", Table("t", "file,key,functions,pivotcolumn,pivotvalue",
                                TempFile("pv.csv", "id,month,amount|1,Jan,5|1,Jan,7|1,Feb,1|2,Feb,4"), "id=id", "Sum,top", "month", "amount"))
        ' Each month gets one column per function: Sum is named Jan_Sum, while top is named by the
        ' value alone. For id 1, January's amounts 5 and 7 give Sum 12 and top 5. id 2 has no
        ' January rows, so both columns are 0.
        Assert.Equal({"id,name,Jan_Sum,Jan,Feb_Sum,Feb", "1,one,12,5,1,1", "2,two,0,0,4,4"}, Export("id,name|1,one|2,two", "pivot", "1"))
        Save("pivot.xml", Table("t", "file,key,functions,pivotcolumn,pivotvalue,map",
                                TempFile("pv.csv", "id,month,note|1,Jan,a|2,Feb,b"), "id=id", "top", "month", "note", "pricelevel"))
        ' pivot_text keeps the values as text and leaves cells with no match empty rather than 0.
        Assert.Equal({"id,Jan,Feb", "1,a,", "2,,b"}, Export("id|1|2", "pivot", "1", "pivot_text", "1"))
    End Sub

    <Fact>
    Public Sub Union_Split_AndColsToRows()
        Save("union.xml", Table("t", "file", TempFile("u.csv", "id,name|2,two")))
        Assert.Equal({"id,name", "1,one", "2,two"}, Export("id,name|1,one", "union", "1"))
        Save("split.xml", Table("t", "column,char,new_columns", "addr", "59", "part"))
        ' Character code 59 splits "a;b;c" into part_1 to part_3. A value with no separator, such
        ' as "x", leaves every part empty.
        Assert.Equal({"id,addr,part_1,part_2,part_3", "1,a;b;c,a,b,c", "2,x,,,"}, Export("id,addr|1,a;b;c|2,x", "split", "1"))
        ' Each source row becomes one row per month column, with the column's name in Month and
        ' its value in Amount.
        Assert.Equal({"id,Month,Amount", "1,Jan,5", "1,Feb,6", "2,Jan,7", "2,Feb,8"}, Export("id,Jan,Feb|1,5,6|2,7,8", "cols_to_rows", "2,Month,Amount"))
    End Sub

    <Fact>
    Public Sub Replace_InFileOrder_NumbersAsCharacterCodes()
        ' The rules run in file order. The first turns "banana" into "bonono". The rule with no
        ' old value changes nothing. The code 32 makes the third rule replace spaces, so "a b"
        ' becomes "o b" after the first rule and then "o_b".
        Save("replace.xml", Table("t", "col,old,new", "name", "a", "o", "name", Nothing, "x", "name", "32", "_"))
        Assert.Equal({"id,name", "1,bonono", "2,o_b"}, Export("id,name|1,banana|2,a b", "replace", "1"))
    End Sub

    <Fact>
    Public Sub Expressions_FirstAndLast_Numbering_AndGroupFunctions()
        Save("expfirst.xml", Table("t", "type,exp,newcol", "System.Int32", "Convert(amount, 'System.Int32') * 10", "amt10"))
        Save("exp.xml", Table("t", "type,exp,newcol", "System.String", "grp + '-' + id", "code"))
        ' amt10 from expfirst comes before num, and code from exp comes after it. The grp
        ' numbering with prefix P gives A P1, B P1, then the second A P2. The per-grp Sum of
        ' amount is 5+2=7 for A and 3 for B.
        Assert.Equal({"id,grp,amount,amt10,num,code,autonum_groupby,func_new_col", "1,A,5,50,1,A-1,P1,7", "2,B,3,30,2,B-2,P1,3", "3,A,2,20,3,A-3,P2,7"},
                     Export("id,grp,amount|1,A,5|2,B,3|3,A,2", "expfirst", "1", "exp", "1", "auto", "num", "autonum_groupby", "grp", "auto_prefix", "P",
                            "func_groupby_cols", "grp", "func_col", "amount", "group_func", "Sum"))
    End Sub

    <Fact>
    Public Sub Grouping_AndRemoveDuplicates_TakeNullKeysAsOneGroup()
        ' Rows b and d have no id and form one group, just as a and c form the group for id 1.
        ' remove_duplicates keeps the first row of each group (a, b, e) and marks a and b with Y.
        ' The sums are 1+3=4, 2+4=6 and 5.
        Assert.Equal({"name,n,id,autonum_groupby,func_new_col,duplicates", "a,1,1,1,4,Y", "b,2,,1,6,Y", "e,5,2,1,5,"},
                     Export("name,n,id|a,1,1|b,2|c,3,1|d,4|e,5,2", "autonum_groupby", "id", "func_groupby_cols", "id", "func_col", "n", "group_func", "Sum",
                            "remove_duplicates", "id"))
    End Sub

    <Fact>
    Public Sub RemoveDuplicates_KeepsTheFirstInOrder_AfterTheFilter_AndAnEmptyFilterResultFails()
        ' The filter removes id 3 first. Sorting the remaining rows by name descending gives z(1),
        ' y(2), x(1), so z is kept for id 1 and marked Y.
        Assert.Equal({"id,name,duplicates", "1,z,Y", "2,y,"},
                     Export("id,name|1,x|2,y|1,z|3,w", "remove_duplicates", "id", "orderby", "name DESC", "filter", "id <> '3'"))
        ' A filter that matches no rows makes the run fail.
        Assert.False(Run("id,name|1,x", "filter", "id = '9'"))
        Assert.Contains("Filter retutned 0 rows!", lastRun.logText)
    End Sub

    <Fact>
    Public Sub Format_NumbersDatesAndCase()
        Save("format.xml", Table("t", "col,format-num,format-date,case", "price", "0.00", "", "", "day", "", "dd/MM/yyyy", "", "name", "", "", "up"))
        ' "0012.5" becomes 12.50 and "7" becomes 7.00. The ISO dates are rewritten day first, and
        ' the names are upper-cased.
        Assert.Equal({"id,price,day,name", "1,12.50,05/03/2024,ABC", "2,7.00,31/12/2024,DEF"},
                     Export("id,price,day,name|1,0012.5,2024-03-05,Abc|2,7,2024-12-31,dEF", "format", "1", "format_invariant_culture", "1"))
    End Sub

    <Fact>
    Public Sub Format_ThatFailsOnAValue_LeavesTheThreadCultureAsItWas()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' en-GB reads "05/03/2024" day first. The Finally block restores the thread's original
        ' culture for the tests that follow.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            ' A number that does not parse under format_invariant_culture, then a date that parses under neither culture.
            Save("format.xml", Table("t", "col,format-num,format-date,case", "price", "0.00", "", "", "day", "", "yyyy-MM-dd", ""))
            ' The price "x" stays as it is. The expected 2024-03-05 shows the day was read under
            ' en-GB after the price failed.
            Assert.Equal({"price,day", "x,2024-03-05"}, Export("price,day|x,05/03/2024", "format", "1", "format_invariant_culture", "1"))
            Save("format.xml", Table("t", "col,format-num,format-date,case", "bad", "", "yyyy-MM-dd", "", "day", "", "yyyy-MM-dd", ""))
            Assert.Equal({"bad,day", "x,2024-03-05"}, Export("bad,day|x,05/03/2024", "format", "1"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub WriteXml_WritesTheFilteredTable()
        ' The XML goes to the staticfile name in the host folder, and it holds only the rows the
        ' filter kept.
        Assert.True(Run("id,name|1,a|2,b", "write_xml", "1", "staticfile", "t.xml", "filter", "id <> '2'"), lastRun.logText)
        Assert.Equal({"a"}, XElement.Load(InHost("t.xml")).Elements().Select(Function(e) e.Element("name").Value))
    End Sub

    <Fact>
    Public Sub EmailAndHtmlColumns_BecomeTextColumns()
        Dim mail As String = "Subject: =?UTF-8?B?SMOpIHRoZXJl?=|From: a@x.org|To: b@y.org|Content-Type: multipart/alternative; boundary=""zz""||--zz|Content-Type: text/html||<b>no</b>|--zz|Content-Type: text/plain|Content-Transfer-Encoding: quoted-printable||Body =3D line|--zz--"
        ' TempFile turns each "|" into a line feed, so the double bars become the blank lines that
        ' end the headers and each part's headers. The doubled quotes keep the whole email in a
        ' single CSV field. The subject is decoded, the plain-text part is chosen over the HTML
        ' one with =3D turned back into "=", and the msg column itself ends up empty. For the html
        ' column, the tags are stripped to give html_as_text.
        Assert.Equal({"id,msg,html,eml_subject,eml_from,eml_to,eml_text_body,html_as_text", "1,,<p>Hello <b>World</b></p>,Hé there,a@x.org,b@y.org,Body = line,Hello World"},
                     Export("id,msg,html|1,""" & mail.Replace("""", """""") & """,<p>Hello <b>World</b></p>", "eml_columns", "msg", "html_columns", "html"))
    End Sub
End Class
