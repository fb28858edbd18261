''' <summary>
''' The start: BExPrecalcWorker.exe PROGID GWHOST GWSERVICE NAME serves the RFC functions of
''' BExPreCalcRFCServerImpl until a stop call ends the process.
''' </summary>
Module BExPrecalcWorker

    Sub Main(ByVal args As String())
        RfcServerManager.RegisterServerConfiguration(New RfcServerConfiguration(args))
        Dim lServer As RfcServer = RfcServerManager.GetServer(args(3), New Type() {GetType(BExPreCalcRFCServerImpl)}, RfcFunctionMetaDataLookUp.PrepareRfcFunctionMetaData())
        Dim lTrace As New RemoteTraceIPC()
        AddHandler BExPreCalcRFCServerImpl.clearTrace, AddressOf lTrace.clearTrace
        AddHandler BExPreCalcRFCServerImpl.stopHost, AddressOf lServer.Shutdown
        lServer.Start()
    End Sub

End Module
