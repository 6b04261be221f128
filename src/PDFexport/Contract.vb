Namespace PDFexport
  Friend Enum ContractState
    Active
  End Enum

  ''' <summary>
  ''' The library's state, set at the start of every member.
  ''' </summary>
  Friend Class Contract
    Friend Shared ReadOnly Instance As New Contract
    Friend State As ContractState
  End Class

  Public Class PdfException
    Inherits Exception

    Public Const ReadOnlyObject As String = "The object is registered in the document and cannot be changed."

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
  End Class
End Namespace
