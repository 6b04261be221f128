Imports PDFexport

Public Class PdfDocTests
    <Fact>
    Public Sub CreatePDF_WritesTurnedPagesTextShapesAndOneImageXObject()
        Dim folder As String = NewFolder()
        Dim png As String = Path.Combine(folder, "green.png")
        Using bmp As New Bitmap(4, 4)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Lime)
            End Using
            bmp.Save(png, Imaging.ImageFormat.Png)
        End Using
        Dim doc As New PdfDoc With {.Creator = "PdfDocTests", .PageLayout = PageLayout.OneColumn}
        Dim font As New FontDef(doc, "Helvetica")
        Dim first As New Page(doc, 595, 842)
        Dim second As New Page(doc, 595, 842)
        ' After Rot_N_Size, pdfinfo is expected to report page 2 as 842 x 595.
        second.Rot_N_Size()
        ' The parentheses in the text go through Escape and must come back unchanged from
        ' pdftotext.
        first.Add(New DocText With {.ColorStat = New ColorStat(font, 12, Color.Blue), .Text = "Hello (PDF)", .X1 = 72, .Y1 = 760})
        first.Add(New DocLine With {.PenProp = New PenProp(doc, 1, Color.Red, 1, 0), .X1 = 72, .Y1 = 750, .X2 = 300, .Y2 = 750})
        ' A rectangle with both a brush and a pen is filled and stroked.
        first.Add(New DocRect With {.BrushProp = New BrushProp With {.color = Color.Yellow}, .PenProp = New PenProp(doc, 2, Color.Black, 0, 0),
                                    .X1 = 100, .Y1 = 400, .X2 = 300, .Y2 = 600})
        ' Both placements use the same PNG, and the check below expects a single image XObject for
        ' them.
        first.Add(New DocImage(png) With {.X1 = 350, .Y1 = 400, .X2 = 550, .Y2 = 600})
        second.Add(New DocImage(png) With {.X1 = 0, .Y1 = 0, .X2 = 100, .Y2 = 100})
        Dim pdf As String = Path.Combine(folder, "out.pdf")

        doc.CreatePDF(pdf)

        Dim info As String = Run("pdfinfo", "-f 1 -l 2 " & pdf)
        Assert.Matches("Pages: +2", info)
        Assert.Matches("Creator: +PdfDocTests", info)
        Assert.Matches("Page +1 size: +595 x 842 pts", info)
        Assert.Matches("Page +2 size: +842 x 595 pts", info)
        Assert.Contains("Hello (PDF)", Run("pdftotext", pdf & " -"))
        Assert.Matches("Helvetica +Type 1", Run("pdffonts", pdf))
        ' This counts image dictionaries in the raw file text.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(File.ReadAllText(pdf), "/Subtype /Image").Count)
        ' At 72 dpi a pixel is a point, counted from the top left.
        Run("pdftoppm", "-r 72 -f 1 -l 1 -png " & pdf & " " & Path.Combine(folder, "page"))
        Using shot As New Bitmap(Directory.GetFiles(folder, "page*.png")(0))
            ' The page is 842 points high, so pixel row 342 is 500 points from the bottom. The
            ' point (200, 500) lies inside the yellow rectangle from 100,400 to 300,600.
            Assert.Equal(Color.Yellow.ToArgb(), shot.GetPixel(200, 342).ToArgb())
            ' The point (450, 500) lies inside the image box from 350,400 to 550,600.
            Assert.Equal(Color.Lime.ToArgb(), shot.GetPixel(450, 342).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub PlacedStyles_EqualKeysShareOneRegisteredEntry_WhichRefusesChange()
        Dim doc As New PdfDoc
        Dim font As New FontDef(doc, "Courier")
        Dim page As New Page(doc, 100, 100)
        ' Strokes are rounded to three decimals and alpha is ignored.
        Dim a As New DocText With {.ColorStat = New ColorStat(font, 10.0004, Color.FromArgb(255, 1, 2, 3))}
        Dim b As New DocText With {.ColorStat = New ColorStat(font, 10.0001, Color.FromArgb(10, 1, 2, 3))}
        ' c matches a in size and colour but sets UseStroke, so it needs its own entry.
        Dim c As New DocText With {.ColorStat = New ColorStat(font, 10, Color.FromArgb(1, 2, 3)) With {.UseStroke = True}}
        Dim lineA As New DocLine With {.PenProp = New PenProp(doc, 1.0004, Color.Red, 0, 0)}
        Dim lineB As New DocLine With {.PenProp = New PenProp(doc, 1.0001, Color.FromArgb(7, Color.Red), 0, 0)}
        Dim lineC As New DocLine With {.PenProp = New PenProp(doc, 1, Color.Red, 1, 0)}
        For Each obj As DocObj In New DocObj() {a, b, c, lineA, lineB, lineC}
            page.Add(obj)
        Next

        Assert.Same(a.style, b.style)
        Assert.NotSame(a.style, c.style)
        ' a and b share one entry and c has another.
        Assert.Equal(2, doc.ColorStatHash.Count)
        Assert.Same(lineA.PenProp, lineB.PenProp)
        Assert.NotSame(lineA.PenProp, lineC.PenProp)
        Assert.Equal(2, doc.PenPropHash.Count)
        ' The shared registered entry refuses changes, while the object's own ColorStat stays
        ' writable.
        Assert.Throws(Of PdfException)(Sub() a.style.turk = 5)
        a.ColorStat.turk = 5
        Assert.Equal(5, a.ColorStat.turk)
    End Sub

    <Fact>
    Public Sub FontDef_SecondOfOneName_IsRefused()
        Dim doc As New PdfDoc
        Dim font As New FontDef(doc, "Courier")
        ' A second font of the same name in one document is refused by its constructor.
        Assert.Throws(Of PdfException)(Function() New FontDef(doc, "Courier"))
    End Sub
End Class
