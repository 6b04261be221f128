Namespace PDFexport

Public Class DocLine
    Inherits DocObj
    Public PenProp As PenProp
End Class

Public Class DocRect
    Inherits DocObj
    ''' <summary>
    ''' Rectangles carry fill and outline settings; lines carry only a pen.
    ''' </summary>
    Public BrushProp As BrushProp
    Public PenProp As PenProp
End Class
End Namespace
