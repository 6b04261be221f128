Namespace PDFexport
  ''' <summary>
  ''' A standard Type 1 font of the document, named by its FullName (for example "Courier").
  ''' </summary>
  Public Class FontDef
    Public ReadOnly FullName As String
    Friend ReadOnly PdfDoc As PdfDoc

    Public Sub New(ByVal doc As PdfDoc, ByVal fullName As String)
      Contract.Instance.State = ContractState.Active
      Me.FullName = fullName
      Me.PdfDoc = doc
      doc.Register(Me)
    End Sub
  End Class
End Namespace
