' Turns a binary document file into plain-text rows of a database table, and separately maps short
' strings to symbol characters. ConvertRichToTextString reads inputFileName whole and finds the
' body between fixed marker sequences. It normalises line breaks and punctuation, copies a
' template database from appDirectory into currentDirectory, and inserts each paragraph as a row,
' splitting long paragraphs near word boundaries at WordNumberCharsInString characters. Failure is
' reported through the Boolean result, either by throwing ExportToPDFException or by showing a
' MessageBox, depending on throwExceptions. LettersToSymbols shares no state with that path and
' builds its result from the first three characters of its input.
Imports System.IO
Imports System.Drawing
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Namespace DrareRen.ExportToPDF
Partial Public Class Export
    ''' <summary>
    ''' Folder searched for the template database that ConvertRichToTextString copies into
    ''' currentDirectory before filling it.
    ''' </summary>
    Private appDirectory As String

    ''' <summary>
    ''' Convert Rich Text file to text and save it in Access table
    ''' </summary>
    ''' <returns>True if operation is successful, else False</returns>
    ''' <remarks></remarks>
    Private Function ConvertRichToTextString() As Boolean

        ' Three stages run in order (extract text, copy template, fill table), each with its own
        ' Try. Any failure ends the function with False, or raises ExportToPDFException when
        ' throwExceptions is set, so later stages never run on a bad earlier result.
        Dim nFreeFile As Integer = 0
        Dim nFileSize As Long
        Dim nPos As Long
        Dim nEndPos As Long
        Dim sInStrings As String
        Dim sMarker As String
        Dim bUnicode As Boolean
        Dim sTemp As String
        Dim sCommand As String
        Dim wideStr As String
        Dim oFileSourceTable As System.IO.FileInfo
        Dim oFileTemplate As System.IO.FileInfo
        Dim oConn As System.Data.OleDb.OleDbConnection
        Dim sConnString As String

        'Get table's name
        Dim sTableName As String = Utils.strTableName

        sMarker = ""

        Try
            'Get file size
            nFileSize = FileLen(Me.inputFileName)
            ' An empty input has no body to locate, so it is rejected before any buffer is
            ' allocated.
            If nFileSize = 0 Then
                If throwExceptions Then
                    Throw New ExportToPDFException(Me.inputFileName + Utils.strErr13)
                Else
                    MessageBox.Show(Me.inputFileName + Utils.strErr14, Utils.ksWarning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If

            'Create spaces string
            sInStrings = New String(" "c, CInt(FileLen(Me.inputFileName)))

            'Get free file number
            nFreeFile = FreeFile()
            FileOpen(nFreeFile, Me.inputFileName, OpenMode.Binary)
            FileGet(nFreeFile, sInStrings)
            FileClose(nFreeFile)

            bUnicode = False

            ' sMarker is still empty here, so the padding gives exactly 92 NUL characters after
            ' the marker. When the marker is found, the body starts at a fixed offset of 95 from
            ' it.
            nPos = InStr(sInStrings, Utils.strConst1 + Chr(148) + Utils.strConst2 + sMarker.PadLeft(92, Chr(0)))
            If nPos > 0 Then
                ' The body starts 95 characters after the start of the matched start sequence.
                nPos = nPos + 95
                sTemp = Mid(sInStrings, nPos)
                ' InStr gives the 1-based start of the end sequence within sTemp, so subtracting
                ' one makes nEndPos the body length up to just before it.
                nEndPos = InStr(sTemp, Utils.strConst32 + Chr(161) + Utils.strConst33 + Chr(164) + Chr(208) + "/" + Chr(165) + Chr(224) + "=" + Chr(166)) - 1
                ' A result of -1 (end sequence missing) or 0 (end sequence right at the body
                ' start) both mean there is nothing to extract.
                If nEndPos <= 0 Then
                    Return False
                End If
            Else
                sMarker = ""
                ' Thirty NUL characters followed by strConst65 form the first end marker tried for
                ' the non-Unicode layouts below.
                sMarker = sMarker.PadLeft(30, Chr(0)) + Utils.strConst65

                ' Three start patterns are tried in turn, each with its own fixed offset to the
                ' body: +6 after the first, +806 after strConst66, and a fixed absolute position
                ' of 2561 when only strConst70 is present, which also selects the Unicode end
                ' search.
                nPos = InStr(sInStrings, Utils.strConst62 + Chr(217) + Utils.strConst63)
                If nPos = 0 Then
                    nPos = InStr(sInStrings, Utils.strConst66)
                    If nPos = 0 Then
                        nPos = InStr(sInStrings, Utils.strConst70)
                        If nPos > 0 Then
                            nPos = 2561
                            bUnicode = True
                        End If
                    Else
                        nPos = nPos + 806
                    End If

                    If nPos = 0 Then
                        Return False
                    End If
                Else
                    nPos = nPos + 6
                End If


                If bUnicode Then
                    'Find end of document string
                    nEndPos = InStrRev(sInStrings, Utils.strConst67 + Chr(156) + Utils.strConst68) - 4 - nPos

                    If nEndPos > 0 Then
                        ' Searches backwards only in the text before that sequence. Continuing the
                        ' example, the prefix ends at 2435+2561+4 = 5000, and a last strConst69 at
                        ' 4900 gives a length of 4900-2561 = 2339, covering positions 2561 to
                        ' 4899.
                        nEndPos = InStrRev(Mid(sInStrings, 1, nEndPos + nPos + 4), Utils.strConst69) - nPos
                    Else
                        ' When the sequence is absent, InStrRev returns 0 and nEndPos turns
                        ' negative, so the body simply runs to the end of the file.
                        nEndPos = sInStrings.Length - nPos
                    End If

                Else
                    ' End markers are tried in a fixed order: strConst65, 29, 30, 31, then 71. The
                    ' first one found wins. Because the position is relative to nPos, the
                    ' extracted length reaches up to and including the marker's first character,
                    ' which is a NUL from the padding.
                    nEndPos = InStr(Mid(sInStrings, nPos), sMarker)
                    If nEndPos = 0 Then
                        sMarker = ""
                        sMarker = sMarker.PadLeft(30, Chr(0)) + Utils.strConst29
                        nEndPos = InStr(Mid(sInStrings, nPos), sMarker)

                        If nEndPos = 0 Then
                            sMarker = ""
                            sMarker = sMarker.PadLeft(30, Chr(0)) + Utils.strConst30
                            nEndPos = InStr(Mid(sInStrings, nPos), sMarker)

                            If nEndPos = 0 Then
                                sMarker = ""
                                sMarker = sMarker.PadLeft(30, Chr(0)) + Utils.strConst31
                                nEndPos = InStr(Mid(sInStrings, nPos), sMarker)

                                If nEndPos = 0 Then
                                    sMarker = ""
                                    sMarker = sMarker.PadLeft(30, Chr(0)) + Utils.strConst71
                                    nEndPos = InStr(Mid(sInStrings, nPos), sMarker)

                                    If nEndPos = 0 Then
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Carriage returns become line feeds so that every paragraph mark is a single vbLf for
            ' the paragraph loop later on.
            sInStrings = Replace(Replace(Mid(sInStrings, nPos, nEndPos), Utils.strConst3, "", 1, -1), vbCr, vbLf)
            ' A trailing vbLf is guaranteed so the paragraph loop, which only emits text that ends
            ' in vbLf, also emits the last paragraph.
            If Not Right(sInStrings, 1) = vbLf Then
                sInStrings = sInStrings + vbLf
            End If

            ' The replacements run innermost first, so each one sees the output of the one before
            ' it. The order matters where one pattern could create or consume another.
            wideStr = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(sInStrings, "'", Chr(34)), Chr(146), Chr(34)), Chr(160) + vbCr, ""), Utils.strConst4, ""), Utils.strConst5, vbLf), Utils.strConst25, ""), Utils.strConst6, Chr(34)), Utils.strConst7, ""), Utils.strConst8, "")

            ' When the text opens with character code 63 followed by the character whose code
            ' matches strConst34, those two characters are replaced by a "- " bullet.
            If Len(wideStr) > 0 AndAlso CStr(Asc(Mid(wideStr, 1, 1))) = "63" AndAlso CStr(Asc(Mid(wideStr, 2, 1))) = Utils.strConst34 Then
                wideStr = "- " + Mid(wideStr, 3)
            End If

            sInStrings = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(wideStr, vbCr, ""), Chr(150), "-"), Chr(183) + Chr(240), "*"), Chr(133), Utils.strConst26), Chr(160), ""), Utils.strConst27, ""), Chr(151), "-"), Chr(147), Chr(34)), Chr(148), Chr(34))

        Catch ex As Exception
            If throwExceptions Then
                Throw New ExportToPDFException(ex.Message)
            Else
                MessageBox.Show(ex.Message, Utils.strErrCaption7)
            End If
            Return False
        End Try

        Try
            'Delete input Access file
            oFileSourceTable = New FileInfo(Me.currentDirectory + Utils.strConst19)
            If oFileSourceTable.Exists = True Then
                Try
                    Kill(Me.currentDirectory + Utils.strConst20)
                Catch ex As Exception

                End Try
            End If

            oFileTemplate = New FileInfo(Me.appDirectory + Utils.strConst21)
            ' Without the template there is no database to fill, so the function stops before
            ' touching the connection.
            If Not oFileTemplate.Exists Then
                If throwExceptions Then
                    Throw New ExportToPDFException(Utils.strErr15)
                Else
                    MessageBox.Show(Utils.strErr16, Utils.strErrCaption1, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If

            'Create temporary Access file
            oFileTemplate.CopyTo(Me.currentDirectory + Utils.strConst22, True)
        Catch ex As Exception
            If throwExceptions Then
                Throw New ExportToPDFException(ex.Message)
            Else
                MessageBox.Show(ex.Message, Utils.strErrCaption2)
            End If
            Return False
        End Try

        Try
            'Open connection to Access database
            sConnString = Utils.strConst9 + Me.currentDirectory + Utils.strConst10
            oConn = New OleDbConnection(sConnString)
            oConn.Open()

            'When no template table then create the requested table
            sCommand = Utils.strConst11 + sTableName + " (" + sTableName + Utils.strConst13

            Try
                Dim oCmd As OleDbCommand = New OleDbCommand(sCommand, oConn)
                oCmd.ExecuteNonQuery()
                oCmd.Cancel()

            Catch ex As Exception
                oConn.Close()
                If throwExceptions Then
                    Throw New ExportToPDFException(ex.Message)
                Else
                    MessageBox.Show(ex.Message, Utils.strErrCaption3)
                End If
                Return False
            End Try

            Dim nPosParagraph As Long
            Dim nPosString As Long
            Dim nLen As Long
            Dim nLenString As Long
            Dim sInsertString As String
            Dim nPosTag As Long
            Dim nPos1 As Long
            Dim nCount As Long

            ' nPosParagraph is the 1-based start of the current paragraph in the cleaned text.
            nPosParagraph = 1

            Do
                'Get end of paragraph (the paragraph also include paragraph mark)
                nPosString = InStr(Mid(sInStrings, nPosParagraph), vbLf)
                If nPosString = 0 Then
                    Exit Do
                End If
                ' This compares against the byte length of the original file, which adds a second
                ' stop condition alongside the missing vbLf.
                If nPosParagraph + 1 > nFileSize Then
                    Exit Do
                End If

                sInsertString = Replace(Mid(sInStrings, nPosParagraph, nPosString - 1), vbLf, "")
                ' When strConst24 first occurs after strConst23, the text from the strConst23
                ' position through the character at nPos1 is cut out, and any strConst35 left over
                ' is stripped. When strConst24 comes first, the paragraph is left unchanged.
                nPosTag = InStr(sInsertString, Utils.strConst23)
                If nPosTag > 0 Then
                    nPos1 = InStr(sInsertString, Utils.strConst24)
                    If nPos1 > nPosTag Then
                        sInsertString = Replace(Mid(sInsertString, 1, nPosTag - 1) + Mid(sInsertString, nPos1 + 1), Utils.strConst35, "")
                    End If
                End If

                'Get string length
                nLen = Len(sInsertString)

                ' Paragraphs that fit in WordNumberCharsInString characters go in as a single row.
                ' Single quotes are doubled so they stay inside the SQL string literal.
                If nLen <= WordNumberCharsInString Then
                    'Insert string into Access table
                    sCommand = Utils.strConst36 + sTableName + Utils.strConst37 + Replace(sInsertString, "'", "''") + "')"
                    Try
                        Dim oCmd As OleDbCommand = New OleDbCommand(sCommand, oConn)
                        oCmd.ExecuteNonQuery()
                        oCmd.Cancel()

                    Catch ex As Exception
                        oConn.Close()
                        If throwExceptions Then
                            Throw New ExportToPDFException(ex.Message)
                        Else
                            MessageBox.Show(ex.Message, Utils.strErrCaption4)
                        End If
                        Return False
                    End Try
                Else
                    'Spliting
                    nCount = 1
                    nLenString = WordNumberCharsInString
                    Do
                        If nCount > nLen Then
                            Exit Do
                        End If
                        nLenString = WordNumberCharsInString
                        If Not (Right(Mid(sInsertString, nCount, nLenString), 1) = " " Or Mid(sInsertString, nCount + nLenString, 1) = " ") Then
                            'The part doesn't end at a word boundary
                            nLenString = InStrRev(Mid(sInsertString, nCount, nLenString), " ")
                            ' A break point earlier than half the limit would leave very short
                            ' rows, so the chunk is cut at the full limit instead. CInt rounds
                            ' halves to even, so a limit of 5 gives a threshold of 2.
                            If nLenString = 0 Or nLenString < CInt(WordNumberCharsInString / 2) Then
                                nLenString = WordNumberCharsInString
                            End If
                        End If

                        'Insert string part into Access table
                        sCommand = Utils.strConst38 + sTableName + Utils.strConst39 + Replace(Mid(sInsertString, nCount, nLenString), "'", "''") + "')"
                        Try
                            Dim oCmd As OleDbCommand = New OleDbCommand(sCommand, oConn)
                            oCmd.ExecuteNonQuery()
                            oCmd.Cancel()

                        Catch ex As Exception
                            oConn.Close()
                            If throwExceptions Then
                                Throw New ExportToPDFException(ex.Message)
                            Else
                                MessageBox.Show(ex.Message, Utils.strErrCaption5)
                            End If
                            Return False
                        End Try

                        ' nCount advances by the length actually used, so the chunks together
                        ' cover the paragraph with no gaps or overlaps.
                        nCount = nCount + nLenString
                    Loop
                End If

                ' Adding nPosString moves past the vbLf to the first character of the next
                ' paragraph.
                nPosParagraph = nPosParagraph + nPosString
            Loop

            oConn.Close()
        Catch ex As Exception
            If throwExceptions Then
                Throw New ExportToPDFException(ex.Message)
            Else
                MessageBox.Show(ex.Message, Utils.strErrCaption6)
            End If
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Convert letters to symbols
    ''' </summary>
    ''' <param name="sString">Text string</param>
    ''' <returns>Text string</returns>
    ''' <remarks></remarks>
    Private Function LettersToSymbols(ByVal sString As String, Optional ByVal Nominal As Boolean = False) As String
        ' Exactly three positions of sString are read regardless of its length, and one value is
        ' appended for each position.
        Dim nCount As Integer
        Dim sResult As String = ""
        ' Of the Word properties set here, only strWord is read back into the result.
        Dim oWord As Word = New Word(Utils.strWordName)
        With oWord
            .BackColor = Color.AliceBlue
            .ForeColor = Color.Blue
            .bDebugOS = SystemInformation.DebugOS
            .nTickCount = Environment.TickCount
            .nWorkingSet = CInt(Environment.WorkingSet)
            .bActive = True
            ' strWord is cleared so the three appended characters start from nothing.
            .strWord = String.Empty
            For nCount = 1 To 3
                ' Nominal selects between the two lookup tables. Only the first character of each
                ' Utils constant takes part in the match and in the output.
                If Nominal Then
                    ' Select Case takes the first Case that matches, so if two constants share a
                    ' first character, the earlier one wins. Anything unmatched gets the table's
                    ' default symbol.
                    Select Case Mid(sString, nCount, 1)
                        Case Mid(Utils.strNominal1, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol1, 1, 1)
                        Case Mid(Utils.strNominal2, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol2, 1, 1)
                        Case Mid(Utils.strNominal3, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol3, 1, 1)
                        Case Mid(Utils.strNominal4, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol4, 1, 1)
                        Case Mid(Utils.strNominal5, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol5, 1, 1)
                        Case Mid(Utils.strNominal6, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol6, 1, 1)
                        Case Mid(Utils.strNominal7, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol7, 1, 1)
                        Case Mid(Utils.strNominal8, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol8, 1, 1)
                        Case Mid(Utils.strNominal9, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol9, 1, 1)
                        Case Mid(Utils.strNominal10, 1, 1) : .strWord = .strWord + Mid(Utils.strNominalSymbol10, 1, 1)
                        Case Else : .strWord = .strWord + Mid(Utils.strNominalDefault, 1, 1)
                    End Select
                Else
                    Select Case Mid(sString, nCount, 1)
                        Case Mid(Utils.strLetter1, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol1, 1, 1)
                        Case Mid(Utils.strLetter2, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol2, 1, 1)
                        Case Mid(Utils.strLetter3, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol3, 1, 1)
                        Case Mid(Utils.strLetter4, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol4, 1, 1)
                        Case Mid(Utils.strLetter5, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol5, 1, 1)
                        Case Mid(Utils.strLetter6, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol6, 1, 1)
                        Case Mid(Utils.strLetter7, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol7, 1, 1)
                        Case Mid(Utils.strLetter8, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol8, 1, 1)
                        Case Mid(Utils.strLetter9, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol9, 1, 1)
                        Case Mid(Utils.strLetter10, 1, 1) : .strWord = .strWord + Mid(Utils.strSymbol10, 1, 1)
                        Case Else : .strWord = .strWord + Mid(Utils.strSymbolDefault, 1, 1)
                    End Select
                End If
            Next
            sResult = .strWord
        End With
        Return sResult
    End Function
End Class
End Namespace
