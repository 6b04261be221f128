Imports System.Data.OleDb
Imports System.IO
Namespace DrareRen.ExportToPDF
Partial Public Class Export

    Private Function OleDBCreateTable() As Boolean
        Dim strValue As String
        Dim cmdExport As OleDbCommand
        Dim drExport As OleDbDataReader
        ExportState.Current.Mode = ExportDefaults.Mode

        Dim strText As String
        Dim abool() As Boolean
        Dim astrLength(0) As String
        Dim aint2Types(0, 0) As String
        Dim adobField(0) As String

        Dim adoHeaders(0) As String
        astrLength = New String(0) {}
        adobField = New String(0) {}
        Dim aint2Items(0, 0) As String
        aint2Types = New String(0, 0) {}

        Dim index As Integer
        Dim objDB As OleDbCommand
        Dim cnMDB, cnNew As OleDbConnection
        Dim strCatch As String
        Dim adp As OleDbDataAdapter
        Dim intIndex4 As Integer
        Dim strField, strRecType As String
        Dim intIndex As Integer
        Dim intIndex2 As Integer
        Dim intIndex3 As Integer
        Dim intCount As Integer
        Dim fldMe As DataColumn
        Dim rowData As DataRow
        Dim ds As Object
        Dim dtYahoo, dtCompany As DataTable
        Dim strSW, StRingNM As String
        Dim intTotals As Integer
        Dim strTableName As String
        Dim intType As Integer

        Dim inputFile As String = inputFileName

        ReDim abool(0)

        Dim blnSpace As Boolean
        Try
            blnSpace = False
            headerCount = ReadFieldNames()
            For intIndex = 0 To headerCount - 1
                If blnSpace = False Then
                    blnSpace = InStr(fieldNames(intIndex), " ", CompareMethod.Binary) > 0
                End If
            Next

            If blnSpace = True Then
                inputFile = currentDirectory & ExportConstants.renamedInput
                Dim strFileContent As String
                strFileContent = New String(" "c, CInt(FileLen(inputFileName)))
                Dim intFreefile As Integer
                intFreefile = FreeFile()
                FileOpen(intFreefile, inputFileName, OpenMode.Binary)
                FileGet(intFreefile, strFileContent)
                FileClose(intFreefile)
                For intIndex = 0 To headerCount - 1
                    If InStr(fieldNames(intIndex), " ") > 0 Then
                        strFileContent = _
                            Replace(strFileContent, _
                            fieldNames(intIndex), Replace(fieldNames(intIndex), " ", "_"))
                    End If
                    fieldNames(intIndex) = _
                        Replace(fieldNames(intIndex), " ", "_")
                Next

                Try
                    Kill(inputFile)
                Catch exp As Exception
                End Try

                intFreefile = FreeFile()
                FileOpen(intFreefile, inputFile, OpenMode.Binary)
                FilePut(intFreefile, strFileContent)
                FileClose(intFreefile)

            End If

            intTotals = headerCount

            ReDim aint2Items(intTotals, 4)
            ReDim aint2Types(intTotals, 254)

            For intIndex = 1 To headerCount
                aint2Items(intIndex, 1) = Replace( _
                                          Replace(Replace(Replace(Replace(Replace(Replace(Replace( _
                                          fieldNames(intIndex - 1), "$", ""), "?", ""), "#", ""), _
                                          "'", ""), "-", "_"), " ", "_"), ".", "_"), "&", ExportConstants.ampersand)

                aint2Items(intIndex, 4) = fieldNames(intIndex - 1) & "$"
            Next

        Catch ex As Exception

            If throwExceptions = True Then Throw New ExportToPDFException(ex.Message)
            MessageBox.Show(ex.Message, ExportConstants.errCreateTable, MessageBoxButtons.OK, MessageBoxIcon.Error)
            OleDBCreateTable = False
            Exit Function
        End Try

        Try
            If New FileInfo(currentDirectory & ExportConstants.mdbdbb).Exists Then
                Try
                    Kill(currentDirectory & ExportConstants.mdb)
                Catch exp0 As Exception
                End Try
            End If

            Dim dbB As New FileInfo(appDirectory & ExportConstants.Zet)
            If dbB.Exists = False Then
                If throwExceptions = True Then
                    Throw New ExportToPDFException(ExportConstants.nomdb)
                Else
                    MessageBox.Show(ExportConstants.nomdbMessage, ExportConstants.errB, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    OleDBCreateTable = False
                    Exit Function
                End If
            End If
            dbB.CopyTo((currentDirectory & ExportConstants.mdbdb), True)
        Catch exp As Exception
            If throwExceptions = True Then
                Throw New ExportToPDFException(exp.Message)
            Else
                MessageBox.Show(exp.Message, ExportConstants.errCopyDBF, MessageBoxButtons.OK, MessageBoxIcon.Error)
                OleDBCreateTable = False
                Exit Function
            End If
        End Try

        StRingNM = ExportConstants.conString1 & inputFile & ExportConstants.conString2
        adp = New OleDbDataAdapter
        cnMDB = New OleDbConnection(StRingNM)

        cnMDB.Open()
        dtYahoo = cnMDB.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
         New Object() {Nothing, Nothing, Nothing, ExportConstants.tct})
        Try
            For intIndex2 = 0 To intTotals - 1
                strTableName = aint2Items(intIndex2 + 1, 4)
                cmdExport = New OleDbCommand(ExportConstants.conTable1 & strTableName & "]", cnMDB)
                cmdExport.CommandType = CommandType.Text
                adp.TableMappings.Add(ExportConstants.Table1, strTableName)
                adp.SelectCommand = cmdExport
                ds = New DataSet(strTableName)
                adp.Fill(ds)
                aint2Items(intIndex2 + 1, 2) = ds.Tables(strTableName).Rows.Count
                cmdExport.Cancel()

                cmdExport = New OleDbCommand(ExportConstants.conTable3 & strTableName & "]", cnMDB)
                drExport = cmdExport.ExecuteReader
                dtCompany = drExport.GetSchemaTable
                aint2Items(intIndex2 + 1, 3) = IIf(dtCompany.Rows.Count > 254, 254, dtCompany.Rows.Count)
                intIndex = 0
                For Each rowData In dtCompany.Rows
                    For Each fldMe In dtCompany.Columns
                        If fldMe.ColumnName = ExportConstants.DN Then
                            aint2Types(intIndex2, intIndex) = _
                                      Mid(rowData.Item(fldMe).ToString, 8)
                        End If
                    Next
                    intIndex = intIndex + 1
                    If intIndex > 254 Then Exit For
                Next

                adp.Dispose()
                cmdExport.Cancel()
                drExport.Close()
            Next
            cnMDB.Close()
        Catch ex As Exception
            If throwExceptions = True Then Throw New ExportToPDFException(ex.Message)
            If InStr(UCase(ex.Message), ExportConstants.err, CompareMethod.Binary) > 0 Then
                MessageBox.Show(UCase(ex.Message) & ExportConstants.supported500, ExportConstants.errNoTable, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show(ex.Message, ExportConstants.errField, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            adp.Dispose()
            cmdExport.Cancel()
            If drExport IsNot Nothing Then drExport.Close()
            cnMDB.Close()
            OleDBCreateTable = False
            Exit Function
        End Try

        strCatch = ExportConstants.den & currentDirectory & ExportConstants.denEnd
        cnNew = New OleDbConnection(strCatch)
        cnMDB = New OleDbConnection(StRingNM)

        Try
            cnMDB.Open()
            cnNew.Open()
            For intIndex = 1 To intTotals
                ReDim adoHeaders(aint2Items(intIndex, 2))
                ReDim astrLength(aint2Items(intIndex, 3))
                ReDim adobField(aint2Items(intIndex, 3))
                ReDim abool(aint2Items(intIndex, 2))

                ' A sheet with no rows has no header row to name its fields either.
                If allowExcelHeaders = False Or aint2Items(intIndex, 2) = 0 Then
                    For index = 0 To aint2Items(intIndex, 3) - 1
                        adobField(index) = "F" & index + 1
                    Next
                End If

                If Not aint2Items(intIndex, 2) = 0 Then

                    For intIndex2 = 1 To aint2Items(intIndex, 2)
                        strTableName = aint2Items(intIndex, 4)
                        Try
                            cmdExport = New OleDbCommand(ExportConstants.selectA & strTableName & "A" & intIndex2 & ":" & ColumnLetter(256) & intIndex2 & "]", cnMDB)
                            drExport = cmdExport.ExecuteReader
                            adoHeaders(intIndex2) = ""
                            abool(intIndex2) = False
                            drExport.Read()
                        Catch ex As Exception
                            cnMDB.Close()
                            cnNew.Close()
                            If throwExceptions = True Then Throw New ExportToPDFException(ex.Message)
                            OleDBCreateTable = False
                            Exit Function
                        End Try
                        For intIndex3 = 0 To aint2Items(intIndex, 3) - 1
                            Try
                                If drExport.FieldCount < intIndex3 + 1 Then
                                    strValue = ""
                                ElseIf drExport.IsDBNull(intIndex3) = True Then
                                    strValue = ""
                                Else
                                    intType = GetTypeCategory(Mid(drExport.GetDataTypeName(intIndex3), 8))
                                    If intType < 2 Then
                                        strValue = Replace(Replace(Replace(drExport.GetValue(intIndex3), Chr(146), "'"), Chr(180), "'"), Chr(150), "-")
                                        strValue = Replace(strValue, "'", ExportConstants.apostropheReplacement)
                                        strValue = Replace(strValue, """", ExportConstants.quoteReplacement)
                                    ElseIf intType = 2 Then
                                        strValue = drExport.GetDateTime(intIndex3).ToString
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
                            If intIndex2 = 1 And allowExcelHeaders = True Then

                                If strValue = "" Then
                                    adobField(intIndex3) = "F" & intIndex3 + 1
                                Else
                                    adobField(intIndex3) = ToValidName(strValue.ToString)
                                    For intCount = 0 To aint2Items(intIndex, 3) - 1
                                        If (Not intCount = intIndex3) And adobField(intCount) = adobField(intIndex3) Then
                                            adobField(intIndex3) = adobField(intIndex3) & "_F" & intIndex3 + 1
                                            Exit For
                                        End If
                                    Next
                                End If
                            Else
                                If strValue <> "" Then
                                    Try
                                        If aint2Types(intIndex - 1, intIndex3) = "" Then
                                            aint2Types(intIndex - 1, intIndex3) = ExportConstants.text
                                        End If
                                        If aint2Types(intIndex - 1, intIndex3) = ExportConstants.lng Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.int Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.incr _
                                        Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.dtc Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.suspenseseq Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.orig_plan_key Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.susp_sub Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.orderno1 Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.qlit Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.longType Then
                                            strText = CLng(strValue)
                                        ElseIf aint2Types(intIndex - 1, intIndex3) = ExportConstants.dte Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.datetime Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.datet Then
                                            strText = CDate(strValue)
                                        ElseIf aint2Types(intIndex - 1, intIndex3) = ExportConstants.bool Then
                                            strText = CBool(strValue)
                                        Else
                                            strText = strValue.ToString
                                        End If
                                    Catch exp As Exception
                                        aint2Types(intIndex - 1, intIndex3) = ExportConstants.memo
                                    End Try
                                End If
                                If Len(strValue) > CInt(astrLength(intIndex3)) Then
                                    astrLength(intIndex3) = CStr(Len(strValue))
                                End If
                                strValue = """" & strValue & ExportConstants.d
                                If strValue = ExportConstants.nullerror Then
                                    strValue = ExportConstants.nullerror1
                                Else
                                    abool(intIndex2) = True
                                End If
                                adoHeaders(intIndex2) = adoHeaders(intIndex2) & ExportConstants.cr & strValue
                            End If
                        Next
                        cmdExport.Cancel()
                        drExport.Close()
                    Next
                End If

                strSW = ExportConstants.createA1 & aint2Items(intIndex, 1) & " ("
                For intIndex3 = 0 To aint2Items(intIndex, 3) - 1
                    strField = adobField(intIndex3)
                    astrLength(intIndex3) = IIf(CInt(astrLength(intIndex3)) = 0, "1", astrLength(intIndex3))

                    If aint2Types(intIndex - 1, intIndex3) = ExportConstants.text1 Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textstring Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.title Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.note_txt Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.object_name Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.tagline Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.taboolean Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.robot Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.chk Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.heading Then
                        strRecType = ExportConstants.accessTextT
                    ElseIf aint2Types(intIndex - 1, intIndex3) = ExportConstants.Numeric Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.count Then
                        strRecType = ExportConstants.accessNumericT & Trim(astrLength(intIndex3)) & ")"
                    ElseIf aint2Types(intIndex - 1, intIndex3) = ExportConstants.memo1 Then
                        strRecType = ExportConstants.accessMemoT
                    Else
                        strRecType = aint2Types(intIndex - 1, intIndex3)
                    End If
                    If CInt(astrLength(intIndex3)) > 255 Then strRecType = ExportConstants.g

                    strSW = strSW & strField & " " & strRecType & ", "
                Next

                strSW = Mid(strSW, 1, Len(strSW) - 2) & ")"

                Try
                    objDB = New OleDbCommand(strSW, cnNew)
                    objDB.ExecuteNonQuery()
                    objDB.Cancel()
                Catch exp4 As OleDbException
                    Try
                        fieldNamesSuffixed = True

                        strSW = ExportConstants.createA2 & aint2Items(intIndex, 1) & " ("

                        For intIndex3 = 0 To aint2Items(intIndex, 3) - 1
                            strField = adobField(intIndex3) + IIf(adobField(intIndex3).ToString.Length < 57, _
                                                                 ExportConstants.underscoreF, "")

                            astrLength(intIndex3) = _
                                IIf(CInt(astrLength(intIndex3)) = 0, "1", astrLength(intIndex3))

                            If aint2Types(intIndex - 1, intIndex3) = ExportConstants.textstringline Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textstringlinePG Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textstringlineNO Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textstringlineFL Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textMprint Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textMprintNO Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textMprintPG Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textMprintFL Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textstringp Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.textstringpNO Then
                                strRecType = ExportConstants.accessmemoLine
                            ElseIf aint2Types(intIndex - 1, intIndex3) = ExportConstants.NumericAlt Or aint2Types(intIndex - 1, intIndex3) = ExportConstants.prevc Then
                                strRecType = ExportConstants.numeric_ & Trim(astrLength(intIndex3)) & ")"
                            ElseIf aint2Types(intIndex - 1, intIndex3) = ExportConstants.memo2 Then
                                strRecType = ExportConstants.accessMemoT2
                            Else
                                strRecType = aint2Types(intIndex - 1, intIndex3)
                            End If

                            If CInt(astrLength(intIndex3)) > 255 Then strRecType = ExportConstants.j

                            strSW = strSW & strField & " " & strRecType & ", "
                        Next

                        strSW = Mid(strSW, 1, Len(strSW) - 2) & ")"

                        objDB = New OleDbCommand(strSW, cnNew)
                        objDB.ExecuteNonQuery()
                        objDB.Cancel()
                    Catch exp5 As Exception
                        cnMDB.Close()
                        cnNew.Close()
                        OleDBCreateTable = False
                        Exit Function
                    End Try
                Catch exp6 As Exception
                    cnMDB.Close()
                    cnNew.Close()
                    OleDBCreateTable = False
                    Exit Function
                End Try
                If Not aint2Items(intIndex, 2) = 0 Then
                    If abool(aint2Items(intIndex, 2)) = False Then
                        For intIndex3 = aint2Items(intIndex, 2) To 1 Step -1
                            If abool(intIndex3) = True Then
                                aint2Items(intIndex, 2) = intIndex3
                                Exit For
                            End If
                        Next
                    End If
                    For intIndex3 = IIf(allowExcelHeaders = True, 2, 1) To aint2Items(intIndex, 2)
                        strSW = ExportConstants.insert & aint2Items(intIndex, 1) & ExportConstants.values

                        For intIndex4 = 1 To aint2Items(intIndex, 3)
                            index = InStr(adoHeaders(intIndex3), ExportConstants.insert1, CompareMethod.Binary)

                            If index = 0 Then Exit For

                            intIndex2 = InStr(5, adoHeaders(intIndex3), ExportConstants.insert2, CompareMethod.Binary)

                            If intIndex2 = 0 Then intIndex2 = Len(adoHeaders(intIndex3)) + 1
                            strValue = Mid(adoHeaders(intIndex3), index + 5, intIndex2 - index - 5)
                            adoHeaders(intIndex3) = Mid(adoHeaders(intIndex3), intIndex2)

                            strSW = strSW & strValue
                        Next
                        strSW = Mid(strSW, 1, Len(strSW) - 2) & ")"
                        Try
                            objDB = New OleDbCommand(strSW, cnNew)
                            objDB.ExecuteNonQuery()
                            objDB.Cancel()
                        Catch exp3 As Exception
                            cnMDB.Close()
                            cnNew.Close()
                            OleDBCreateTable = False
                            Exit Function
                        End Try
                    Next intIndex3
                End If
            Next intIndex
            cnMDB.Close()
            cnNew.Close()
        Catch exp5 As Exception
            cnMDB.Close()
            cnNew.Close()
            If throwExceptions = True Then Throw New ExportToPDFException(exp5.Message)
            OleDBCreateTable = False
            Exit Function
        End Try

        OleDBCreateTable = True
    End Function

End Class
End Namespace
