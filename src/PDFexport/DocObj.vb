Namespace PDFexport
  ''' <summary>
  ''' A size in points: Mx_x is the width, Mn_y the height.
  ''' </summary>
  Public Class Contour
    Public Mx_x As Double
    Public Mn_y As Double
  End Class

  ''' <summary>
  ''' A drawing placed on a page. Its place is in points from the bottom left of the page: a line
  ''' runs from (X1, Y1) to (X2, Y2), a rectangle or an image fills the box between those two
  ''' corners, and text starts at (X1, Y1).
  ''' </summary>
  Public Class DocObj
    Friend CurrentDoc As PdfDoc
    Public X1, Y1, X2, Y2 As Double

    Protected Friend Overridable Sub OnAdded()
    End Sub
  End Class

  Public Class BrushProp
    Public color As Color
  End Class
End Namespace
