Namespace DrareRen.ExportToPDF
''' <summary>
''' Values of LoadSourceTable (Export.vb): Jet 4.0 OLE DB connection strings, Jet SQL and messages.
''' </summary>
Friend Class Constants
    Friend Const SourceTableXlsFileName As String = "SourceTable.xls"
    Friend Const strOleDBConnectionPrefix As String = "Provider=Microsoft.Jet.OLEDB.4.0;Extended Properties=""Excel 8.0;HDR=YES"";Data Source="
    Friend Const strAccessOleDBConnectionPrefix As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Friend Const strSelectSqlPrefix As String = "SELECT * FROM ["
    Friend Const strSelectSourceTableCommandText As String = "SELECT * FROM [" & Utils.strTableName & "]"
    Friend Const strDataTableIsNothing As String = "The source DataTable is Nothing."
    Friend Const strUnableToConverExcelFileIntoSourceTableXls As String = "Unable to convert the Excel file into " & SourceTableXlsFileName & "."
    Friend Const strUnableToConverWordFileIntoSourceTable As String = "Unable to convert the Word file into " & SourceTableXlsFileName & "."
    Friend Const strExportToPDFToolkitInformation As String = "ExportToPDF information"
    Friend Const strExportToPDFToolkitError As String = "ExportToPDF error"
End Class

''' <summary>
''' Values of OleDBCreateTable (Export.ExcelConversion.vb), which copies every worksheet of an
''' Excel 97 workbook into SourceTable.xls, made from the template beside the assembly. The type
''' names are those of a schema table's DataType less "System.".
''' </summary>
Friend Class ExportConstants
    Friend Const Zet As String = "SourceTableTemplate.xls"
    Friend Const mdb As String = Constants.SourceTableXlsFileName
    Friend Const mdbdb As String = Constants.SourceTableXlsFileName
    Friend Const mdbdbb As String = Constants.SourceTableXlsFileName
    Friend Const renamedInput As String = "RenamedInput.xls"
    Friend Const conString1 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Friend Const conString2 As String = ";Extended Properties=""Excel 8.0;HDR=NO"""
    Friend Const den As String = conString1
    Friend Const denEnd As String = mdbdb & ";Extended Properties=""Excel 8.0;HDR=YES"""
    Friend Const tct As String = "TABLE"
    Friend Const Table1 As String = "Table"
    Friend Const DN As String = "DataType"
    Friend Const conTable1 As String = "SELECT * FROM ["
    Friend Const conTable3 As String = "SELECT TOP 1 * FROM ["
    Friend Const selectA As String = "SELECT * FROM ["
    Friend Const createA1 As String = "CREATE TABLE "
    Friend Const createA2 As String = "CREATE TABLE "
    Friend Const insert As String = "INSERT INTO "
    Friend Const values As String = " VALUES ("
    ' Each value of a row is kept as cr, then "value", with its comma.
    Friend Const cr As String = "<#r#>"
    Friend Const insert1 As String = cr
    Friend Const insert2 As String = cr
    Friend Const d As String = """, "
    Friend Const nullerror As String = """" & d
    Friend Const nullerror1 As String = "NULL, "
    Friend Const apostropheReplacement As String = "`"
    Friend Const quoteReplacement As String = """"""
    Friend Const ampersand As String = "_and_"
    Friend Const underscoreF As String = "_F"
    ' A date with no time of day loses the zero time.
    Friend Const empty_ As String = "00:00:00"
    Friend Const rect As String = "00:00:00"
    ' Types whose values are checked with CLng, CDate or CBool; a value that fails makes the
    ' column memo.
    Friend Const lng As String = "Int64"
    Friend Const int As String = "Int32"
    Friend Const incr As String = "Int16"
    Friend Const dtc As String = "Byte"
    Friend Const suspenseseq As String = "SByte"
    Friend Const orig_plan_key As String = "UInt16"
    Friend Const susp_sub As String = "UInt32"
    Friend Const orderno1 As String = "UInt64"
    Friend Const qlit As String = "Double"
    Friend Const longType As String = "Single"
    Friend Const dte As String = "DateTime"
    Friend Const datetime As String = "TimeSpan"
    Friend Const datet As String = "DateTimeOffset"
    Friend Const bool As String = "Boolean"
    Friend Const text As String = "String"
    Friend Const memo As String = "Memo"
    Friend Const memo1 As String = memo
    Friend Const memo2 As String = memo
    ' Column types of the first CREATE TABLE; other type names are Jet types as they stand.
    Friend Const text1 As String = "Object"
    Friend Const textstring As String = "Guid"
    Friend Const title As String = "TimeSpan"
    Friend Const note_txt As String = "Byte[]"
    Friend Const object_name As String = "Char[]"
    Friend Const tagline As String = "Int16"
    Friend Const taboolean As String = "Int32"
    Friend Const robot As String = "Int64"
    Friend Const chk As String = "UInt32"
    Friend Const heading As String = "UInt64"
    Friend Const accessTextT As String = "TEXT(255)"
    Friend Const Numeric As String = "String"
    Friend Const count As String = "Char"
    Friend Const accessNumericT As String = "TEXT("
    Friend Const accessMemoT As String = "MEMO"
    Friend Const g As String = "MEMO"
    ' Column types of the second CREATE TABLE, tried with "_F" after each field name.
    Friend Const textstringline As String = text1
    Friend Const textstringlinePG As String = textstring
    Friend Const textstringlineNO As String = title
    Friend Const textstringlineFL As String = note_txt
    Friend Const textMprint As String = object_name
    Friend Const textMprintNO As String = tagline
    Friend Const textMprintPG As String = taboolean
    Friend Const textMprintFL As String = robot
    Friend Const textstringp As String = chk
    Friend Const textstringpNO As String = heading
    Friend Const accessmemoLine As String = "MEMO"
    Friend Const NumericAlt As String = Numeric
    Friend Const prevc As String = count
    Friend Const numeric_ As String = accessNumericT
    Friend Const accessMemoT2 As String = "MEMO"
    Friend Const j As String = "MEMO"
    ' Messages and captions.
    Friend Const err As String = "TOO MANY FIELDS"
    Friend Const supported500 As String = ": a worksheet of at most 255 columns is supported."
    Friend Const errNoTable As String = "Table not read"
    Friend Const errField As String = "Field not read"
    Friend Const errCreateTable As String = "Create table"
    Friend Const nomdb As String = "The template " & Zet & " was not found beside the assembly."
    Friend Const nomdbMessage As String = nomdb
    Friend Const errB As String = "Template"
    Friend Const errCopyDBF As String = "Copy template"
