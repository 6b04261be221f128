Imports DrareRen.ExportToPDF

Public Class ExportTests
    ''' <summary>
    ''' Writes the source and returns each word of the PDF with its box.
    ''' </summary>
    Private Shared Function WrittenWords(ByVal source As Export) As String
        Dim pdf As String = Path.Combine(NewFolder(), "out.pdf")
        Assert.True(source.ExportToPDF(pdf))
        ' pdftotext -bbox writes every word with its xMin, yMin, xMax and yMax to standard output,
        ' which "-" selects.
        Return Run("pdftotext", "-bbox " & pdf & " -")
    End Function

    Private Shared Sub AssertWordAt(ByVal words As String, ByVal word As String, ByVal xMin As String)
        ' "0*" lets the prefix "36." match "36.000000" and "208.8" match "208.800000".
        Assert.Matches($"xMin=""{xMin}0*"" yMin=""[0-9.]+"" xMax=""[0-9.]+"" yMax=""[0-9.]+"">{word}<", words)
    End Sub

    <Theory>
    <InlineData(SourceTypes.Txt, "name\tqty\tnote\nbolt\t4\n", Nothing)>
    <InlineData(SourceTypes.Csv, "name,qty,note\nbolt,4\n", "")>
    <InlineData(SourceTypes.Csv, "name;qty;note\nbolt;4\n", "; ")>
    Public Sub SeparatedText_EveryLineIsARowInItsColumns(ByVal type As SourceTypes, ByVal content As String, ByVal separator As String)
        Dim input As String = Path.Combine(NewFolder(), "in.txt")
        ' The InlineData strings hold a literal \t and \n, turned here into real tab and LF.
        File.WriteAllText(input, content.Replace("\t", vbTab).Replace("\n", vbLf))

        ' Each case, with no separator, an empty one or "; ", must give the same three-column
        ' layout.
        Dim words As String = WrittenWords(New Export With {.SourceType = type, .inputFileName = input, .DataSeparatorChar = separator})

        ' Three columns of 32 Courier characters, 172.8 points, from the margin at 36.
        AssertWordAt(words, "name", "36.")
        ' 172.8 points over 32 characters is 5.4 points each, so the columns start at 36, 36 +
        ' 172.8 = 208.8 and 208.8 + 172.8 = 381.6.
        AssertWordAt(words, "qty", "208.8")
        AssertWordAt(words, "note", "381.6")
        AssertWordAt(words, "bolt", "36.")
        AssertWordAt(words, "4", "208.8")
        ' The input is closed again: it opens with no sharing.
        File.Open(input, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub SeparatedText_ALaterLineWithMoreFieldsAddsAColumn()
        Dim input As String = Path.Combine(NewFolder(), "in.csv")
        ' Only the second line has a third field.
        File.WriteAllText(input, "a,b" & vbLf & "c,d,e" & vbLf & "f,g" & vbLf)

        Dim words As String = WrittenWords(New Export With {.SourceType = SourceTypes.Csv, .inputFileName = input})

        ' Three columns of 32 Courier characters, as in the test above.
        AssertWordAt(words, "e", "381.6")
        ' The row after the wider line still starts at the margin.
        AssertWordAt(words, "f", "36.")
    End Sub

    <Fact>
    Public Sub DataTable_CutsLongCellsToTheirColumn_AndPagesLongTables()
        Dim table As New DataTable
        table.Columns.Add("id", GetType(Integer))
        table.Columns.Add("text", GetType(String))
        For i As Integer = 1 To 60
            table.Rows.Add(i, New String("x"c, 47) & "CUT")
        Next

        Dim words As String = WrittenWords(New Export With {.SourceType = SourceTypes.DataTable, .DataSourceTable = table})

        ' 47 rows fit on an A4 page; two columns of 48 characters keep 47 of a cell.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(words, "<page ").Count)
        ' With 47 rows to a page, 60 rows need a second page, and row 60 starts at the margin
        ' there.
        AssertWordAt(words, "60", "36.")
        ' The second column starts at 36 + 48 × 5.4 = 295.2.
        AssertWordAt(words, New String("x"c, 47), "295.2")
        Assert.DoesNotContain("CUT", words)
    End Sub

    <Fact>
    Public Sub DataTableSourceWithNoTable_RaisesAndWritesNothing()
        ' throwExceptions is set through the class, so the setting stays for later tests in the
        ' same process.
        Export.throwExceptions = True
        Dim pdf As String = Path.Combine(NewFolder(), "out.pdf")

        Assert.Throws(Of ExportToPDFException)(Function() New Export With {.SourceType = SourceTypes.DataTable}.ExportToPDF(pdf))
        ' The failed export must leave no file behind.
        Assert.False(File.Exists(pdf))
    End Sub
End Class
