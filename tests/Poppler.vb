Imports System.Diagnostics

''' <summary>
''' Reads the written PDFs back with Debian's poppler-utils.
''' </summary>
Friend Module Poppler
    Function Run(ByVal tool As String, ByVal args As String) As String
        ' No shell is used and standard output is redirected. The exit code is never checked, so a
        ' failing tool shows only as missing output.
        Dim info As New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            ' Output is read to the end before WaitForExit, so a full pipe cannot stall the tool.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Function NewFolder() As String
        ' Each call makes a new folder named by a GUID under the temp path; the folder is never
        ' deleted.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    End Function
End Module
