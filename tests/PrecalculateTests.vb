''' <summary>
''' These need the SAP GUI stand-in of stubs/sapgui/install.sh.
''' </summary>
Public Class PrecalculateTests

    ''' <summary>
    ''' Reads the pool's free instance count through the status handler, the same way a client
    ''' would, so a test can check that a session was released.
    ''' </summary>
    Private Shared Function FreeInstances() As Integer
        Dim lFunction As IRfcFunction = NewFunction("RS_PREC_GET_SERVER_STATUS")
        Handlers.RS_PREC_GET_SERVER_STATUS(Nothing, lFunction)
        Return CInt(Field(lFunction.GetStructure("E_S_STATE"), "CURRENT_INSTANCES"))
    End Function

    <Theory>
    <InlineData("RS_PREC_PRECALCULATE")>
    <InlineData("RS_PREC_PRECALCULATE_740")>
    Public Sub APrecalculationReturnsTheSavedWorkbookAndReleasesTheSession(ByVal iName As String)
        Dim lSession As String = Guid.NewGuid().ToString("N")
        ' Three rows of 2886 bytes; with a file size of 6000, the last row carries only 6000 - 2 *
        ' 2886 = 228 counted bytes.
        Dim lWorkbook(3 * 2886 - 1) As Byte
        ' A fixed seed gives the same content on every run.
        Call New Random(7).NextBytes(lWorkbook)
        Launch(lSession)
        Dim lFunction As IRfcFunction = Precalculate(iName, lSession, lWorkbook, "ticket", 6000)

        Dim lBin As IRfcTable = lFunction.GetTable("C_T_BIN_FILE")
        Dim lLengths As List(Of Object) = Column(lBin, "CLUSTR")
        Assert.Equal(New Object() {2886S, 2886S, 228S}, lLengths)
        ' Cuts each row's data to its length and joins the rows, so only the counted bytes are
        ' compared with the start of the input.
        Dim lBytes As IEnumerable(Of Byte) = Column(lBin, "CLUSTD").Zip(lLengths, Function(lData, lLength) CType(lData, Byte()).Take(CInt(lLength))).SelectMany(Function(lRow) lRow)
        Assert.Equal(lWorkbook.Take(6000), lBytes)
        Dim lProperties As IRfcTable = lFunction.GetTable("I_T_WORKBOOKPROPERTIES")
        Assert.Equal("6000", Column(lProperties, "VALUE")(Column(lProperties, "NAME").IndexOf("FILE_SIZE_NEW")))
        Assert.Contains("Workbook calculated with variant '0000' and 1 variables.", Messages(lFunction))
        ' The temporary workbook file named after the session must be gone once the handler
        ' returns.
        Assert.False(IO.File.Exists(IO.Path.Combine(IO.Path.GetTempPath(), "BExPrecalc_" & lSession & ".xlsx")))
        Assert.Equal(1, FreeInstances())
    End Sub

    <Theory>
    <InlineData("RS_PREC_PRECALCULATE")>
    <InlineData("RS_PREC_PRECALCULATE_740")>
    Public Sub ASessionNeverLaunchedGivesAnErrorAndNoWorkbookAndLeavesTheLogonFree(ByVal iName As String)
        ' This session was never launched, so the call must fail before any workbook comes back.
        Dim lFunction As IRfcFunction = Precalculate(iName, Guid.NewGuid().ToString("N"), New Byte(99) {}, "ticket")
        Assert.Contains("E", Column(lFunction.GetTable("E_T_MESSAGE"), "MSGTY"))
        Assert.Equal(0, lFunction.GetTable("C_T_BIN_FILE").RowCount)
        Assert.Equal(1, FreeInstances())
        ' The next precalculation gets the logon and ends.
        Dim lSession As String = Guid.NewGuid().ToString("N")
        Launch(lSession)
        ' The 20-second limit makes a handler left waiting for the logon fail the test instead of
        ' hanging it.
        Assert.True(Task.Run(Function() Precalculate(iName, lSession, New Byte(99) {}, "ticket")).Wait(20000))
    End Sub

    <Fact>
    Public Sub AStopQuitsThePooledSpreadsheetsAndKeepsTheSessions()
        Dim lSession As String = Guid.NewGuid().ToString("N")
        Launch(lSession)
        ' After the stop the session can no longer reach a spreadsheet, so the precalculation
        ' reports no connection and the slot is freed.
        Handlers.DoStop()
        Dim lFunction As IRfcFunction = Precalculate("RS_PREC_PRECALCULATE", lSession, New Byte(99) {}, "ticket")
        Assert.Contains("not connected.", Messages(lFunction))
        Assert.Equal(1, FreeInstances())
    End Sub

End Class
