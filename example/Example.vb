Imports DrareRen.ExportToPDF

''' <summary>
''' Example &lt;Txt|Csv&gt; &lt;input file&gt; &lt;output.pdf&gt; [separator]: writes the rows of a
''' Txt or Csv file as a PDF.
''' </summary>
Module Example
    Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("Example <Txt|Csv> <input file> <output.pdf> [separator]")
            Return 2
        End If
        Export.throwExceptions = True
        Dim source As New Export With {
            .SourceType = CType([Enum].Parse(GetType(SourceTypes), args(0), True), SourceTypes),
            .inputFileName = args(1)}
        If args.Length > 3 Then source.DataSeparatorChar = args(3)
        Try
            If source.ExportToPDF(args(2)) Then
                Console.WriteLine("Wrote " & args(2))
                Return 0
            End If
            Console.WriteLine("Nothing written: " & args(1) & " has no rows.")
        Catch ex As ExportToPDFException
            Console.WriteLine("Nothing written: " & ex.Message)
        End Try
        Return 1
    End Function
End Module
