Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace PDFexport
  ''' <summary>
  ''' Writes a PdfDoc as a PDF 1.4 file: the catalog, the pages in the order added, a standard
  ''' Type 1 font for each FontDef, one content stream a page, one image XObject for each
  ''' ImageData, the Info dictionary, the xref table and the trailer. Streams are not filtered.
  ''' </summary>
  Friend Class PdfWriter
    ''' <summary>
    ''' WinAnsiEncoding, which each font declares, is this code page. Every object body and all the
    ''' file framing become bytes through it, so the offsets written into the xref table count these
    ''' same bytes.
    ''' </summary>
    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    ' Dash patterns by penStyle, numbered as System.Drawing.Drawing2D.DashStyle: solid, dash,
    ' dot, dash-dot, dash-dot-dot.
    Private Shared ReadOnly Dashes() As String = {"[]", "[6 3]", "[1 2]", "[6 2 1 2]", "[6 2 1 2 1 2]"}
    Private objs As ArrayList ' object bodies; object n is objs(n - 1)

    ''' <summary>
    ''' The whole file is built in a MemoryStream and copied to stream only at the end, so nothing
    ''' reaches stream if an earlier step throws. Objects 1 to 4 are reserved first as empty bodies.
    ''' The catalog, page tree, Info and resources therefore get fixed numbers before the numbers
    ''' their bodies refer to exist.
    ''' </summary>
    Friend Sub Create(ByVal doc As PdfDoc, ByVal stream As Stream)
      Contract.Instance.State = ContractState.Active
      objs = New ArrayList
      ' doc.Objects maps each FontDef to its object number. PageContent reads it for the /F names,
      ' so it is emptied here and refilled before any page content is written.
      doc.Objects.Clear()
      ' objs is empty at this point, so the catalog gets 1, the tree 2, the info 3 and the
      ' resources 4.
      Dim catalog As Integer = Put(""), tree As Integer = Put(""), info As Integer = Put(""), res As Integer = Put("")

      Dim resources As New StringBuilder("<< /Font <<")
      For Each fd As FontDef In doc.FontDefCollection
        ' The resource name is /F plus the object number. For example, object 5 is listed as /F5 5
        ' 0 R.
        Dim n As Integer = Put("<< /Type /Font /Subtype /Type1 /BaseFont /" & fd.FullName & " /Encoding /WinAnsiEncoding >>")
        doc.Objects(fd) = n
        resources.Append(" /F" & n & " " & n & " 0 R")
      Next
      resources.Append(" >> /XObject <<")
      ' Each ImageData in doc.Cache becomes one XObject, however many DocImages show it. Its
      ' objectNumber is kept on the ImageData for the /Im name that PageContent writes.
      For Each img As ImageData In doc.Cache.Values
        img.objectNumber = PutImage(img)
        resources.Append(" /Im" & img.objectNumber & " " & img.objectNumber & " 0 R")
      Next
      ' The resources body is written after the fonts and images so that it can name their
      ' numbers. Every page points at this one shared dictionary.
      objs(res - 1) = Ansi.GetBytes(resources.ToString() & " >> >>")

      Dim kids As New StringBuilder
      For Each page As Page In doc.Pages_Array
        ' Each page's content stream is added just before its page object. With one font and one
        ' image, the first page's content is object 7 and the page itself is object 8.
        Dim content As Integer = PutStream("", Ansi.GetBytes(PageContent(doc, page)))
        kids.Append(" " & Put("<< /Type /Page /Parent " & tree & " 0 R /MediaBox [0 0 " & Num(page.Mx_x) & " " & Num(page.Mn_y) & _
            "] /Resources " & res & " 0 R /Contents " & content & " 0 R >>") & " 0 R")
      Next
      ' /Count is taken from doc.Page_Count, while the Kids list comes from Pages_Array.
      objs(tree - 1) = Ansi.GetBytes("<< /Type /Pages /Kids [" & kids.ToString() & " ] /Count " & doc.Page_Count & " >>")
      ' The PageLayout and PageMode enum member names are written as PDF names; for example,
      ' OneColumn becomes /PageLayout /OneColumn.
      objs(catalog - 1) = Ansi.GetBytes("<< /Type /Catalog /Pages " & tree & " 0 R /PageLayout /" & doc.PageLayout.ToString() & _
          " /PageMode /" & doc.PageMode.ToString() & " >>")
      objs(info - 1) = Ansi.GetBytes("<< /Creator (" & Escape(doc.Creator) & ") /Producer (" & Escape(doc.Producer) & ") >>")

      Dim out As New MemoryStream
      Emit(out, "%PDF-1.4" & vbLf)
      ' Entry 0 is the free list head with generation 65535. The subsection therefore holds
      ' objs.Count + 1 entries, and /Size repeats that number.
      Dim xref As New StringBuilder("xref" & vbLf & "0 " & (objs.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
      For i As Integer = 0 To objs.Count - 1
        ' The offset is taken before "n 0 obj" is written. Ten digits, a space, "00000 n " and LF
        ' make the 20-byte entry that the xref format needs.
        xref.Append(out.Length.ToString("D10") & " 00000 n " & vbLf)
        Emit(out, (i + 1) & " 0 obj" & vbLf)
        Dim body As Byte() = CType(objs(i), Byte())
        out.Write(body, 0, body.Length)
        Emit(out, vbLf & "endobj" & vbLf)
      Next
      ' startxref is the byte offset of the word "xref", which is the buffer length before the
      ' table is emitted.
      Dim startXref As Long = out.Length
      Emit(out, xref.ToString() & "trailer" & vbLf & "<< /Size " & (objs.Count + 1) & " /Root " & catalog & " 0 R /Info " & info & _
          " 0 R >>" & vbLf & "startxref" & vbLf & startXref & vbLf & "%%EOF" & vbLf)
      out.WriteTo(stream)
    End Sub

    ''' <summary>
    ''' Each object is wrapped in q and Q, so its colour, width, dash or matrix does not carry over
    ''' to the next object. A DocObj of any other type leaves just "q  Q".
    ''' </summary>
    Private Function PageContent(ByVal doc As PdfDoc, ByVal page As Page) As String
      Dim sb As New StringBuilder
      For Each obj As DocObj In page.DocObjs
        sb.Append("q ")
        If TypeOf obj Is DocText Then
          Dim text As DocText = CType(obj, DocText)
          Dim st As ColorStat = text.style
          ' Render mode 0 fills, 1 strokes, 2 does both and 3 draws nothing.
          Dim mode As Integer = IIf(st.UseFill, IIf(st.UseStroke, 2, 0), IIf(st.UseStroke, 1, 3))
          ' corner is in degrees. The Tm matrix [cos sin -sin cos x y] turns the text
          ' counterclockwise about its start point; at 90 degrees it is "0 1 -1 0 x y".
          Dim a As Double = text.ColorStat.corner * Math.PI / 180
          ' st.fontDef must have been given a number by Create through doc.FontDefCollection.
          ' st.turk is the font size, and fill and stroke get the same colour.
          sb.Append("BT /F" & doc.Objects(st.fontDef) & " " & Num(st.turk) & " Tf " & Rgb(st.color) & " rg " & Rgb(st.color) & " RG " & _
              mode & " Tr " & Num(Math.Cos(a)) & " " & Num(Math.Sin(a)) & " " & Num(-Math.Sin(a)) & " " & Num(Math.Cos(a)) & " " & _
              Num(text.X1) & " " & Num(text.Y1) & " Tm (" & Escape(text.Text) & ") Tj ET")
        ElseIf TypeOf obj Is DocLine Then
          Dim line As DocLine = CType(obj, DocLine)
          sb.Append(Pen(line.PenProp) & Num(line.X1) & " " & Num(line.Y1) & " m " & Num(line.X2) & " " & Num(line.Y2) & " l S")
        ElseIf TypeOf obj Is DocRect Then
          Dim rect As DocRect = CType(obj, DocRect)
          ' "n" ends the path without painting, "f" fills, "S" strokes and "B" does both. A
          ' rectangle with both a brush and a pen ends with B.
          Dim op As String = "n"
          If rect.BrushProp IsNot Nothing Then
            sb.Append(Rgb(rect.BrushProp.color) & " rg ")
            op = "f"
          End If
          If rect.PenProp IsNot Nothing Then
            sb.Append(Pen(rect.PenProp))
            op = IIf(op = "f", "B", "S")
          End If
          sb.Append(Box(obj) & " re " & op)
        ElseIf TypeOf obj Is DocImage Then
          ' The image space is the unit square, so the matrix scales it to the box.
          Dim place() As String = Box(obj).Split(" "c)
          ' Box gives "x y w h", so the box 350,400 to 550,600 becomes "200 0 0 200 350 400 cm".
          ' The split works because Num never writes a space.
          sb.Append(place(2) & " 0 0 " & place(3) & " " & place(0) & " " & place(1) & " cm /Im" & CType(obj, DocImage).imageData.objectNumber & " Do")
        End If
        sb.Append(" Q" & vbLf)
      Next
      Return sb.ToString()
    End Function

    ''' <summary>
    ''' Pixels are read from the top row down, three bytes each for R, G and B, with alpha dropped.
    ''' PDF samples also start at the top row. A 4 by 4 bitmap gives 48 bytes, and img.image must be
    ''' a Bitmap.
    ''' </summary>
    Private Function PutImage(ByVal img As ImageData) As Integer
      Dim bmp As Bitmap = CType(img.image, Bitmap)
      Dim data(bmp.Width * bmp.Height * 3 - 1) As Byte
      Dim i As Integer = 0
      For y As Integer = 0 To bmp.Height - 1
        For x As Integer = 0 To bmp.Width - 1
          Dim c As Color = bmp.GetPixel(x, y)
          data(i) = c.R
          data(i + 1) = c.G
          data(i + 2) = c.B
          i += 3
        Next
      Next
      Return PutStream("/Type /XObject /Subtype /Image /Width " & bmp.Width & " /Height " & bmp.Height & _
          " /ColorSpace /DeviceRGB /BitsPerComponent 8 ", data)
    End Function

    ''' <summary>
    ''' The returned number is the new count, so numbers follow the order of Put and PutStream
    ''' calls.
    ''' </summary>
    Private Function Put(ByVal body As String) As Integer
      objs.Add(Ansi.GetBytes(body))
      Return objs.Count
    End Function

    Private Function PutStream(ByVal dict As String, ByVal data As Byte()) As Integer
      Dim ms As New MemoryStream
      ' /Length counts only the data bytes, not the LF after "stream" or the one before
      ' "endstream". dict must be empty or end with a space.
      Emit(ms, "<< " & dict & "/Length " & data.Length & " >>" & vbLf & "stream" & vbLf)
      ms.Write(data, 0, data.Length)
      Emit(ms, vbLf & "endstream")
      objs.Add(ms.ToArray())
      Return objs.Count
    End Function

    Private Shared Sub Emit(ByVal ms As MemoryStream, ByVal text As String)
      Dim b As Byte() = Ansi.GetBytes(text)
      ms.Write(b, 0, b.Length)
    End Sub

    Private Shared Function Pen(ByVal p As PenProp) As String
      Dim dash As String = Dashes(0)
      ' Styles outside 1 to 4 fall back to solid; for example, style 1 writes "[6 3] 0 d".
      If p.penStyle > 0 AndAlso p.penStyle < Dashes.Length Then dash = Dashes(p.penStyle)
      Return Num(p.stroke) & " w " & Rgb(p.color) & " RG " & dash & " 0 d "
    End Function

    ''' <summary>
    ''' The box between the two corners as "x y width height".
    ''' </summary>
    Private Shared Function Box(ByVal obj As DocObj) As String
      ' The corners may come in either order: X1 = 300 and X2 = 100 give x 100 and width 200.
      Return Num(Math.Min(obj.X1, obj.X2)) & " " & Num(Math.Min(obj.Y1, obj.Y2)) & " " & _
          Num(Math.Abs(obj.X2 - obj.X1)) & " " & Num(Math.Abs(obj.Y2 - obj.Y1))
    End Function

    Private Shared Function Rgb(ByVal c As Color) As String
      ' Each channel becomes a fraction from 0 to 1; for example, 255 gives "1" and 128 gives
      ' "0.502".
      Return Num(c.R / 255) & " " & Num(c.G / 255) & " " & Num(c.B / 255)
    End Function

    Private Shared Function Num(ByVal d As Double) As String
      ' The invariant culture keeps "." as the decimal mark in any locale. At most three decimals
      ' are kept and trailing zeros are dropped, so 2.0 gives "2".
      Return d.ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A PDF literal string body; WinAnsiEncoding writes characters it lacks as "?".
    ''' </summary>
    Private Shared Function Escape(ByVal s As String) As String
      ' Backslashes are doubled first so the escapes added for parentheses are not doubled again.
      ' "Hello (PDF)" becomes "Hello \(PDF\)", and s & "" turns Nothing into an empty string.
      Return Replace(Replace(Replace(s & "", "\", "\\"), "(", "\("), ")", "\)")
    End Function
  End Class
End Namespace
