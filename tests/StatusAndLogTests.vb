''' <summary>
''' Calls the status and log handlers directly in the same process. Status reports the free instance
''' count and the pool's activity string. Clearing the log drops earlier trace lines, and later
''' handler calls are still logged.
''' </summary>
Public Class StatusAndLogTests

    <Fact>
    Public Sub StatusGivesTheFreeInstancesAndTheActivityOfThePool()
        Dim lFunction As IRfcFunction = NewFunction("RS_PREC_GET_SERVER_STATUS")
        Handlers.RS_PREC_GET_SERVER_STATUS(Nothing, lFunction)
        Assert.Equal(1, Field(lFunction.GetStructure("E_S_STATE"), "CURRENT_INSTANCES"))
        Assert.Equal("00", Field(lFunction.GetStructure("E_S_STATE"), "CURRENT_ACTIVITY"))
    End Sub

    <Fact>
    Public Sub LogGivesTheLinesTracedSinceTheLastClear()
        BExTrace.WriteLine("before the clear")
        Dim lClear As IRfcFunction = NewFunction("RS_PREC_INITIALIZE_LOG")
        Handlers.RS_PREC_INITIALIZE_LOG(Nothing, lClear)
        Assert.Equal("X", lClear.GetString("E_SUBRC"))
        ' A handler call made after the clear should leave its own trace line in the log.
        Handlers.RS_PREC_GET_SERVER_STATUS(Nothing, NewFunction("RS_PREC_GET_SERVER_STATUS"))
        Dim lFunction As IRfcFunction = NewFunction("RS_PREC_GET_CURRENT_LOG")
        Handlers.RS_PREC_GET_CURRENT_LOG(Nothing, lFunction)
        Assert.Contains("RS_PREC_GET_SERVER_STATUS invoked.", lFunction.GetString("E_LOG"))
        Assert.DoesNotContain("before the clear", lFunction.GetString("E_LOG"))
    End Sub

End Class
