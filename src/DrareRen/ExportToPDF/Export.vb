Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Namespace DrareRen.ExportToPDF
Partial Public Class Export
#Region "Private Members"
    Private fieldNamesSuffixed As Boolean
    Private currentDirectory As String
    Private sheetCount As Integer
#End Region

#Region "Settings"
    Public Property SourceType As SourceTypes
    ''' <summary>The Txt, Csv, Excel, Access or Word file to read.</summary>
    Public Property inputFileName As String
    ''' <summary>The separator of a Txt or Csv file; tab and comma when empty.</summary>
    Public Property DataSeparatorChar As String
    Public Property DataSourceTable As DataTable
    Public Property XlsConvertMode As XlsConvertModes
    Public Property allowExcelHeaders As Boolean
    ''' <summary>The worksheet of an Excel file, or the table of an Access file.</summary>
    Public Property SourceTableSheetName As String
    ''' <summary>The longest row that a paragraph of a Word file gives; longer ones are split.</summary>
    Public Property WordNumberCharsInString As Integer = 255
#End Region

    ''' <summary>
    ''' SourceTable.xls is written in the current directory; its template is read from the
    ''' assembly's folder.
    ''' </summary>
    Public Sub New()
        Me.currentDirectory = Environment.CurrentDirectory & Path.DirectorySeparatorChar
        Me.appDirectory = Path.GetDirectoryName(GetType(Export).Assembly.Location) & Path.DirectorySeparatorChar
    End Sub

