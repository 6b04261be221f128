' Describes a pen, with thickness in points, RGB color, and integer pen and fill styles, and lets
' equal pens share one instance per PdfDoc. GetPenProp_Registered turns the current values into a
' string key and looks it up in the document's PenPropHash. When the key is missing, it adds a
' fresh self-referencing copy. Each setter clears the cached _registered, so the next lookup
' reflects the change. Unlike in ColorStat, the setters do not reject changes on the stored copy.
Imports System.Drawing

Namespace PDFexport
  Partial Public Class PenProp
    Private ReadOnly doc As PdfDoc
    Private _stroke As Double
    Private _color As Color
    Private _penStyle As Integer
    Private _fillStyle As Integer
    ''' <summary>
    ''' Nothing until looked up or after any property change; on the stored copy it refers to
    ''' itself.
    ''' </summary>
    Private _registered As PenProp

    Public Sub New(ByVal doc As PdfDoc, ByVal stroke As Double, ByVal color As Color, ByVal penStyle As Integer, ByVal fillStyle As Integer)
      Contract.Instance.State = ContractState.Active
      Me.doc = doc
      Me._stroke = stroke
      Me._color = color
      Me._penStyle = penStyle
      Me._fillStyle = fillStyle
    End Sub

    Public Property color() As Color
      Get
        Contract.Instance.State = ContractState.Active
        Return _color
      End Get
      Set(ByVal value As Color)
        Contract.Instance.State = ContractState.Active
        _color = value
        _registered = Nothing
      End Set
    End Property

    Public Property stroke() As Double
      Get
        Contract.Instance.State = ContractState.Active
        Return _stroke
      End Get
      Set(ByVal value As Double)
        Contract.Instance.State = ContractState.Active
        _stroke = value
        _registered = Nothing
      End Set
    End Property

    Public Property strokeMm() As Double
      Get
        Contract.Instance.State = ContractState.Active
        ' Points to millimetres at 25.4/72 mm per point; stroke 2 gives about 0.706 mm.
        Return Me._stroke * 0.35277777777777775
      End Get
      Set(ByVal value As Double)
        Contract.Instance.State = ContractState.Active
        ' Routes through stroke so the cache is cleared; 0.5 mm becomes about 1.417 points.
        stroke = value * 2.8346456692913384
      End Set
    End Property

    Public Property fillStyle() As Integer
      Get
        Contract.Instance.State = ContractState.Active
        Return Me._fillStyle
      End Get
      Set(ByVal value As Integer)
        Contract.Instance.State = ContractState.Active
        Me._fillStyle = value
        Me._registered = Nothing
      End Set
    End Property

    Public Property penStyle() As Integer
      Get
        Contract.Instance.State = ContractState.Active
        Return Me._penStyle
      End Get
      Set(ByVal value As Integer)
        Contract.Instance.State = ContractState.Active
        Me._penStyle = value
        Me._registered = Nothing
      End Set
    End Property


    Friend Function GetPenProp_Registered() As PenProp
      Contract.Instance.State = ContractState.Active

      If _registered Is Nothing Then
        ' Example: stroke 0.5, color 0-0-255, penStyle 1 and fillStyle 0 give 0.500;0-0-255;1-0.
        ' Alpha is not part of the key, so colors differing only in alpha share one entry.
        Dim pid As String = _stroke.ToString("F3") & ";" & _
            _color.R & "-" & _color.G & "-" & _color.B & ";" & _penStyle & "-" & _fillStyle

        _registered = CType(doc.PenPropHash(pid), PenProp)

        If _registered Is Nothing Then
          _registered = New PenProp(doc, _stroke, _color, _penStyle, _fillStyle)
          ' The copy points to itself, so later calls on it return it without another hash lookup.
          _registered._registered = _registered
          doc.PenPropHash.Add(pid, _registered)
        End If
      End If
      Return _registered
    End Function
  End Class
End Namespace
