Namespace PDFexport

Public Class DocLine
    Inherits DocObj
    Public PenProp As PenProp

    Protected Friend Overrides Sub OnAdded()
        PenProp = PenProp.GetPenProp_Registered()
    End Sub
End Class

Public Class DocRect
    Inherits DocObj
    ''' <summary>
    ''' Rectangles carry fill and outline settings; lines carry only a pen.
    ''' </summary>
    Public BrushProp As BrushProp
    Public PenProp As PenProp

    Protected Friend Overrides Sub OnAdded()
        If PenProp IsNot Nothing Then PenProp = PenProp.GetPenProp_Registered()
    End Sub
End Class

''' <summary>
''' A line of text; ColorStat is its style, and its corner turns the text, in degrees
''' counterclockwise.
''' </summary>
Public Class DocText
    Inherits DocObj
    Public ColorStat As ColorStat
    Public Text As String
    ''' <summary>
    ''' The registered entry that equal styles share; corner stays on ColorStat.
    ''' </summary>
    Friend style As ColorStat

    Protected Friend Overrides Sub OnAdded()
        style = ColorStat.GetColorStat_Registered()
    End Sub
End Class
End Namespace
