''' <summary>
''' The instruction for a connector trace: the environment variable BEX_NCO3_TRACE holds its level.
''' </summary>
Public Class BExPrecNCo3Trace
    Private Const cEnvVariableNCo3Trace As String = "BEX_NCO3_TRACE"

    ''' <summary>
    ''' The trace level asked for; 0, meaning no trace, when the variable is absent or no number.
    ''' </summary>
    Public Shared Function NCo3TraceEvaluation() As Integer
        Dim lLevel As Integer
        Integer.TryParse(Environment.GetEnvironmentVariable(cEnvVariableNCo3Trace), lLevel)
        Return lLevel
    End Function

    ''' <summary>
    ''' The folder that takes the connector trace files.
    ''' </summary>
    Public Shared ReadOnly Property BExTempPath As String
        Get
            Return IO.Path.GetTempPath()
        End Get
    End Property
End Class
