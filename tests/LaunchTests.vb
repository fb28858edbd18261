''' <summary>
''' These need the SAP GUI stand-in of stubs/sapgui/install.sh; the worker test launches without it.
''' </summary>
Public Class LaunchTests

    <Fact>
    Public Sub ALaunchStartsTheSessionsSpreadsheetAndPassesTheConnection()
        Dim lSession As String = Guid.NewGuid().ToString("N")
        Assert.Contains("Connection passed", Messages(Launch(lSession)))
        ' The precalculation without a ticket releases the session again.
        Dim lFunction As IRfcFunction = Precalculate("RS_PREC_PRECALCULATE", lSession, New Byte(99) {}, "")
        Assert.Contains("not connected.", Messages(lFunction))
    End Sub

End Class
