Namespace Global.com.sap.bi.et.BExPreCalcInstance

    ''' <summary>
    ''' The log of the precalculation server: the lines traced since the last clear.
    ''' RS_PREC_GET_CURRENT_LOG returns it and RS_PREC_INITIALIZE_LOG clears it.
    ''' </summary>
    Public Class BExTrace
        Private Shared ReadOnly psTrace As New System.Text.StringBuilder()

        Public Shared Sub WriteLine(ByVal iMessage As String)
            SyncLock psTrace
                psTrace.Append(Now.ToString("yyyy-MM-dd HH:mm:ss")).Append(" ").AppendLine(iMessage)
            End SyncLock
        End Sub

        Public Shared Sub WriteLine(ByVal iException As Exception)
            WriteLine(iException.ToString())
        End Sub

        Public Shared Sub ClearTraceString()
            SyncLock psTrace
                psTrace.Clear()
            End SyncLock
        End Sub

        Public Shared ReadOnly Property TraceString As String
            Get
                SyncLock psTrace
                    Return psTrace.ToString()
                End SyncLock
            End Get
        End Property
    End Class

End Namespace
