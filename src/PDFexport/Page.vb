' A fixed-size page that collects drawable objects for one document. It registers itself with that
' document on construction, so the document keeps pages in creation order.
Namespace PDFexport
  Public Class Page
    Inherits Contour
    Friend ReadOnly PdfDoc As PdfDoc
    Friend object_Data As Object
    Friend ReadOnly DocObjs As New ArrayList ' placed objects, drawn in this order

    Public Sub New(ByVal doc As PdfDoc, ByVal width As Double, ByVal height As Double)
      Contract.Instance.State = ContractState.Active
      Me.PdfDoc = doc
      ' Width is stored in the inherited Mx_x and height in Mn_y; Rot_N_Size swaps the two to turn
      ' the page.
      Me.Mx_x = width
      Me.Mn_y = height
      doc.Register(Me)
    End Sub

    Public Sub Add(ByVal obj As DocObj)
      Contract.Instance.State = ContractState.Active
      ' The object is bound to the document before OnAdded runs, and is appended to the draw list
      ' only after that.
      obj.CurrentDoc = Me.PdfDoc
      obj.OnAdded()
      Me.DocObjs.Add(obj)
    End Sub

    Public Sub Rot_N_Size()
      Contract.Instance.State = ContractState.Active

      Dim tmp As Double
      tmp = Me.Mx_x
      Me.Mx_x = Me.Mn_y
      Me.Mn_y = tmp
    End Sub
  End Class
End Namespace
