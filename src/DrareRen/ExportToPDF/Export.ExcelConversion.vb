Imports System.Data.OleDb
Imports System.IO
Namespace DrareRen.ExportToPDF
Partial Public Class Export

    ''' <summary>
    ''' Copies every worksheet of the Excel workbook inputFileName into its own table of
    ''' SourceTable.xls in currentDirectory, which is made from the template in appDirectory. It
    ''' runs in four steps that must stay in this order: read and, when needed, rename the sheet
    ''' names; replace the output workbook with the template; read each sheet's row count, column
    ''' count and column types; then read each row, create the table and insert the rows. On failure
    ''' it throws ExportToPDFException when throwExceptions is True; some failures only return
    ''' False, with no message or exception.
    ''' </summary>
    Private Function OleDBCreateTable() As Boolean
        Dim strValue As String
        Dim cmdExport As OleDbCommand
        Dim drExport As OleDbDataReader
        ExportState.Current.Mode = ExportDefaults.Mode

        Dim strText As String
        Dim ablnRowHasValue() As Boolean
        Dim astrLength(0) As String
        Dim astr2Types(0, 0) As String
        Dim astrFieldNames(0) As String

        Dim astrRowValues(0) As String
        astrLength = New String(0) {}
        astrFieldNames = New String(0) {}
        Dim astr2Sheets(0, 0) As String
        astr2Types = New String(0, 0) {}

        Dim index As Integer
        Dim cmdSql As OleDbCommand
        Dim cnInput, cnNew As OleDbConnection
        Dim strNewConnection As String
        Dim adp As OleDbDataAdapter
        Dim intIndex4 As Integer
        Dim strField, strRecType As String
        Dim intIndex As Integer
        Dim intIndex2 As Integer
        Dim intIndex3 As Integer
        Dim intCount As Integer
        Dim colSchema As DataColumn
        Dim rowData As DataRow
        Dim ds As Object
        Dim dtTables, dtSchema As DataTable
        Dim strSql, strInputConnection As String
        Dim strTableName As String
        Dim intType As Integer

        Dim inputFile As String = inputFileName

        ReDim ablnRowHasValue(0)

        Dim blnNameHasSpace As Boolean
        Try
            blnNameHasSpace = False
            ' ReadSheetNames fills sheetNames and returns their count, and every later loop is
            ' bounded by sheetCount. A single name with a space makes the method work from a
            ' renamed copy of the workbook.
            sheetCount = ReadSheetNames()
            For intIndex = 0 To sheetCount - 1
                If blnNameHasSpace = False Then
                    blnNameHasSpace = InStr(sheetNames(intIndex), " ", CompareMethod.Binary) > 0
                End If
            Next

            ' The whole workbook is read as text, and each sheet name with a space is rewritten
            ' inside it with underscores. The result goes to RenamedInput.xls, which the
            ' connections below open instead of inputFileName. Each space becomes one underscore,
            ' so the file keeps its length.
            If blnNameHasSpace = True Then
                inputFile = currentDirectory & ExportConstants.renamedInput
                Dim strFileContent As String
                ' In Binary mode FileGet fills a String with as many characters as it already
                ' holds, so the buffer is sized to the file's length in bytes to read all of it.
                strFileContent = New String(" "c, CInt(FileLen(inputFileName)))
                Dim intFreefile As Integer
                intFreefile = FreeFile()
                FileOpen(intFreefile, inputFileName, OpenMode.Binary)
                FileGet(intFreefile, strFileContent)
                FileClose(intFreefile)
                For intIndex = 0 To sheetCount - 1
                    If InStr(sheetNames(intIndex), " ") > 0 Then
                        strFileContent = _
                            Replace(strFileContent, _
                            sheetNames(intIndex), Replace(sheetNames(intIndex), " ", "_"))
                    End If
                    ' sheetNames is updated for every sheet, so the names used in the SELECT
                    ' statements below match the renamed copy; a name with no space is left
                    ' unchanged.
                    sheetNames(intIndex) = _
                        Replace(sheetNames(intIndex), " ", "_")
                Next

                ' A leftover copy is deleted first because a Binary-mode write does not shorten an
                ' existing file; the error raised when there is nothing to delete is ignored.
                Try
                    Kill(inputFile)
                Catch exp As Exception
                End Try

                intFreefile = FreeFile()
                FileOpen(intFreefile, inputFile, OpenMode.Binary)
                FilePut(intFreefile, strFileContent)
                FileClose(intFreefile)

            End If

            ' Both arrays are indexed by sheet. astr2Sheets runs from 1 to sheetCount, with column
            ' 1 the table name for SQL, 2 the row count, 3 the column count and 4 the worksheet
            ' name with "$". astr2Types runs from 0 and holds up to 255 column type names per
            ' sheet.
            ReDim astr2Sheets(sheetCount, 4)
            ReDim astr2Types(sheetCount, 254)

            For intIndex = 1 To sheetCount
                ' The table name drops $, ?, # and apostrophes, turns -, space and . into _, and
                ' turns & into "_and_"; for example "Q1-Sales&Costs" becomes "Q1_Sales_and_Costs".
                astr2Sheets(intIndex, 1) = Replace( _
                                          Replace(Replace(Replace(Replace(Replace(Replace(Replace( _
                                          sheetNames(intIndex - 1), "$", ""), "?", ""), "#", ""), _
                                          "'", ""), "-", "_"), " ", "_"), ".", "_"), "&", ExportConstants.ampersand)

                astr2Sheets(intIndex, 4) = sheetNames(intIndex - 1) & "$"
            Next

        Catch ex As Exception

            ' With throwExceptions set, any failure in this first step leaves as
            ' ExportToPDFException with the same message; otherwise the message is shown and the
            ' method returns False.
            If throwExceptions = True Then Throw New ExportToPDFException(ex.Message)
            MessageBox.Show(ex.Message, ExportConstants.errCreateTable, MessageBoxButtons.OK, MessageBoxIcon.Error)
            OleDBCreateTable = False
            Exit Function
        End Try

        Try
            ' mdbdbb and mdb both name SourceTable.xls, so an existing output workbook is removed
            ' before the template is copied. A failed delete is ignored, and CopyTo below is
            ' called with overwrite set.
            If New FileInfo(currentDirectory & ExportConstants.mdbdbb).Exists Then
                Try
                    Kill(currentDirectory & ExportConstants.mdb)
                Catch exp0 As Exception
                End Try
            End If

            ' The ExportToPDFException thrown here when the template is missing is caught by the
            ' Catch below and thrown again as a new ExportToPDFException with the same message.
            Dim fiTemplate As New FileInfo(appDirectory & ExportConstants.Zet)
            If fiTemplate.Exists = False Then
                If throwExceptions = True Then
                    Throw New ExportToPDFException(ExportConstants.nomdb)
                Else
                    MessageBox.Show(ExportConstants.nomdbMessage, ExportConstants.errB, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    OleDBCreateTable = False
                    Exit Function
                End If
            End If
            ' Each run starts from a fresh copy of the template, so no table from an earlier run
            ' is in SourceTable.xls when the CREATE TABLE statements run.
            fiTemplate.CopyTo((currentDirectory & ExportConstants.mdbdb), True)
        Catch exp As Exception
            If throwExceptions = True Then
                Throw New ExportToPDFException(exp.Message)
            Else
                MessageBox.Show(exp.Message, ExportConstants.errCopyDBF, MessageBoxButtons.OK, MessageBoxIcon.Error)
                OleDBCreateTable = False
                Exit Function
            End If
        End Try

        ' HDR=NO makes the first worksheet row a data row, so the row counts include any header
        ' row, and header names are later taken from the values of row 1.
        strInputConnection = ExportConstants.conString1 & inputFile & ExportConstants.conString2
        adp = New OleDbDataAdapter
        cnInput = New OleDbConnection(strInputConnection)

        cnInput.Open()
        dtTables = cnInput.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
         New Object() {Nothing, Nothing, Nothing, ExportConstants.tct})
        Try
            ' The first pass counts rows and reads column types, so the arrays of the second pass
            ' can be sized before any row is read.
            For intIndex2 = 0 To sheetCount - 1
                strTableName = astr2Sheets(intIndex2 + 1, 4)
                cmdExport = New OleDbCommand(ExportConstants.conTable1 & strTableName & "]", cnInput)
                cmdExport.CommandType = CommandType.Text
                ' The mapping renames the adapter's default "Table" to the worksheet name, so the
                ' filled table can be fetched by that name two lines below.
                adp.TableMappings.Add(ExportConstants.Table1, strTableName)
                adp.SelectCommand = cmdExport
                ds = New DataSet(strTableName)
                adp.Fill(ds)
                ' A count of 0 skips the row reads and inserts, but the sheet's table is still
                ' created, with fields F1, F2 and so on.
                astr2Sheets(intIndex2 + 1, 2) = ds.Tables(strTableName).Rows.Count
                cmdExport.Cancel()

                ' TOP 1 is enough here, because only the reader's schema table is used, with one
                ' schema row per column.
                cmdExport = New OleDbCommand(ExportConstants.conTable3 & strTableName & "]", cnInput)
                drExport = cmdExport.ExecuteReader
                dtSchema = drExport.GetSchemaTable
                ' At most 254 columns are kept per sheet; for example, a sheet of 300 columns is
                ' created with its first 254.
                astr2Sheets(intIndex2 + 1, 3) = IIf(dtSchema.Rows.Count > 254, 254, dtSchema.Rows.Count)
                intIndex = 0
                ' DataType holds values such as "System.Double", and Mid from character 8 drops
                ' "System." to leave "Double", the form the ExportConstants type names use. The
                ' loop stops after 255 columns, the width of astr2Types.
                For Each rowData In dtSchema.Rows
                    For Each colSchema In dtSchema.Columns
                        If colSchema.ColumnName = ExportConstants.DN Then
                            astr2Types(intIndex2, intIndex) = _
                                      Mid(rowData.Item(colSchema).ToString, 8)
                        End If
                    Next
                    intIndex = intIndex + 1
                    If intIndex > 254 Then Exit For
                Next

                adp.Dispose()
                cmdExport.Cancel()
                drExport.Close()
            Next
            cnInput.Close()
        Catch ex As Exception
            If throwExceptions = True Then Throw New ExportToPDFException(ex.Message)
            ' A message that contains "TOO MANY FIELDS" is shown in upper case with the note about
            ' 255 columns, and any other failure is shown as it is. Both close the reader and the
            ' connection and return False.
            If InStr(UCase(ex.Message), ExportConstants.err, CompareMethod.Binary) > 0 Then
                MessageBox.Show(UCase(ex.Message) & ExportConstants.supported500, ExportConstants.errNoTable, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show(ex.Message, ExportConstants.errField, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            adp.Dispose()
            cmdExport.Cancel()
            If drExport IsNot Nothing Then drExport.Close()
            cnInput.Close()
            OleDBCreateTable = False
            Exit Function
        End Try

        ' The output connection opens the copied template in currentDirectory, and the input is
        ' opened again for the reads of single rows.
        strNewConnection = ExportConstants.den & currentDirectory & ExportConstants.denEnd
        cnNew = New OleDbConnection(strNewConnection)
        cnInput = New OleDbConnection(strInputConnection)

        Try
            cnInput.Open()
            cnNew.Open()
            For intIndex = 1 To sheetCount
                ' The row arrays run from 0 to the row count, so row r is kept at index r. The
                ' column arrays are indexed from 0, so index c holds column c + 1.
                ReDim astrRowValues(astr2Sheets(intIndex, 2))
                ReDim astrLength(astr2Sheets(intIndex, 3))
                ReDim astrFieldNames(astr2Sheets(intIndex, 3))
                ReDim ablnRowHasValue(astr2Sheets(intIndex, 2))

                ' A sheet with no rows has no header row to name its fields either.
                If allowExcelHeaders = False Or astr2Sheets(intIndex, 2) = 0 Then
                    For index = 0 To astr2Sheets(intIndex, 3) - 1
                        astrFieldNames(index) = "F" & index + 1
                    Next
                End If

                If Not astr2Sheets(intIndex, 2) = 0 Then

                    For intIndex2 = 1 To astr2Sheets(intIndex, 2)
                        strTableName = astr2Sheets(intIndex, 4)
                        Try
                            ' The range from column A to ColumnLetter(256) on row r selects only
                            ' that row, and with HDR=NO it comes back as data that one Read
                            ' reaches. A failed query closes both connections, then throws if
                            ' throwExceptions is set or returns False.
                            cmdExport = New OleDbCommand(ExportConstants.selectA & strTableName & "A" & intIndex2 & ":" & ColumnLetter(256) & intIndex2 & "]", cnInput)
                            drExport = cmdExport.ExecuteReader
                            astrRowValues(intIndex2) = ""
                            ablnRowHasValue(intIndex2) = False
                            drExport.Read()
                        Catch ex As Exception
                            cnInput.Close()
                            cnNew.Close()
                            If throwExceptions = True Then Throw New ExportToPDFException(ex.Message)
                            OleDBCreateTable = False
                            Exit Function
                        End Try
                        For intIndex3 = 0 To astr2Sheets(intIndex, 3) - 1
                            Try
                                ' The range may return fewer fields than the first pass counted,
                                ' so missing cells and null cells both read as an empty string.
                                If drExport.FieldCount < intIndex3 + 1 Then
                                    strValue = ""
                                ElseIf drExport.IsDBNull(intIndex3) = True Then
                                    strValue = ""
                                Else
                                    ' GetDataTypeName gives OLE DB names such as
                                    ' "DBTYPE_WVARCHAR". Mid from character 8 drops "DBTYPE_", and
                                    ' GetTypeCategory's result picks the branch below. Any error
                                    ' while reading the value leaves it empty.
                                    intType = GetTypeCategory(Mid(drExport.GetDataTypeName(intIndex3), 8))
                                    If intType < 2 Then
                                        ' Typographic apostrophes (146, 180) become ', the
                                        ' character 150 becomes -, and then every ' becomes a
                                        ' backquote.
                                        strValue = Replace(Replace(Replace(drExport.GetValue(intIndex3), Chr(146), "'"), Chr(180), "'"), Chr(150), "-")
                                        strValue = Replace(strValue, "'", ExportConstants.apostropheReplacement)
                                        ' Each double quote is doubled because the value is later
                                        ' enclosed in double quotes inside the INSERT statement;
                                        ' for example a"b becomes a""b.
                                        strValue = Replace(strValue, """", ExportConstants.quoteReplacement)
                                    ElseIf intType = 2 Then
                                        strValue = drExport.GetDateTime(intIndex3).ToString
                                        ' When "00:00:00" appears after the first character, that
                                        ' time is removed and the rest is trimmed, so a date with
                                        ' no time of day keeps only its date part.
                                        If InStr(strValue, ExportConstants.empty_, CompareMethod.Binary) > 1 Then
                                            strValue = Trim(Replace(strValue, ExportConstants.rect, ""))
                                        End If
                                    ElseIf intType = 3 Then
                                        strValue = drExport.GetDouble(intIndex3).ToString

                                    ElseIf intType = 4 Then
                                        strValue = ""
                                    ElseIf intType = 5 Then
                                        strValue = drExport.GetBoolean(intIndex3).ToString
                                    ElseIf intType = 6 Then
                                        strValue = drExport.GetByte(intIndex3).ToString
                                    ElseIf intType = 7 Then
                                        strValue = drExport.GetGuid(intIndex3).ToString
                                    ElseIf intType = 8 Then
                                        strValue = drExport.GetTimeSpan(intIndex3).ToString
                                    ElseIf intType = 9 Then
                                        strValue = drExport.GetDecimal(intIndex3).ToString
                                    End If
                                End If
                            Catch ex1 As Exception
                                strValue = ""
                            End Try
                            ' When headers are allowed, row 1 supplies the field names and is not
                            ' kept as data, so astrRowValues(1) stays empty and ablnRowHasValue(1)
                            ' stays False.
                            If intIndex2 = 1 And allowExcelHeaders = True Then

                                If strValue = "" Then
                                    astrFieldNames(intIndex3) = "F" & intIndex3 + 1
                                Else
                                    astrFieldNames(intIndex3) = ToValidName(strValue.ToString)
                                    ' A name already used by another column gets "_F" and its own
                                    ' column number; for example, the headers Total, Qty, Total
                                    ' give Total, Qty, Total_F3. Only names of earlier columns can
                                    ' clash, because later columns are still unset.
                                    For intCount = 0 To astr2Sheets(intIndex, 3) - 1
                                        If (Not intCount = intIndex3) And astrFieldNames(intCount) = astrFieldNames(intIndex3) Then
                                            astrFieldNames(intIndex3) = astrFieldNames(intIndex3) & "_F" & intIndex3 + 1
                                            Exit For
                                        End If
                                    Next
                                End If
                            Else
                                ' Only a non-empty value can change a column's type, and a column
                                ' with no schema type counts as String.
                                If strValue <> "" Then
                                    Try
                                        If astr2Types(intIndex - 1, intIndex3) = "" Then
                                            astr2Types(intIndex - 1, intIndex3) = ExportConstants.text
                                        End If
                                        ' Each value is tested against the type from the first
                                        ' pass: numeric types with CLng, date and time types with
                                        ' CDate, Boolean with CBool. strText only receives the
                                        ' result, because the test is whether the conversion
                                        ' throws.
                                        If astr2Types(intIndex - 1, intIndex3) = ExportConstants.lng Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.int Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.incr _
                                        Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.dtc Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.suspenseseq Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.orig_plan_key Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.susp_sub Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.orderno1 Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.qlit Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.longType Then
                                            strText = CLng(strValue)
                                        ElseIf astr2Types(intIndex - 1, intIndex3) = ExportConstants.dte Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.datetime Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.datet Then
                                            strText = CDate(strValue)
                                        ElseIf astr2Types(intIndex - 1, intIndex3) = ExportConstants.bool Then
                                            strText = CBool(strValue)
                                        Else
                                            strText = strValue.ToString
                                        End If
                                    Catch exp As Exception
                                        ' One value that fails makes the whole column Memo; for
                                        ' example, if a Double column yields the text "n/a", CLng
                                        ' fails and the column is created as MEMO.
                                        astr2Types(intIndex - 1, intIndex3) = ExportConstants.memo
                                    End Try
                                End If
                                ' astrLength keeps, as text, the length of the column's longest
                                ' value after escaping. It sets the width of TEXT columns and
                                ' turns a column longer than 255 characters into MEMO.
                                If Len(strValue) > CInt(astrLength(intIndex3)) Then
                                    astrLength(intIndex3) = CStr(Len(strValue))
                                End If
                                ' Each value becomes a quoted literal followed by ", ", and an
                                ' empty value becomes NULL instead; any other value marks the row
                                ' as having data. For example, the row a, empty, b is kept as
                                ' <#r#>"a", <#r#>NULL, <#r#>"b", .
                                strValue = """" & strValue & ExportConstants.d
                                If strValue = ExportConstants.nullerror Then
                                    strValue = ExportConstants.nullerror1
                                Else
                                    ablnRowHasValue(intIndex2) = True
                                End If
                                astrRowValues(intIndex2) = astrRowValues(intIndex2) & ExportConstants.cr & strValue
                            End If
                        Next
                        cmdExport.Cancel()
                        drExport.Close()
                    Next
                End If

                strSql = ExportConstants.createA1 & astr2Sheets(intIndex, 1) & " ("
                For intIndex3 = 0 To astr2Sheets(intIndex, 3) - 1
                    strField = astrFieldNames(intIndex3)
                    ' A length of 0 is raised to 1, so a String column with no values still gets
                    ' TEXT(1).
                    astrLength(intIndex3) = IIf(CInt(astrLength(intIndex3)) = 0, "1", astrLength(intIndex3))

                    ' Object, Guid, TimeSpan, Byte[], Char[], Int16, Int32, Int64, UInt32 and
                    ' UInt64 become TEXT(255); String and Char become TEXT sized to the longest
                    ' value; Memo becomes MEMO. Any other name, such as Double or DateTime, is
                    ' used as the Jet type as it stands. For example, a String column whose
                    ' longest value is 12 characters becomes "Name TEXT(12)".
                    If astr2Types(intIndex - 1, intIndex3) = ExportConstants.text1 Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textstring Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.title Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.note_txt Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.object_name Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.tagline Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.taboolean Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.robot Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.chk Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.heading Then
                        strRecType = ExportConstants.accessTextT
                    ElseIf astr2Types(intIndex - 1, intIndex3) = ExportConstants.Numeric Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.count Then
                        strRecType = ExportConstants.accessNumericT & Trim(astrLength(intIndex3)) & ")"
                    ElseIf astr2Types(intIndex - 1, intIndex3) = ExportConstants.memo1 Then
                        strRecType = ExportConstants.accessMemoT
                    Else
                        strRecType = astr2Types(intIndex - 1, intIndex3)
                    End If
                    If CInt(astrLength(intIndex3)) > 255 Then strRecType = ExportConstants.g

                    strSql = strSql & strField & " " & strRecType & ", "
                Next

                strSql = Mid(strSql, 1, Len(strSql) - 2) & ")"

                ' If Jet rejects the statement with an OleDbException, it is tried once more with
                ' "_F" after each field name shorter than 57 characters, and with MEMO for the
                ' types that were TEXT(255). A failed retry, or any other exception on the first
                ' try, closes both connections and returns False.
                Try
                    cmdSql = New OleDbCommand(strSql, cnNew)
                    cmdSql.ExecuteNonQuery()
                    cmdSql.Cancel()
                Catch exp4 As OleDbException
                    Try
                        ' This flag is set before the retry runs, so it is True even if the retry
                        ' fails.
                        fieldNamesSuffixed = True

                        strSql = ExportConstants.createA2 & astr2Sheets(intIndex, 1) & " ("

                        For intIndex3 = 0 To astr2Sheets(intIndex, 3) - 1
                            strField = astrFieldNames(intIndex3) + IIf(astrFieldNames(intIndex3).ToString.Length < 57, _
                                                                 ExportConstants.underscoreF, "")

                            astrLength(intIndex3) = _
                                IIf(CInt(astrLength(intIndex3)) = 0, "1", astrLength(intIndex3))

                            If astr2Types(intIndex - 1, intIndex3) = ExportConstants.textstringline Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textstringlinePG Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textstringlineNO Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textstringlineFL Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textMprint Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textMprintNO Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textMprintPG Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textMprintFL Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textstringp Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.textstringpNO Then
                                strRecType = ExportConstants.accessmemoLine
                            ElseIf astr2Types(intIndex - 1, intIndex3) = ExportConstants.NumericAlt Or astr2Types(intIndex - 1, intIndex3) = ExportConstants.prevc Then
                                strRecType = ExportConstants.numeric_ & Trim(astrLength(intIndex3)) & ")"
                            ElseIf astr2Types(intIndex - 1, intIndex3) = ExportConstants.memo2 Then
                                strRecType = ExportConstants.accessMemoT2
                            Else
                                strRecType = astr2Types(intIndex - 1, intIndex3)
                            End If

                            If CInt(astrLength(intIndex3)) > 255 Then strRecType = ExportConstants.j

                            strSql = strSql & strField & " " & strRecType & ", "
                        Next

                        strSql = Mid(strSql, 1, Len(strSql) - 2) & ")"

                        cmdSql = New OleDbCommand(strSql, cnNew)
                        cmdSql.ExecuteNonQuery()
                        cmdSql.Cancel()
                    Catch exp5 As Exception
                        cnInput.Close()
                        cnNew.Close()
                        OleDBCreateTable = False
                        Exit Function
                    End Try
                Catch exp6 As Exception
                    cnInput.Close()
                    cnNew.Close()
                    OleDBCreateTable = False
                    Exit Function
                End Try
                ' Empty rows at the end are not inserted. When the last row is empty, the row
                ' count is cut back to the last row that holds a value; if no row holds one, the
                ' count is left unchanged.
                If Not astr2Sheets(intIndex, 2) = 0 Then
                    If ablnRowHasValue(astr2Sheets(intIndex, 2)) = False Then
                        For intIndex3 = astr2Sheets(intIndex, 2) To 1 Step -1
                            If ablnRowHasValue(intIndex3) = True Then
                                astr2Sheets(intIndex, 2) = intIndex3
                                Exit For
                            End If
                        Next
                    End If
                    ' Row 1 is skipped when it supplied the field names.
                    For intIndex3 = IIf(allowExcelHeaders = True, 2, 1) To astr2Sheets(intIndex, 2)
                        strSql = ExportConstants.insert & astr2Sheets(intIndex, 1) & ExportConstants.values

                        For intIndex4 = 1 To astr2Sheets(intIndex, 3)
                            ' Each turn takes the text between the first marker and the next one,
                            ' then keeps the rest from that next marker on. A row always begins
                            ' with a marker, so the search can start at position 5, the first
                            ' marker's last character. The loop ends at the column count or when
                            ' no marker is left.
                            index = InStr(astrRowValues(intIndex3), ExportConstants.insert1, CompareMethod.Binary)

                            If index = 0 Then Exit For

                            intIndex2 = InStr(5, astrRowValues(intIndex3), ExportConstants.insert2, CompareMethod.Binary)

                            If intIndex2 = 0 Then intIndex2 = Len(astrRowValues(intIndex3)) + 1
                            ' For <#r#>"a", <#r#>NULL, the first turn finds markers at 1 and 11
                            ' and takes Mid from 6 with length 5, which is "a", , leaving
                            ' <#r#>NULL, .
                            strValue = Mid(astrRowValues(intIndex3), index + 5, intIndex2 - index - 5)
                            astrRowValues(intIndex3) = Mid(astrRowValues(intIndex3), intIndex2)

                            strSql = strSql & strValue
                        Next
                        ' Cutting off the last ", " and adding ")" gives, for example, INSERT INTO
                        ' Sheet1 VALUES ("a", NULL).
                        strSql = Mid(strSql, 1, Len(strSql) - 2) & ")"
                        ' A failed insert closes both connections and returns False.
                        Try
                            cmdSql = New OleDbCommand(strSql, cnNew)
                            cmdSql.ExecuteNonQuery()
                            cmdSql.Cancel()
                        Catch exp3 As Exception
                            cnInput.Close()
                            cnNew.Close()
                            OleDBCreateTable = False
                            Exit Function
                        End Try
                    Next intIndex3
                End If
            Next intIndex
            cnInput.Close()
            cnNew.Close()
        Catch exp5 As Exception
            ' Any other failure of the second pass closes both connections, then throws if
            ' throwExceptions is set or returns False.
            cnInput.Close()
            cnNew.Close()
            If throwExceptions = True Then Throw New ExportToPDFException(exp5.Message)
            OleDBCreateTable = False
            Exit Function
        End Try

        ' True is reached only after every sheet's table was created and its rows were inserted.
        OleDBCreateTable = True
    End Function

End Class
End Namespace
