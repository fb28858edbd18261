''' <summary>
''' Calls the inherited open hub handler directly: the lines go to the named file, a second call
''' appends rather than overwrites, and a path inside a missing folder sets a nonzero return code.
''' </summary>
Public Class OpenHubTests
    Inherits BExPreCalcRFCServerImpl

    <Fact>
    Public Sub TheHubLinesAreAppendedToTheFileAndAFileThatCannotBeWrittenGivesAnError()
        Dim lFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(lFolder)
        Dim lLines As New RSBO_S_CHARLINETable()
        lLines.Add(New RSBO_S_CHARLINE() With {.LINE = "A;1"})
        ' Starting at -1 shows that the handler itself set the 0 asserted below.
        Dim lSubrc As Integer = -1
        RS_PREC_OPEN_HUB(IO.Path.Combine(lFolder, "hub.csv"), lSubrc, lLines)
        RS_PREC_OPEN_HUB(IO.Path.Combine(lFolder, "hub.csv"), lSubrc, lLines)
        Assert.Equal(0, lSubrc)
        Assert.Equal(New String() {"A;1", "A;1"}, IO.File.ReadAllLines(IO.Path.Combine(lFolder, "hub.csv")))
        RS_PREC_OPEN_HUB(IO.Path.Combine(lFolder, "missing", "hub.csv"), lSubrc, lLines)
        Assert.NotEqual(0, lSubrc)
    End Sub

End Class
