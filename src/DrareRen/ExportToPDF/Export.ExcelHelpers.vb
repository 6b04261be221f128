' Helpers for the Export class that turn type names into numeric categories, clean names for use
' as identifiers, turn column numbers into spreadsheet letters and pull sheet names out of the raw
' bytes of the input workbook. ReadSheetNames reads the whole file named by inputFileName, finds a
' header marker, reads a name count and the name list that follows, and stores the names in
' sheetNames. The shared throwExceptions flag decides whether a failure is thrown as
' ExportToPDFException or shown in a message box.
Imports System.Windows.Forms

Namespace DrareRen.ExportToPDF
Partial Public Class Export

#Region "Fields"

    ''' <summary>
    ''' Shared by every Export instance: when True, ReadSheetNames throws failures as
    ''' ExportToPDFException; when False, it shows them in a message box and returns 0.
    ''' </summary>
    Public Shared throwExceptions As Boolean

    Private sourceTable As DataTable

    ''' <summary>
    ''' Filled by ReadSheetNames and sized from the count stored in the file, so its length can
    ''' exceed the count that method returns.
    ''' </summary>
    Private sheetNames() As String
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Maps a type name to a category number from 0 to 9. The name is uppercased before matching,
    ''' so "i4" and "I4" both give 3, "CY" gives 9 and "I1" gives 6. Select Case takes the first
    ''' matching case, and any name not listed falls to Case Else and gets 4, the same as the names
    ''' listed under 4.
    ''' </summary>
    Private Function GetTypeCategory(ByVal typeName As String) As Integer
        Guard.Context.State = GuardState.Entered

        Dim category As Integer = 4

        Select Case UCase(typeName)
            Case Literals.TypeName01
                category = 0
            Case Literals.TypeName02
                category = 0
            Case Literals.TypeName03
                category = 0
            Case Literals.TypeName04
                category = 0
            Case Literals.TypeName05
                category = 1
            Case Literals.TypeName06
                category = 1
            Case Literals.TypeName07
                category = 1
            Case Literals.TypeName08
                category = 1
            Case Literals.TypeName09
                category = 1
            Case Literals.TypeName10
                category = 1
            Case Literals.TypeName11
                category = 1
            Case Literals.TypeName12
                category = 1
            Case Literals.TypeName13
                category = 1
            Case Literals.TypeName14
                category = 1
            Case Literals.TypeName15
                category = 1
            Case Literals.TypeName16
                category = 1
            Case Literals.TypeName17
                category = 2
            Case Literals.TypeName18
                category = 2
            Case Literals.TypeName19
                category = 2
            Case Literals.TypeName20
                category = 2
            Case Literals.TypeName21
                category = 2

            Case "CY"
                category = 9

            Case "I2"
                category = 3

            Case "I4"
                category = 3

            Case "I8"
                category = 3

            Case Literals.TypeName22
                category = 3

            Case "R4"
                category = 3

            Case "R8"
                category = 3

            Case Literals.TypeName23
                category = 3

            Case Literals.TypeName24
                category = 3

            Case Literals.TypeName25
                category = 3

            Case Literals.TypeName26
                category = 3

            Case Literals.TypeName27
                category = 3

            Case Literals.TypeName28
                category = 3

            Case Literals.TypeName29
                category = 3

            Case Literals.TypeName30
                category = 3

            Case Literals.TypeName31
                category = 3

            Case Literals.TypeName32
                category = 3

            Case Literals.TypeName33
                category = 3

            Case Literals.TypeName34
                category = 3

            Case Literals.TypeName35
                category = 3

            Case Literals.TypeName36
                category = 3

            Case Literals.TypeName37
                category = 3

            Case Literals.TypeName38
                category = 3

            Case Literals.TypeName39
                category = 3

            Case Literals.TypeName40
                category = 3

            Case Literals.TypeName41
                category = 3

            Case Literals.TypeName42
                category = 3

            Case Literals.TypeName43
                category = 3

            Case Literals.TypeName44
                category = 3

            Case Literals.TypeName45
                category = 3

            Case Literals.TypeName46
                category = 4

            Case Literals.TypeName47
                category = 4

            Case Literals.TypeName48
                category = 4

            Case Literals.TypeName49
                category = 4

            Case Literals.TypeName50
                category = 4

            Case Literals.TypeName51
                category = 4

            Case Literals.TypeName52
                category = 4

            Case Literals.TypeName53
                category = 4

            Case Literals.TypeName54
                category = 4

            Case Literals.TypeName55
                category = 4

            Case Literals.TypeName56
                category = 4

            Case Literals.TypeName57
                category = 4

            Case Literals.TypeName58
                category = 4

            Case Literals.TypeName59
                category = 4

            Case Literals.TypeName60
                category = 4

            Case Literals.TypeName61
                category = 4

            Case Literals.TypeName62
                category = 4

            Case Literals.TypeName63
                category = 5

            Case Literals.TypeName64
                category = 5

            Case Literals.TypeName65
                category = 5

            Case Literals.TypeName66
                category = 6

            Case Literals.TypeName67
                category = 6

            Case "I1"
                category = 6

            Case Literals.TypeName68
                category = 6

            Case Literals.TypeName69
                category = 6

            Case Literals.TypeName70
                category = 6

            Case Literals.TypeName71
                category = 6

            Case Literals.TypeName72
                category = 7

            Case Literals.TypeName73
                category = 7

            Case Literals.TypeName74
                category = 7

            Case Literals.TypeName75
                category = 8

            Case Literals.TypeName76
                category = 8

            Case Literals.TypeName77
                category = 8

            Case Literals.TypeName78
                category = 8

            Case Literals.TypeName79
                category = 8

            Case Literals.TypeName80
                category = 8

            Case Else
                category = 4

        End Select

        GetTypeCategory = category

    End Function

    ''' <summary>
    ''' Builds a name of at most 63 characters. It trims the input and cuts it to 63 characters,
    ''' drops "$", "#", "." and ",", and turns every other character outside 0-9, A-Z and a-z into
    ''' "_". For example, "Net Profit $" becomes "Net_Profit_".
    ''' </summary>
    Private Function ToValidName(ByVal name As String) As String
        Guard.Context.State = GuardState.Entered

        Dim result As String = ""

        name = Mid(Trim(name), 1, 63)

        For position As Integer = 1 To Len(name)
            Dim ch As String = Mid(name, position, 1)

            ' The dropped characters add nothing to the result, so the result can be shorter than
            ' the trimmed input but never longer.
            If ch = "$" Or ch = "#" Or ch = "." Or ch = "," Then
                ch = ""
            Else
                Dim code As Integer = Asc(ch)

                ' Asc gives a code above 122 or below 0 for characters outside ASCII, so those
                ' also become "_".
                If Not (code >= 48 And code <= 57) _
                And Not (code >= 65 And code <= 90) _
                And Not (code >= 97 And code <= 122) _
                Then _
                ch = "_"
            End If

            result &= ch
        Next position

        ToValidName = Mid(result, 1, 63)

    End Function

    ''' <summary>
    ''' Converts a 1-based column number into one or two letters, covering 1 to 702 ("A" to "ZZ").
    ''' For 28: remainder 2, quotient 1, giving "AB".
    ''' </summary>
    Private Function ColumnLetter(ByVal number As Integer) As String
        Guard.Context.State = GuardState.Entered

        Dim quotient As Integer = Int((number - (number Mod 26)) / 26)
        Dim remainder As Integer = number Mod 26

        ' An exact multiple of 26 ends in "Z", so the borrow moves one unit from the quotient. For
        ' 26 that gives quotient 0 and "Z"; for 52 it gives quotient 1 and "AZ".
        If remainder = 0 Then
            remainder = 26
            quotient = quotient - 1
        End If

        ColumnLetter = IIf(quotient = 0, "", Chr(64 + quotient)) + Chr(64 + remainder)

    End Function

    ''' <summary>
    ''' Returns the number of sheet names found and fills sheetNames with them. It returns 0 when
    ''' the marker or the block end is missing, and also when an error is caught but not rethrown.
    ''' </summary>
    Private Function ReadSheetNames() As Integer
        Guard.Context.State = GuardState.Entered

        Try
            Dim count As Integer = 0

            ' The search marker is HeaderStart followed by seven HeaderFill pieces, that whole
            ' prefix repeated twice, and then HeaderEnd.
            Dim text As String = Literals.HeaderStart
            For i As Integer = 1 To 7
                text &= Literals.HeaderFill
            Next
            text = text & text & Literals.HeaderEnd

            ' FileGet in binary mode reads as many characters as the string already holds, so
            ' sizing the buffer to the file length loads the whole file in one call.
            Dim content As String = New String(" ", FileLen(inputFileName))

            Dim fileNumber As Integer = FreeFile()

            FileOpen(fileNumber, inputFileName, OpenMode.Binary)
            FileGet(fileNumber, content)
            FileClose(fileNumber)

            Dim pos As Integer = InStr(content, text)
            If pos = 0 Then
                ' As a fallback, the marker is searched for without its first eight characters. If
                ' HeaderMarker sits eight characters before a match, pos moves back so that it
                ' points where the full marker would begin, which keeps the pos + 20 offset below
                ' valid.
                pos = InStr(content, Mid(text, 9))
                If pos > 0 Then
                    If pos > 8 AndAlso Mid(content, pos - 8, 1) = Literals.HeaderMarker Then
                        pos = pos - 8
                    End If
                End If
            End If
            If pos > 0 Then
                text = Literals.BlockEnd
                ' endPos is measured from pos, not from the start of the file.
                Dim endPos As Integer = InStr(Mid(content, pos), text)

                If endPos > 0 Then
                    ' The character twenty positions past the marker start holds the count of
                    ' names, read as its character code; the name text begins right after it.
                    count = Asc(Mid(content, pos + 20, 1))
                    text = Mid(content, pos + 21, endPos - 21)

                    For i As Integer = 1 To 64
                        ' Each CodePrefix + character + CodeSuffix sequence, for character codes 1
                        ' through 64, collapses to CodeReplacement.
                        text = Replace(text, Literals.CodePrefix & Chr(i) & Literals.CodeSuffix, Literals.CodeReplacement)
                    Next

                    text = Trim(Replace(Replace(text, " ", vbLf), Literals.SpaceToken, " "))
                    pos = InStr(text, Literals.ListEnd)
                    If pos > 0 Then text = Mid(text, 1, pos - 1)
                    ' Sized from the sheet count, so sheetNames keeps that length; slots past the
                    ' returned count stay empty or Nothing. A count of zero gives an empty array.
                    ReDim sheetNames(count - 1)

                    Dim index As Integer = 0
                    Do
                        pos = InStr(text, Literals.NameStart)

                        ' A NameStart that ends the text is the NameEnd of the last name.
                        If pos > 0 And pos < Len(text) Then
                            endPos = InStr(Mid(text, pos + 1), Literals.NameEnd)

                            If endPos > 0 Then
                                sheetNames(index) = Replace(Trim(Mid(text, pos + 1, endPos - 1)), vbLf, " ")
                                ' The remaining text starts at the NameEnd just found, so the next
                                ' NameStart search begins there.
                                text = Mid(text, pos + endPos)

                            Else
                                sheetNames(index) = Replace(Trim(Mid(text, pos + 1)), vbLf, " ")
                                ' A trailing name without a closing NameEnd is dropped when it
                                ' holds NoNameToken, and the count drops with it.
                                If InStr(sheetNames(index), Literals.NoNameToken) > 0 Then
                                    count = count - 1
                                    sheetNames(index) = ""
                                End If

                                Exit Do

                            End If

                        Else
                            ' No name follows: the last one was closed.
                            Exit Do
                        End If

                        ' Names holding TypeToken are blanked and not counted. index is not
                        ' advanced, so the next name reuses the slot. More names than the stored
                        ' count pushes index past the array bound, and that error goes to the
                        ' Catch, which returns 0.
                        If InStr(sheetNames(index), Literals.TypeToken) > 0 Then
                            count = count - 1
                            sheetNames(index) = ""
                        Else
                            index += 1
                        End If
                    Loop
                End If
            End If

            ReadSheetNames = count

        Catch ex As Exception
            If throwExceptions Then
                ' Only the message of the original exception is carried into ExportToPDFException.
                Throw New ExportToPDFException(ex.Message)
            Else
                MessageBox.Show(ex.Message, Literals.MessageCaption)
            End If

            ReadSheetNames = 0

        End Try

    End Function

#End Region
   
End Class
End Namespace
