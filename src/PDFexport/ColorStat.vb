' Describes how text or a line is painted: the font definition, thickness in points, RGB color,
' and whether to stroke and/or fill. It also makes equal descriptions share one instance per
' document. Callers build and edit a free instance, then call GetColorStat_Registered. That method
' builds a string key from the current values, looks it up in the owning PdfDoc's ColorStatHash,
' and adds a frozen copy when the key is absent. The frozen copy points to itself through
' registered, so its setters throw. Setters on a free instance instead clear the cached link, so
' the next lookup uses the new values.
Imports PDFexport
Imports System.Drawing

Namespace PDFexport
  Partial Public Class ColorStat
#Region "Fields"
    Private _fontDef As FontDef
    Private stroke As Double
    Private _useStroke As Boolean
    Private _useFill As Boolean
    Private _color As Color
    Public corner As Double
    ''' <summary>
    ''' Cached result of the last registration lookup. It is Nothing until GetColorStat_Registered
    ''' runs or after any setter, and it equals Me only on the shared copy stored in the hash.
    ''' </summary>
    Private registered As ColorStat
    Friend object_Data As Object
#End Region

#Region "Methods"
    Public Sub New(ByVal fontDef As FontDef, ByVal turk As Double, ByVal color As Color)
      Contract.Instance.State = ContractState.Active
      Me._fontDef = fontDef
      Me.stroke = turk
      Me._color = color
      ' New descriptions fill by default; stroking stays off until UseStroke is set.
      Me._useFill = True
    End Sub

    Public Property UseStroke() As Boolean
      Get
        Contract.Instance.State = ContractState.Active
        Return Me._useStroke
      End Get
      Set(ByVal value As Boolean)
        Contract.Instance.State = ContractState.Active
        ' The shared copy is read-only because other holders rely on it; a free instance drops its
        ' cached link instead, so a stale registration is never returned.
        If Me Is registered Then Throw New PdfException(PdfException.ReadOnlyObject)
        registered = Nothing
        Me._useStroke = value
      End Set
    End Property

    Public Property UseFill() As Boolean
      Get
        Contract.Instance.State = ContractState.Active
        Return Me._useFill
      End Get
      Set(ByVal value As Boolean)
        Contract.Instance.State = ContractState.Active
        If Me Is registered Then Throw New PdfException(PdfException.ReadOnlyObject)
        registered = Nothing
        Me._useFill = value
      End Set
    End Property

    Public Property color() As Color
      Get
        Contract.Instance.State = ContractState.Active
        Return Me._color
      End Get
      Set(ByVal value As Color)
        Contract.Instance.State = ContractState.Active
        If Me Is registered Then Throw New PdfException(PdfException.ReadOnlyObject)
        registered = Nothing
        Me._color = value
      End Set
    End Property

    Public Property fontDef() As FontDef
      Get
        Contract.Instance.State = ContractState.Active
        Return Me._fontDef
      End Get
      Set(ByVal value As FontDef)
        Contract.Instance.State = ContractState.Active
        If Me Is registered Then Throw New PdfException(PdfException.ReadOnlyObject)
        registered = Nothing
        Me._fontDef = value
      End Set
    End Property


    Friend Function GetColorStat_Registered() As ColorStat
      Contract.Instance.State = ContractState.Active

      If registered Is Nothing Then
        ' Example: FullName Arial, turk 1, pure red, no stroke and fill give the key
        ' Arial;1.000;255-0-0;False;True. Alpha is not in the key, and corner and object_Data are
        ' neither keyed nor copied to the shared instance.
        Dim cid As String = _fontDef.FullName & ";" & stroke.ToString("F3") & ";" & _
            _color.R & "-" & _color.G & "-" & _color.B & ";" & Me._useStroke & ";" & _useFill

        registered = CType(_fontDef.PdfDoc.ColorStatHash(cid), ColorStat)

        If registered Is Nothing Then
          registered = New ColorStat(_fontDef, turk, _color)
          registered._useStroke = Me._useStroke
          registered._useFill = Me._useFill
          ' The self-reference marks the copy as frozen for the read-only checks in every setter.
          registered.registered = registered
          _fontDef.PdfDoc.ColorStatHash.Add(cid, registered)
        End If
      End If
      Return registered
    End Function

    Public ReadOnly Property strokL() As Double
      Get
        Contract.Instance.State = ContractState.Active
        ' Example: turk 2 gives 3.6.
        Return (stroke * 1.8)
      End Get
    End Property

    Public ReadOnly Property strokLUx() As Double
      Get
        Contract.Instance.State = ContractState.Active
        ' Converts strokL from points to millimetres at 25.4/72 mm per point, so strokL 3.6 gives
        ' about 1.27.
        Return (strokL * 0.35277777777777775)
      End Get
    End Property

    ''' <summary>
    ''' Товщина лінії чи тексту в ПУНКТАХ.
    ''' </summary>
    Public Property turk() As Double
      Get
        Contract.Instance.State = ContractState.Active
        Return stroke
      End Get
      Set(ByVal value As Double)
        Contract.Instance.State = ContractState.Active
        If Me Is registered Then Throw New PdfException(PdfException.ReadOnlyObject)
        registered = Nothing
        stroke = value
      End Set
    End Property

    ''' <summary>
    ''' Товщина лінії чи тексту в МІЛІМЕТРАХ.
    ''' </summary>
    Public Property turkUx() As Double
      Get
        Contract.Instance.State = ContractState.Active
        Return stroke * 0.35277777777777775
      End Get
      Set(ByVal value As Double)
        Contract.Instance.State = ContractState.Active
        ' Goes through the turk setter, so the read-only check and cache reset still apply; 1 mm
        ' becomes about 2.835 points.
        turk = value * 2.8346456692913384
      End Set
    End Property

#End Region
  End Class
End Namespace
