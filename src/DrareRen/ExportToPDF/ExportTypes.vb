Namespace DrareRen.ExportToPDF
Public Class ExportToPDFException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Enum SourceTypes
    Txt
    Csv
    DataTable
    Excel
    Access
    Word
End Enum

''' <summary>
''' Fast reads the worksheet straight from the Excel file; Convert first copies every worksheet
''' into SourceTable.xls.
''' </summary>
Public Enum XlsConvertModes
    Fast
    Convert
End Enum

Friend Enum ExportPriorities
    Normal
End Enum

Friend Class LicenseModule
    Friend Shared ReadOnly Current As New LicenseModule
    Friend ExportPriority As ExportPriorities
End Class

Friend Enum GuardState
    Entered
End Enum

Friend Class Guard
    Friend Shared ReadOnly Context As New Guard
    Friend State As GuardState
End Class

Friend Enum ExportDefaults
    Mode
End Enum

Friend Class ExportState
    Friend Shared ReadOnly Current As New ExportState
    Friend Mode As ExportDefaults
End Class

''' <summary>
''' What LettersToSymbols fills; only strWord is read back.
''' </summary>
Friend Class Word
    Friend ReadOnly Name As String
    Friend BackColor, ForeColor As Color
    Friend bDebugOS, bActive As Boolean
    Friend nTickCount, nWorkingSet As Integer
    Friend strWord As String

    Friend Sub New(ByVal name As String)
        Me.Name = name
    End Sub
End Class
End Namespace
