' Holds one PDF document's state: registered font definitions, the pages in order, and
' per-document caches that let ColorStat and PenProp share one instance per distinct key. Pages
' and font definitions add themselves through the Register overloads. CreatePDF then hands the
' whole document to PdfWriter to stream into a file.
Imports System.Collections
Imports System.Collections.Generic

Namespace PDFexport
  Public Class PdfDoc
    Friend ReadOnly Writer As PdfWriter
    ''' <summary>
    ''' Keyed by FullName; being a Hashtable, it gives no defined enumeration order for
    ''' FontDefCollection.
    ''' </summary>
    Private ReadOnly FontDefs As Hashtable ' Fontdefs by name

    ''' <summary>
    ''' Filled by ColorStat.GetColorStat_Registered and keyed by font;stroke;RGB;useStroke;useFill.
    ''' </summary>
    Friend ReadOnly ColorStatHash As Hashtable ' ColorStat by key
    Friend ReadOnly PenPropHash As Hashtable ' pens by key "stroke;color;style"
    Friend ReadOnly Cache As Hashtable
    Private ReadOnly Pages As ArrayList ' Pages in Array
    Friend ReadOnly Objects As Hashtable

    Public Creator As String
    Public Producer As String
    Public PageLayout As PageLayout
    Public PageMode As PageMode

    Public Sub New()
      Contract.Instance.State = ContractState.Active
      Me.Writer = New PdfWriter
      Me.FontDefs = New Hashtable
      Me.ColorStatHash = New Hashtable
      Me.PenPropHash = New Hashtable
      Me.Cache = New Hashtable
      Me.Pages = New ArrayList
      Me.Objects = New Hashtable
    End Sub

    Friend ReadOnly Property FontDefCollection() As IEnumerable
      Get
        Contract.Instance.State = ContractState.Active
        Return Me.FontDefs.Values
      End Get
    End Property

    Public ReadOnly Property Pages_Array() As IEnumerable
      Get
        Contract.Instance.State = ContractState.Active
        Return Me.Pages
      End Get
    End Property

    Public ReadOnly Property Page_Count() As Integer
      Get
        Contract.Instance.State = ContractState.Active
        Return Me.Pages.Count
      End Get
    End Property

    Friend Sub Register(ByVal fontDef As FontDef)
      Contract.Instance.State = ContractState.Active
      ' A second FontDef with the same FullName is rejected with PdfException, since the name is
      ' the key.
      If Me.FontDefs.Contains(fontDef.FullName) Then Throw New PdfException("FontDef " & fontDef.FullName & " already exists.")
      Me.FontDefs.Add(fontDef.FullName, fontDef)
    End Sub


    Friend Sub Register(ByVal page As Page)
      Contract.Instance.State = ContractState.Active
      ' No duplicate check here, so adding the same page twice lists it twice.
      Me.Pages.Add(page)
    End Sub


    ''' <summary>
    ''' Запис документу 
    ''' </summary>
    ''' <param name="aFname">Назва файлу</param>
    Public Sub CreatePDF(ByVal aFname As String)
      Contract.Instance.State = ContractState.Active

      ' File.Create overwrites an existing file. Finally closes the stream even when the writer
      ' throws, which can leave a partial file behind.
      Dim fs As IO.FileStream = IO.File.Create(aFname)
      Try
        Me.Writer.Create(Me, fs)
      Finally
        fs.Close()
      End Try
    End Sub

  End Class
End Namespace
