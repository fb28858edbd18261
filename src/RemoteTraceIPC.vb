Imports com.sap.bi.et.BExPreCalcInstance

' Helper Class for Remoting, to avoid the serialization of the real BExTrace class

Public Class RemoteTraceIPC
    Inherits MarshalByRefObject

    ''' <summary>
    ''' As a MarshalByRefObject this runs in the hosting process, so lines reach that process's
    ''' trace and console.
    ''' </summary>
    Public Sub addTrace(ByVal iMessage As String)
        System.Diagnostics.Trace.WriteLine(iMessage)
        Console.WriteLine(iMessage)
    End Sub

    Public Sub clearTrace()
        BExTrace.ClearTraceString()
    End Sub

End Class
