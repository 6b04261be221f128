Namespace PDFexport
  Public Class Page
    Inherits Contour
    Friend ReadOnly PdfDoc As PdfDoc
    Friend object_Data As Object

    ''' <summary>
    ''' Swaps the two values in place; calling it twice restores them.
    ''' </summary>
    Public Sub Rot_N_Size()
      Contract.Instance.State = ContractState.Active

      Dim tmp As Double
      tmp = Me.Mx_x
      Me.Mx_x = Me.Mn_y
      Me.Mn_y = tmp
    End Sub
  End Class
End Namespace
