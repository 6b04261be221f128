' Adds images to a document with their data shared by file name. On being added, a DocImage reuses
' the ImageData cached under its file name or builds and caches one; building loads the image
' immediately.
Imports PDFexport
Imports System.Drawing
Imports System.IO

Namespace PDFexport

Public Class fntCharMetrics
    Friend nCode As Integer
    Friend nWidth As Single
    Friend sName As String
    Friend nBLLX As Single
    Friend nBLLY As Single
    Friend nBURX As Single
    Friend nBURY As Single
    Friend arrLigs As ArrayList
End Class

Public Class DocImage
    Inherits DocObj

    Private ReadOnly fileName As String
    Friend imageData As ImageData

    Public Sub New(ByVal fileName As String)
        Me.fileName = fileName
    End Sub

    Protected Friend Overrides Sub OnAdded()
        imageData = CType(CurrentDoc.Cache(fileName), ImageData)
        If (imageData Is Nothing) Then
            imageData = New ImageData(fileName)
            ' Later DocImages naming the same file then reuse this ImageData and its loaded image.
            CurrentDoc.Cache.Add(fileName, imageData)
        End If
    End Sub
End Class

Public Class ImageData

    Private ReadOnly fileName As String

    Friend ReadOnly image As Image
    Friend ReadOnly fiImage As FileInfo
    Friend objectNumber As Integer ' object number of the image XObject in the written file

    Public Sub New(ByVal fileName As String)
        Me.fileName = fileName
        ' Loading in the constructor means a missing or unreadable file fails when the DocImage is
        ' added.
        Me.image = Image.FromFile(fileName)
        Me.fiImage = New FileInfo(fileName)
    End Sub

End Class

End Namespace
