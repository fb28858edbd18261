' Stand-in for the spreadsheet application, which is not to be had here. BexExcelPrecDll gets it
' from CreateObject("Excel.Application"), which finds this class by its ProgId in the assembly
' beside the executable. It keeps the bytes of the workbooks it opens and computes nothing.

<ProgId("Excel.Application")> _
Public Class Application
    Public Property Visible As Boolean
    Public ReadOnly Property Workbooks As New Workbooks

    ''' <summary>
    ''' Computes nothing.
    ''' </summary>
    Public Sub Calculate()
    End Sub

    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Public Function Open(ByVal iFileName As String) As Workbook
        Return New Workbook(iFileName)
    End Function
End Class

Public Class Workbook
    Private ReadOnly pFileName As String
    Private ReadOnly pBytes As Byte()

    Friend Sub New(ByVal iFileName As String)
        pFileName = iFileName
        pBytes = IO.File.ReadAllBytes(iFileName)
    End Sub

    Public Sub Save()
        IO.File.WriteAllBytes(pFileName, pBytes)
    End Sub

    Public Sub Close()
    End Sub
End Class
