Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Namespace DrareRen.ExportToPDF
Partial Public Class Export
#Region "Private Members"
    Private Shared j As Boolean
    Private m As DataTable
    Private t As Font
    Private w As Boolean
    Private ac As String
#End Region

#Region "Methods"
    ''' <summary>Loading source data in source table.</summary>
    Private Sub LoadSourceTable()
        LicenseModule.Current.ExportPriority = ExportPriorities.Normal
        Dim sourceTableFileName As String = Me.ac & Constants.SourceTableXlsFileName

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
                        ' The shared flag j decides, for every instance, whether a failure throws
                        ' or shows a message box.
                        If j Then
                            Throw New ExportToPDFException(Constants.strDataTableIsNothing)
                        Else
                            MessageBox.Show(Constants.strDataTableIsNothing, Constants.strExportToPDFToolkitInformation, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Exit Sub
                    Else
                        ' The caller's table is used by reference, not copied.
                        Me.m = Me.DataSourceTable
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
                        Me.w = False

                        If Me.LoadExcelFileAsSourceTable() = False Then

                            If j Then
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

                    Dim con As New OleDb.OleDbConnection(strConnectionString)
                    Dim da As New OleDb.OleDbDataAdapter

                    con.Open()

                    ' Any "]" is removed from the name so that the closing bracket appended here
                    ' is the one that ends the table name.
                    Dim cmd As New OleDb.OleDbCommand(Constants.strSelectSqlPrefix & Replace(Me.SourceTableSheetName, "]", "") & "]", con)
                    cmd.CommandType = CommandType.Text
                    da.SelectCommand = cmd
                    Me.m = New DataTable
                    da.Fill(Me.m)
                    con.Close()

                    '//deleting source table temp file (if exists)
                    Try
                        ' This runs after con.Close, so Jet no longer holds the file open. On the
                        ' fast path no temp file exists and the error is ignored.
                        Kill(sourceTableFileName)
                    Catch excp As Exception

                    End Try
                Case SourceTypes.Access
                    '//access file
                    Dim strConnectionString As String = Constants.strAccessOleDBConnectionPrefix & Me.inputFileName
                    Dim con As New OleDb.OleDbConnection(strConnectionString)
                    Dim da As New OleDb.OleDbDataAdapter

                    con.Open()

                    Dim cmd As New OleDb.OleDbCommand(Constants.strSelectSqlPrefix & Replace(Me.SourceTableSheetName, "]", "") & "]", con)
                    cmd.CommandType = CommandType.Text
                    da.SelectCommand = cmd
                    Me.m = New DataTable
                    da.Fill(Me.m)
                    con.Close()
                Case SourceTypes.Word

                    If Me.LoadWordFileAsSourceTable() = False Then

                        If j Then
                            Throw New ExportToPDFException(Constants.strUnableToConverWordFileIntoSourceTable)
                        Else
                            MessageBox.Show(Constants.strUnableToConverWordFileIntoSourceTable, Constants.strExportToPDFToolkitError, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Exit Sub
                    Else
                        '//word file was converted into sourcetable.xls

                        '//oleDB path since the Word file was converted into SourceTable.xls file
                        Dim strConnectionString As String = Constants.strOleDBConnectionPrefix & sourceTableFileName
                        Dim con As New OleDb.OleDbConnection(strConnectionString)
                        Dim da As New OleDb.OleDbDataAdapter

                        con.Open()

                        ' A converted Word file is always read with the same fixed command,
                        ' whatever SourceTableSheetName holds.
                        Dim cmd As New OleDb.OleDbCommand(Constants.strSelectSourceTableCommandText, con)
                        cmd.CommandType = CommandType.Text
                        da.SelectCommand = cmd
                        Me.m = New DataTable
                        da.Fill(Me.m)
                        con.Close()
                        '//deleting temp source table file 
                        Try
                            Kill(sourceTableFileName)
                        Catch excp As Exception

                        End Try
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub
    Private Sub loadSeparatedTextAsTable()
        LicenseModule.Current.ExportPriority = ExportPriorities.Normal
        Dim sr As New StreamReader(Me.inputFileName)
        Dim strBuffer As String
        Dim firstRow As Boolean = True
        Dim strColName As String = ""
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
                ' Columns come only from the first line and are named f0, f1, ... fn. For example,
                ' "a,b,c" gives f0, f1 and f2. A line with no separator gives the single column
                ' f0.
                While True
                    Dim nPos As Integer = InStr(str, Me.DataSeparatorChar)
                    '//the strBuffer contains other separar chars (ex: ,)
                    If nPos > 0 Then
                        strColName = Mid(str, 1, nPos - 1)
                        str = Mid(str, nPos + 1)
                        Me.m.Columns.Add("f" & nFieldCount, GetType(String))
                    Else
                        'the strBuffer does not contain the separar char
                        Me.m.Columns.Add("f" & nFieldCount, GetType(String))
                        Exit While
                    End If
                    nFieldCount = nFieldCount + 1
                End While
                firstRow = False
            End If

            '//proceeding with the other rows
            strColName = ""
            ' The first line is split again here, so it is also stored as a data row. Its values
            ' are not used as column names.
            Dim r As DataRow = Me.m.NewRow
            nFieldCount = 0
            While True
                Dim nPos As Integer = InStr(strBuffer, Me.DataSeparatorChar)
                '//the strBuffer contains other separar chars (ex: ,)
                If nPos > 0 Then
                    strColName = Mid(strBuffer, 1, nPos - 1)
                    strBuffer = Mid(strBuffer, nPos + 1)
                    ' A line with more fields than the first line throws on the field past the
                    ' last column. A line with fewer fields leaves the remaining cells empty.
                    r.Item(nFieldCount) = strColName
                Else
                    'the strBuffer does not contain the separar char
                    r.Item(nFieldCount) = strBuffer
                    Exit While
                End If
                nFieldCount = nFieldCount + 1
            End While
            Me.m.Rows.Add(r)
        End While
    End Sub
#End Region
End Class
End Namespace
