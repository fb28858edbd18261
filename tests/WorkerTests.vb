''' <summary>
''' Starts the server assembly as a separate Mono process on a free local port and sends it one XML
''' request per TCP connection, with the element name choosing the handler. The test checks status
''' and log clearing, and that the trace file lands in the process's temp folder. It also checks
''' that a launch without an SAP GUI installation answers with an upgrade message and leaves the
''' instance free, and that the stop request ends the process.
''' </summary>
Public Class WorkerTests

    ''' <summary>
    ''' Sends one call to the worker on iPort, waiting for the worker to listen, and gives the answer.
    ''' </summary>
    Private Shared Function CallWorker(ByVal iPort As Integer, ByVal iRequest As String) As XElement
        Dim lClient As New Net.Sockets.TcpClient()
        Dim lTries As Integer = 0
        ' Retries every 100 ms up to 300 times while the worker starts listening; after that, the
        ' socket exception passes through.
        Do
            Try
                lClient.Connect(Net.IPAddress.Loopback, iPort)
            Catch ex As Net.Sockets.SocketException When lTries < 300
                lTries += 1
                Threading.Thread.Sleep(100)
            End Try
        Loop Until lClient.Connected
        Using lClient
            Dim lWriter As New IO.StreamWriter(lClient.GetStream())
            lWriter.WriteLine(iRequest)
            lWriter.Flush()
            ' Reading to the end waits until the worker closes the connection, and an empty reply,
            ' as for the stop request, becomes Nothing.
            Dim lAnswer As String = New IO.StreamReader(lClient.GetStream()).ReadToEnd()
            Return If(lAnswer = "", Nothing, XElement.Parse(lAnswer))
        End Using
    End Function

    <Fact>
    Public Sub TheWorkerServesStatusLogClearingAndLaunchWritesItsTraceAndEndsOnStop()
        ' Port 0 lets the system pick a free port, which is released again so the worker can take
        ' it.
        Dim lListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        lListener.Start()
        Dim lPort As Integer = CType(lListener.LocalEndpoint, Net.IPEndPoint).Port
        lListener.Stop()
        Dim lTemp As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(lTemp)
        Dim lStart As New ProcessStartInfo("mono", """" & GetType(BExPreCalcRFCServerImpl).Assembly.Location & """ PROGID 127.0.0.1 " & lPort & " PRECALC")
        lStart.UseShellExecute = False
        ' Points the worker's temp folder, and so its trace file, at this fresh folder.
        lStart.EnvironmentVariables("TMPDIR") = lTemp
        lStart.EnvironmentVariables("BEX_NCO3_TRACE") = "1"
        ' An empty registry: no SAP GUI installation.
        lStart.EnvironmentVariables("MONO_REGISTRY_PATH") = lTemp
        Using lWorker As Process = Process.Start(lStart)
            Try
                Dim lState As XElement = CallWorker(lPort, "<RS_PREC_GET_SERVER_STATUS/>").Element("E_S_STATE")
                Assert.Equal("1", lState.Element("CURRENT_INSTANCES").Value)
                Assert.Equal("00", lState.Element("CURRENT_ACTIVITY").Value)
                Assert.Equal("X", CallWorker(lPort, "<RS_PREC_INITIALIZE_LOG/>").Element("E_SUBRC").Value)
                Assert.Contains("RS_PREC_INITIALIZE_LOG", IO.File.ReadAllText(IO.Path.Combine(lTemp, "rfc_server.trc")))
                Dim lLaunch As XElement = CallWorker(lPort, "<RS_PREC_LAUNCH_EXCEL><SESSIONID>S1</SESSIONID></RS_PREC_LAUNCH_EXCEL>")
                Assert.Contains("You are using old version of SAP GUI. Please upgrade", _
                    String.Concat(lLaunch.Descendants("item").Select(Function(lItem) lItem.Element("MSGV1").Value & lItem.Element("MSGV2").Value)))
                Assert.Equal("1", CallWorker(lPort, "<RS_PREC_GET_SERVER_STATUS/>").Element("E_S_STATE").Element("CURRENT_INSTANCES").Value)
                Assert.Null(CallWorker(lPort, "<RS_PREC_STOP_RFC_SERVER><IDUMMY>YES</IDUMMY></RS_PREC_STOP_RFC_SERVER>"))
                ' The stop must end the worker within ten seconds; the Finally block kills it if
                ' it is still running.
                Assert.True(lWorker.WaitForExit(10000))
            Finally
                If Not lWorker.HasExited Then
                    lWorker.Kill()
                End If
            End Try
        End Using
    End Sub

End Class
