''' <summary>
''' Helpers for the workbook files that this process writes.
''' </summary>
Public Class BExFileUtilities

    ''' <summary>
    ''' Registers a written workbook file in the log.
    ''' </summary>
    Public Shared Sub AddFile(ByVal iFileName As String)
        BExTrace.WriteLine("File " & iFileName & " written.")
    End Sub
End Class