End Class

''' <summary>
''' Values of GetTypeCategory and ReadSheetNames (Export.ExcelHelpers.vb).
''' </summary>
Friend Class Literals
    ' OLE DB type names less "DBTYPE_", in the order of GetTypeCategory's categories.
    ' Strings (0 and 1).
    Friend Const TypeName01 As String = "WSTR"
    Friend Const TypeName02 As String = "STR"
    Friend Const TypeName03 As String = "BSTR"
    Friend Const TypeName04 As String = "CHAR"
    Friend Const TypeName05 As String = "WCHAR"
    Friend Const TypeName06 As String = "VARCHAR"
    Friend Const TypeName07 As String = "WVARCHAR"
    Friend Const TypeName08 As String = "LONGVARCHAR"
    Friend Const TypeName09 As String = "WLONGVARCHAR"
    Friend Const TypeName10 As String = "VARWCHAR"
    Friend Const TypeName11 As String = "LONGVARWCHAR"
    Friend Const TypeName12 As String = "TEXT"
    Friend Const TypeName13 As String = "NTEXT"
    Friend Const TypeName14 As String = "NCHAR"
    Friend Const TypeName15 As String = "NVARCHAR"
    Friend Const TypeName16 As String = "MEMO"
    ' Dates (2).
    Friend Const TypeName17 As String = "DATE"
    Friend Const TypeName18 As String = "DBDATE"
    Friend Const TypeName19 As String = "DBTIMESTAMP"
    Friend Const TypeName20 As String = "DATETIME"
    Friend Const TypeName21 As String = "FILETIME"
    ' Numbers (3).
    Friend Const TypeName22 As String = "UI2"
    Friend Const TypeName23 As String = "UI4"
    Friend Const TypeName24 As String = "UI8"
    Friend Const TypeName25 As String = "DECIMAL"
    Friend Const TypeName26 As String = "NUMERIC"
    Friend Const TypeName27 As String = "VARNUMERIC"
    Friend Const TypeName28 As String = "INT"
    Friend Const TypeName29 As String = "INTEGER"
    Friend Const TypeName30 As String = "SMALLINT"
    Friend Const TypeName31 As String = "BIGINT"
    Friend Const TypeName32 As String = "SHORT"
    Friend Const TypeName33 As String = "LONG"
    Friend Const TypeName34 As String = "FLOAT"
    Friend Const TypeName35 As String = "REAL"
    Friend Const TypeName36 As String = "DOUBLE"
    Friend Const TypeName37 As String = "SINGLE"
    Friend Const TypeName38 As String = "NUMBER"
    Friend Const TypeName39 As String = "COUNTER"
    Friend Const TypeName40 As String = "AUTOINCREMENT"
    Friend Const TypeName41 As String = "INT2"
    Friend Const TypeName42 As String = "INT4"
    Friend Const TypeName43 As String = "INT8"
    Friend Const TypeName44 As String = "FLOAT4"
    Friend Const TypeName45 As String = "FLOAT8"
    ' The rest (4): read as empty.
    Friend Const TypeName46 As String = "EMPTY"
    Friend Const TypeName47 As String = "NULL"
    Friend Const TypeName48 As String = "IDISPATCH"
    Friend Const TypeName49 As String = "IUNKNOWN"
    Friend Const TypeName50 As String = "ERROR"
    Friend Const TypeName51 As String = "VARIANT"
    Friend Const TypeName52 As String = "ARRAY"
    Friend Const TypeName53 As String = "BYREF"
    Friend Const TypeName54 As String = "VECTOR"
    Friend Const TypeName55 As String = "RESERVED"
    Friend Const TypeName56 As String = "UDT"
    Friend Const TypeName57 As String = "HCHAPTER"
    Friend Const TypeName58 As String = "PROPVARIANT"
    Friend Const TypeName59 As String = "BYTES"
    Friend Const TypeName60 As String = "BINARY"
    Friend Const TypeName61 As String = "VARBINARY"
    Friend Const TypeName62 As String = "LONGVARBINARY"
    ' Booleans (5).
    Friend Const TypeName63 As String = "BOOL"
    Friend Const TypeName64 As String = "BOOLEAN"
    Friend Const TypeName65 As String = "BIT"
    ' Bytes (6).
    Friend Const TypeName66 As String = "UI1"
    Friend Const TypeName67 As String = "BYTE"
    Friend Const TypeName68 As String = "TINYINT"
    Friend Const TypeName69 As String = "UNSIGNEDTINYINT"
    Friend Const TypeName70 As String = "INT1"
    Friend Const TypeName71 As String = "UINT1"
    ' GUIDs (7).
    Friend Const TypeName72 As String = "GUID"
    Friend Const TypeName73 As String = "UNIQUEIDENTIFIER"
    Friend Const TypeName74 As String = "UUID"
    ' Times (8).
    Friend Const TypeName75 As String = "DBTIME"
    Friend Const TypeName76 As String = "TIME"
    Friend Const TypeName77 As String = "DBTIME2"
    Friend Const TypeName78 As String = "TIMESPAN"
    Friend Const TypeName79 As String = "INTERVAL"
    Friend Const TypeName80 As String = "DURATION"

    ' The worksheet names stand in the workbook's DocumentSummaryInformation property set, as
    ' the vector of strings of its parts (VT_VECTOR | VT_LPSTR) after two false VT_BOOL values:
    ' the count, then each name as its length and its NUL-ended characters.
    Friend Const HeaderStart As String = ChrW(11)
    Friend Const HeaderFill As String = ChrW(0)
    Friend Const HeaderMarker As String = ChrW(11)
    Friend Const HeaderEnd As String = ChrW(30) & ChrW(16) & ChrW(0) & ChrW(0)
    ' A VT_I4 value after the vector ends the block.
    Friend Const BlockEnd As String = ChrW(3) & ChrW(0) & ChrW(0) & ChrW(0)
    Friend Const CodePrefix As String = ChrW(0)
    Friend Const CodeSuffix As String = ChrW(0) & ChrW(0) & ChrW(0)
    ' "*" cannot stand in a worksheet name, so it parts the names.
    Friend Const CodeReplacement As String = "*"
    Friend Const NameStart As String = CodeReplacement
    Friend Const NameEnd As String = CodeReplacement
    Friend Const SpaceToken As String = ChrW(0)
    Friend Const ListEnd As String = ChrW(11)
    ' Named ranges ("Sheet1!Print_Area") are parts too, but not worksheets.
    Friend Const TypeToken As String = "!"
    Friend Const NoNameToken As String = "!"
    Friend Const MessageCaption As String = "Read worksheet names"
End Class

''' <summary>
''' Values of ConvertRichToTextString (Export.WordConversion.vb), which copies the text of a Word
''' 97 binary file into SourceTable.xls, one paragraph (or part of one) a row.
''' </summary>
Friend Class Utils
    Friend Const strTableName As String = "SourceTable"
    Friend Const strConst19 As String = Constants.SourceTableXlsFileName
    Friend Const strConst20 As String = Constants.SourceTableXlsFileName
    Friend Const strConst21 As String = ExportConstants.Zet
    Friend Const strConst22 As String = Constants.SourceTableXlsFileName
    Friend Const strConst9 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Friend Const strConst10 As String = Constants.SourceTableXlsFileName & ";Extended Properties=""Excel 8.0;HDR=YES"""
    Friend Const strConst11 As String = "CREATE TABLE "
    Friend Const strConst13 As String = " MEMO)"
    Friend Const strConst36 As String = "INSERT INTO "
    Friend Const strConst37 As String = " VALUES ('"
    Friend Const strConst38 As String = strConst36
    Friend Const strConst39 As String = strConst37

    ' Markers of the file's layout. The file information block of a Word document starts with
    ' 0xA5EC and its version: 0x00C1 for Word 97, 0x00D9 for Word 2000, 0x0065 for Word 6.
    Friend Shared ReadOnly strConst62 As String = Chr(236) & Chr(165)
    Friend Const strConst63 As String = ChrW(0)
    Friend Shared ReadOnly strConst66 As String = Chr(236) & Chr(165) & ChrW(101) & ChrW(0)
    Friend Shared ReadOnly strConst70 As String = Chr(236) & Chr(165) & Chr(193) & ChrW(0)
    Friend Const strConst1 As String = ChrW(0)
    Friend Const strConst2 As String = ChrW(0)
    Friend Const strConst32 As String = ChrW(0)
    Friend Const strConst33 As String = ChrW(0)
    ' After the text and its NUL padding, the first formatting page starts with the text's
    ' first offset: 0x400, 0x300, 0x500, 0x600 or 0x200.
    Friend Const strConst65 As String = ChrW(4) & ChrW(0) & ChrW(0)
    Friend Const strConst29 As String = ChrW(3) & ChrW(0) & ChrW(0)
    Friend Const strConst30 As String = ChrW(5) & ChrW(0) & ChrW(0)
    Friend Const strConst31 As String = ChrW(6) & ChrW(0) & ChrW(0)
    Friend Const strConst71 As String = ChrW(2) & ChrW(0) & ChrW(0)
    ' Unicode text: the piece table follows the text, which ends with a paragraph mark.
    Friend Const strConst67 As String = ChrW(2) & ChrW(0)
    Friend Const strConst68 As String = ChrW(0) & ChrW(0)
    Friend Const strConst69 As String = ChrW(13) & ChrW(0)

    ' Characters of the text: NUL (the high bytes of Unicode text), page break, cell mark,
    ' picture, left single quote, drawn object, annotation, optional hyphen; a field's code runs
    ' from its start (19) to its separator (20), and its end (21) is dropped.
    Friend Const strConst3 As String = ChrW(0)
    Friend Const strConst4 As String = ChrW(12)
    Friend Const strConst5 As String = ChrW(7)
    Friend Const strConst25 As String = ChrW(1)
    Friend Shared ReadOnly strConst6 As String = Chr(145)
    Friend Const strConst7 As String = ChrW(8)
    Friend Const strConst8 As String = ChrW(5)
    Friend Const strConst27 As String = ChrW(31)
    Friend Const strConst23 As String = ChrW(19)
    Friend Const strConst24 As String = ChrW(20)
    Friend Const strConst35 As String = ChrW(21)
    ' A list item read as "?" and a tab (character code 9) starts with a dash.
    Friend Const strConst34 As String = "9"
    Friend Const strConst26 As String = "..."

    Friend Const strErr13 As String = " is empty."
    Friend Const strErr14 As String = strErr13
    Friend Const strErr15 As String = ExportConstants.nomdb
    Friend Const strErr16 As String = ExportConstants.nomdb
    Friend Const ksWarning As String = "Warning"
    Friend Const strErrCaption1 As String = "Template"
    Friend Const strErrCaption2 As String = "Copy template"
    Friend Const strErrCaption3 As String = "Create table"
    Friend Const strErrCaption4 As String = "Insert paragraph"
    Friend Const strErrCaption5 As String = "Insert part of a paragraph"
    Friend Const strErrCaption6 As String = "Write source table"
    Friend Const strErrCaption7 As String = "Read Word file"

    ' Used only by LettersToSymbols, which nothing calls; they have no values.
    Friend Shared strWordName, strNominalDefault, strSymbolDefault As String
    Friend Shared strLetter1, strLetter2, strLetter3, strLetter4, strLetter5, strLetter6, strLetter7, strLetter8, strLetter9, strLetter10 As String
    Friend Shared strSymbol1, strSymbol2, strSymbol3, strSymbol4, strSymbol5, strSymbol6, strSymbol7, strSymbol8, strSymbol9, strSymbol10 As String
    Friend Shared strNominal1, strNominal2, strNominal3, strNominal4, strNominal5, strNominal6, strNominal7, strNominal8, strNominal9, strNominal10 As String
    Friend Shared strNominalSymbol1, strNominalSymbol2, strNominalSymbol3, strNominalSymbol4, strNominalSymbol5, strNominalSymbol6, strNominalSymbol7, strNominalSymbol8, strNominalSymbol9, strNominalSymbol10 As String
End Class
End Namespace
