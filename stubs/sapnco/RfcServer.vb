' Stand-in for the connector library, which is not to be had here: the server part. It also stands
' in for the gateway and the calling backend. The server listens on the gateway host (loopback
' only) and on the gateway service as a port number. A caller sends one line holding an element
' named after the function, with its import parameters, structures and table rows, and gets back
' the same element holding every parameter after the call, or an EXCEPTION element with the
' message. Then the connection closes.

<AttributeUsage(AttributeTargets.Method)> _
Public Class RfcServerFunctionAttribute
    Inherits Attribute
    Public Property Name As String
End Class

Public Class RfcServerContext
End Class

Public Class RfcBaseException
    Inherits Exception

    Public Sub New(ByVal iMessage As String)
        MyBase.New(iMessage)
    End Sub
End Class

Public Class RfcDestination
    Public Property Repository As RfcCustomRepository
End Class

Public Class RfcConfigParameters
    Inherits Dictionary(Of String, String)
    Public Const Name As String = "NAME"
    Public Const GatewayHost As String = "GWHOST"
    Public Const GatewayService As String = "GWSERV"
    Public Const ProgramID As String = "PROGRAM_ID"
    Public Const Trace As String = "TRACE"
End Class

Public Class RfcTrace
    ''' <summary>
    ''' Where a server whose Trace parameter is above 0 writes its trace file.
    ''' </summary>
    Public Shared Property TraceDirectory As String = Path.GetTempPath()
End Class

Public Interface IServerConfiguration
    Function ChangeEventsSupported() As Boolean
    Event ConfigurationChanged As RfcServerManager.ConfigurationChangeHandler
    Function GetParameters(ByVal iServerName As String) As RfcConfigParameters
End Interface

Public Class RfcServerManager
    Public Delegate Sub ConfigurationChangeHandler(ByVal iServerName As String)
    Private Shared psConfiguration As IServerConfiguration

    Public Shared Sub RegisterServerConfiguration(ByVal iConfiguration As IServerConfiguration)
        psConfiguration = iConfiguration
    End Sub

    ''' <summary>
    ''' A server with the parameters of the registered configuration, serving the methods of
    ''' iHandlerTypes that carry an RfcServerFunctionAttribute.
    ''' </summary>
    Public Shared Function GetServer(ByVal iName As String, ByVal iHandlerTypes As Type(), ByVal iRepository As RfcCustomRepository) As RfcServer
        Return New RfcServer(psConfiguration.GetParameters(iName), iHandlerTypes, iRepository)
    End Function
End Class

Public Class RfcServer
    Private Const cTraceFile As String = "rfc_server.trc"
    Private ReadOnly pParameters As RfcConfigParameters
    Private ReadOnly pRepository As RfcCustomRepository
    Private ReadOnly pHandlers As New Dictionary(Of String, Action(Of RfcServerContext, IRfcFunction))
    Private ReadOnly pThreads As New List(Of Thread)
    Private pListener As TcpListener

    Friend Sub New(ByVal iParameters As RfcConfigParameters, ByVal iHandlerTypes As Type(), ByVal iRepository As RfcCustomRepository)
        pParameters = iParameters
        pRepository = iRepository
        For Each lType As Type In iHandlerTypes
            Dim lHandler As Object = Activator.CreateInstance(lType)
            For Each lMethod As MethodInfo In lType.GetMethods()
                Dim lAttribute = CType(Attribute.GetCustomAttribute(lMethod, GetType(RfcServerFunctionAttribute)), RfcServerFunctionAttribute)
                If lAttribute IsNot Nothing Then
                    pHandlers(lAttribute.Name) = CType([Delegate].CreateDelegate(GetType(Action(Of RfcServerContext, IRfcFunction)), lHandler, lMethod), Action(Of RfcServerContext, IRfcFunction))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Listens on the gateway host and service; REG_COUNT connections are served at once.
    ''' </summary>
    Public Sub Start()
        Dim lAddress As IPAddress = Dns.GetHostAddresses(pParameters(RfcConfigParameters.GatewayHost)).First(AddressOf IPAddress.IsLoopback)
        pListener = New TcpListener(lAddress, CInt(pParameters(RfcConfigParameters.GatewayService)))
        pListener.Start()
        For lCount As Integer = 1 To CInt(pParameters("REG_COUNT"))
            Dim lThread As New Thread(AddressOf Serve)
            pThreads.Add(lThread)
            lThread.Start()
        Next
    End Sub

    ''' <summary>
    ''' Stops listening and waits until the running calls are answered.
    ''' </summary>
    Public Sub Shutdown()
        pListener.Stop()
        For Each lThread As Thread In pThreads
            If lThread IsNot Thread.CurrentThread Then
                lThread.Join()
            End If
        Next
    End Sub

    Private Sub Serve()
        Do
            Dim lClient As TcpClient
            Try
                lClient = pListener.AcceptTcpClient()
            Catch ex As Exception
                ' The listener was stopped.
                Return
            End Try
            Using lClient
                Try
                    Dim lStream As NetworkStream = lClient.GetStream()
                    Dim lWriter As New StreamWriter(lStream)
                    lWriter.WriteLine(Answer(New StreamReader(lStream).ReadLine()))
                    lWriter.Flush()
                Catch ex As IOException
                    ' The caller went away.
                End Try
            End Using
        Loop
    End Sub

    Private Function Answer(ByVal iRequest As String) As String
        Dim lName As String = "RFC_ERROR"
        Dim lAnswer As XElement
        Try
            Dim lRequest As XElement = XElement.Parse(iRequest)
            lName = lRequest.Name.LocalName
            Dim lFunction As RfcFunction = CType(pRepository.GetFunctionMetadata(lName).CreateFunction(), RfcFunction)
            lFunction.FromXml(lRequest)
            pHandlers(lName)(New RfcServerContext(), lFunction)
            lAnswer = lFunction.ToXml(lName)
        Catch ex As Exception
            lAnswer = New XElement(lName, New XElement("EXCEPTION", ex.Message))
        End Try
        Dim lTraceLevel As String = Nothing
        If pParameters.TryGetValue(RfcConfigParameters.Trace, lTraceLevel) AndAlso CInt(lTraceLevel) > 0 Then
            SyncLock pThreads
                File.AppendAllText(Path.Combine(RfcTrace.TraceDirectory, cTraceFile), _
                    Now.ToString("s") & " " & lName & " " & If(lAnswer.Element("EXCEPTION")?.Value, "answered") & vbLf)
            End SyncLock
        End If
        Return lAnswer.ToString(SaveOptions.DisableFormatting)
    End Function
End Class