#Region "Methods"
    ''' <summary>
    ''' Loads the source and writes every row of it, in its columns, as a PDF of A4 pages.
    ''' </summary>
    ''' <returns>True when the file was written; False when the source gave no columns or failed to load.</returns>
    Public Function ExportToPDF(ByVal pdfFileName As String) As Boolean
        Me.sourceTable = New DataTable
        Me.LoadSourceTable()
        If Me.sourceTable.Columns.Count = 0 Then Return False

        Const pageWidth As Double = 595, pageHeight As Double = 842, margin As Double = 36
        Dim doc As New PDFexport.PdfDoc
        Dim style As New PDFexport.ColorStat(New PDFexport.FontDef(doc, "Courier"), 9, Color.Black)
        Dim pen As New PDFexport.PenProp(doc, 0.25, Color.Gray, 0, 0)
        ' Courier's characters are all 0.6 of its size wide; one space parts the columns.
        Dim cellChars As Integer = Math.Max(1, Int((pageWidth - 2 * margin) / (0.6 * style.turk) / Me.sourceTable.Columns.Count) - 1)
        Dim page As New PDFexport.Page(doc, pageWidth, pageHeight)
        Dim y As Double = pageHeight - margin
        For Each row As DataRow In Me.sourceTable.Rows
            If y - style.strokL < margin Then
                page = New PDFexport.Page(doc, pageWidth, pageHeight)
                y = pageHeight - margin
            End If
            y -= style.strokL
            Dim line As String = ""
            For Each cell As Object In row.ItemArray
                line &= Mid(cell.ToString(), 1, cellChars).PadRight(cellChars + 1)
            Next
            page.Add(New PDFexport.DocText With {.ColorStat = style, .Text = line.TrimEnd(), .X1 = margin, .Y1 = y + style.turk / 2})
            page.Add(New PDFexport.DocLine With {.PenProp = pen, .X1 = margin, .Y1 = y, .X2 = pageWidth - margin, .Y2 = y})
        Next
        doc.CreatePDF(pdfFileName)
        Return True
    End Function

    ''' <summary>Loading source data in source table.</summary>
    Private Sub LoadSourceTable()
        LicenseModule.Current.ExportPriority = ExportPriorities.Normal
        Dim sourceTableFileName As String = Me.currentDirectory & Constants.SourceTableXlsFileName

        Try
            Try
                If Me.DataSeparatorChar.Length > 1 Then
                    ' Only the first character of a longer separator is kept, and Trim then turns
                    ' a lone space into an empty string. For example, "; " becomes ";" and " ,"
                    ' becomes "". An empty result falls back to tab for Txt and to comma for Csv.
                    ' The empty Catch also covers a separator of Nothing.
                    Me.DataSeparatorChar = Trim(Mid(Me.DataSeparatorChar, 1, 1))
                End If
            Catch excp As Exception

            End Try

            '// checking source type choice
            '// checking separar char

            Select Case Me.SourceType
                Case SourceTypes.Txt
                    '// txt file
                    If Me.DataSeparatorChar = "" Then Me.DataSeparatorChar = ControlChars.Tab
                    Me.loadSeparatedTextAsTable()
                Case SourceTypes.Csv
                    '// csv file
                    If Me.DataSeparatorChar = "" Or Me.DataSeparatorChar = ControlChars.Tab Then Me.DataSeparatorChar = ","
                    Me.loadSeparatedTextAsTable()
                Case SourceTypes.DataTable

                    '//data table
                    If Me.DataSourceTable Is Nothing Then
                        ' The shared flag throwExceptions decides, for every instance, whether a failure throws
                        ' or shows a message box.
                        If throwExceptions Then
                            Throw New ExportToPDFException(Constants.strDataTableIsNothing)
                        Else
                            MessageBox.Show(Constants.strDataTableIsNothing, Constants.strExportToPDFToolkitInformation, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Exit Sub
                    Else
                        ' The caller's table is used by reference, not copied.
                        Me.sourceTable = Me.DataSourceTable
                    End If
                Case SourceTypes.Excel
                    '//excel file
                    Dim strConnectionString As String
                    If Me.XlsConvertMode = XlsConvertModes.Fast Then

                        '//fast path to connect to excel file database
                        strConnectionString = ("Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & Me.inputFileName & ";Extended Properties='Excel 8.0") + IIf(Me.allowExcelHeaders, ";HDR=YES'", ";HDR=NO'")

                        '//trim sheet name
                        If Me.SourceTableSheetName <> String.Empty Then
                            ' Jet addresses a worksheet by its name followed by "$". For example,
                            ' " Sheet1 " becomes "Sheet1$".
                            Me.SourceTableSheetName = Trim(Me.SourceTableSheetName) & "$"
                        End If
                    Else
                        '//reading excel spreadsheet
                        Me.fieldNamesSuffixed = False

                        If Me.OleDBCreateTable() = False Then

                            If throwExceptions Then
                                Throw New ExportToPDFException(Constants.strUnableToConverExcelFileIntoSourceTableXls)
                            Else
                                MessageBox.Show(Constants.strUnableToConverExcelFileIntoSourceTableXls, Constants.strExportToPDFToolkitError, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                            Exit Sub
                        Else

                            '//oleDB path since the Excel file was converted into SourceTable.xls file
                            strConnectionString = Constants.strOleDBConnectionPrefix & sourceTableFileName
                        End If
                    End If

                    Using con As New OleDb.OleDbConnection(strConnectionString)
                        Dim da As New OleDb.OleDbDataAdapter

                        con.Open()

                        ' Any "]" is removed from the name so that the closing bracket appended here
                        ' is the one that ends the table name.
                        Dim cmd As New OleDb.OleDbCommand(Constants.strSelectSqlPrefix & Replace(Me.SourceTableSheetName, "]", "") & "]", con)
                        cmd.CommandType = CommandType.Text
                        da.SelectCommand = cmd
                        Me.sourceTable = New DataTable
                        da.Fill(Me.sourceTable)
                    End Using

                    '//deleting source table temp file (if exists)
                    Try
                        ' This runs after the connection is closed, so Jet no longer holds the file
                        ' open. On the fast path no temp file exists and the error is ignored.
                        Kill(sourceTableFileName)
                    Catch excp As Exception

                    End Try
                Case SourceTypes.Access
                    '//access file
                    Dim strConnectionString As String = Constants.strAccessOleDBConnectionPrefix & Me.inputFileName
                    Using con As New OleDb.OleDbConnection(strConnectionString)
                        Dim da As New OleDb.OleDbDataAdapter

                        con.Open()

                        Dim cmd As New OleDb.OleDbCommand(Constants.strSelectSqlPrefix & Replace(Me.SourceTableSheetName, "]", "") & "]", con)
                        cmd.CommandType = CommandType.Text
                        da.SelectCommand = cmd
                        Me.sourceTable = New DataTable
                        da.Fill(Me.sourceTable)
                    End Using
                Case SourceTypes.Word

                    If Me.ConvertRichToTextString() = False Then

                        If throwExceptions Then
                            Throw New ExportToPDFException(Constants.strUnableToConverWordFileIntoSourceTable)
                        Else
                            MessageBox.Show(Constants.strUnableToConverWordFileIntoSourceTable, Constants.strExportToPDFToolkitError, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Exit Sub
                    Else
                        '//word file was converted into sourcetable.xls

                        '//oleDB path since the Word file was converted into SourceTable.xls file
                        Dim strConnectionString As String = Constants.strOleDBConnectionPrefix & sourceTableFileName
                        Using con As New OleDb.OleDbConnection(strConnectionString)
                            Dim da As New OleDb.OleDbDataAdapter

                            con.Open()

                            ' A converted Word file is always read with the same fixed command,
                            ' whatever SourceTableSheetName holds.
                            Dim cmd As New OleDb.OleDbCommand(Constants.strSelectSourceTableCommandText, con)
                            cmd.CommandType = CommandType.Text
                            da.SelectCommand = cmd
                            Me.sourceTable = New DataTable
                            da.Fill(Me.sourceTable)
                        End Using
                        '//deleting temp source table file 
                        Try
                            Kill(sourceTableFileName)
                        Catch excp As Exception

                        End Try
                    End If
            End Select
        Catch ex As Exception
            If throwExceptions Then
                Throw New ExportToPDFException(ex.Message)
            Else
                MessageBox.Show(ex.Message, Constants.strExportToPDFToolkitError, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A partly loaded table is not exported.
                Me.sourceTable = New DataTable
            End If
        End Try
    End Sub
    Private Sub loadSeparatedTextAsTable()
        LicenseModule.Current.ExportPriority = ExportPriorities.Normal
        Dim sr As New StreamReader(Me.inputFileName)
        Dim strBuffer As String
        Dim firstRow As Boolean = True
        Dim strField As String = ""
        Dim nFieldCount As Integer = 0
        '//reading text file line by line
        strBuffer = ""
        While sr.Peek <> -1
            strBuffer = sr.ReadLine
            '//first line contains the column names
            '//the column names can be f0; f1; f2 ... fn
            If firstRow Then
                Dim str As String = strBuffer
                nFieldCount = 0
                ' Columns come from the first line and are named f0, f1, ... fn. For example,
                ' "a,b,c" gives f0, f1 and f2. A line with no separator gives the single column
                ' f0. A later line with more fields adds the columns it needs.
                While True
                    Dim nPos As Integer = InStr(str, Me.DataSeparatorChar)
                    '//the strBuffer contains other separar chars (ex: ,)
                    If nPos > 0 Then
                        strField = Mid(str, 1, nPos - 1)
                        str = Mid(str, nPos + 1)
                        Me.sourceTable.Columns.Add("f" & nFieldCount, GetType(String))
                    Else
                        'the strBuffer does not contain the separar char
                        Me.sourceTable.Columns.Add("f" & nFieldCount, GetType(String))
                        Exit While
                    End If
                    nFieldCount = nFieldCount + 1
                End While
                firstRow = False
            End If

            '//proceeding with the other rows
            strField = ""
            ' The first line is split again here, so it is also stored as a data row. Its values
            ' are not used as column names.
            Dim r As DataRow = Me.sourceTable.NewRow
            nFieldCount = 0
            While True
                Dim nPos As Integer = InStr(strBuffer, Me.DataSeparatorChar)
                ' A line with more fields than the columns adds the next one. A line with fewer
                ' fields leaves the remaining cells empty.
                If nFieldCount = Me.sourceTable.Columns.Count Then Me.sourceTable.Columns.Add("f" & nFieldCount, GetType(String))
                '//the strBuffer contains other separar chars (ex: ,)
                If nPos > 0 Then
                    strField = Mid(strBuffer, 1, nPos - 1)
                    strBuffer = Mid(strBuffer, nPos + 1)
                    r.Item(nFieldCount) = strField
                Else
                    'the strBuffer does not contain the separar char
                    r.Item(nFieldCount) = strBuffer
                    Exit While
                End If
                nFieldCount = nFieldCount + 1
            End While
            Me.sourceTable.Rows.Add(r)
        End While
        sr.Close()
    End Sub
#End Region
End Class
End Namespace
