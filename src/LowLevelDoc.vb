''' <summary>
''' Declares document flag values and the page layout and page mode choices.
''' </summary>
Public Enum DocFlag As Integer
    None = 0
End Enum

Namespace PDFexport
Public Enum PageLayout
    SinglePage
    OneColumn
    TwoColumnLeft
    TwoColumnRight
End Enum

Public Enum PageMode
    UseNone
    UseOutlines
    UseThumbs
    FullScreen
End Enum

End Namespace
