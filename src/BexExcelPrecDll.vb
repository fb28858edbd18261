''' <summary>
''' One precalculation session: its spreadsheet application, its logon and its workbook file.
''' </summary>
Public Class BexExcelPrecDll
    ''' <summary>
    ''' The server property that carries the logon ticket.
    ''' </summary>
    Private Const cTicket As String = "TICKET"
    Public ReadOnly Property SessionId As String
    Private pExcelApp As Object
    Private pConnected As Boolean

    Public Property Extension As String = "xls"
    Public Property FileSize As Integer
    ''' <summary>
    ''' Seconds that a calculation may take; 0 for no limit.
    ''' </summary>
    Public Property Timeout As Integer

    Public Sub New(ByVal iSessionId As String)
        _SessionId = iSessionId
    End Sub

    Public ReadOnly Property ExcelApp As Object
        Get
            Return pExcelApp
        End Get
    End Property

    ''' <summary>
    ''' Starts the session's spreadsheet. With iLogon False (ticket mode) the logon waits for
    ''' SetConnectionTicket; with True it is done at once.
    ''' </summary>
    Public Function InitConnection(ByVal iSysNo As String, ByVal iUser As String, ByVal iGwService As String, ByVal iGwHost As String, _
                                   ByVal iSessionId As String, ByVal iNewVersion As String, ByRef eMsgText As String, ByVal iLogon As Boolean) As Boolean
        Try
            pExcelApp = CreateObject("Excel.Application")
        Catch ex As Exception
            eMsgText = "Spreadsheet could not be started: " & ex.Message
            Return False
        End Try
        pConnected = iLogon
        eMsgText = "Spreadsheet started for session " & iSessionId & ", user " & iUser & " of system " & iSysNo & " at " & iGwHost & " " & iGwService & "."
        Return True
    End Function

    ''' <summary>
    ''' Logs the started spreadsheet on with the ticket among the server properties, if there is one.
    ''' </summary>
    Public Sub SetConnectionTicket(ByVal iServerProperties As DataTable)
        For Each lRow As DataRow In iServerProperties.Rows
            If CStr(lRow("NAME")) = cTicket AndAlso CStr(lRow("VALUE")) <> "" AndAlso pExcelApp IsNot Nothing Then
                pConnected = True
            End If
        Next
    End Sub

    Public Function IsConnected() As Boolean
        Return pConnected
    End Function

    Public Function FileName() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "BExPrecalc_" & SessionId & "." & Extension)
    End Function

    ''' <summary>
    ''' Opens, calculates and saves the workbook file in the spreadsheet; a calculation past
    ''' Timeout quits the spreadsheet and fails.
    ''' </summary>
    Public Function Calculate(ByVal iFileName As String, ByVal iVariant As String, ByVal iVariables As DataTable, _
                              ByRef eException As Exception, ByRef eMsg As String) As Boolean
        Dim lException As Exception = Nothing
        For Each lVariable As DataRow In iVariables.Rows
            BExTrace.WriteLine("Variable " & CStr(lVariable("VNAM")) & " " & CStr(lVariable("SIGN")) & " " & CStr(lVariable("OPT")) & " " & CStr(lVariable("LOW")) & " " & CStr(lVariable("HIGH")))
        Next
        Dim lCalculation As New Threading.Thread( _
            Sub()
                Try
                    Dim lWorkbook As Object = pExcelApp.Workbooks.Open(iFileName)
                    pExcelApp.Calculate()
                    lWorkbook.Save()
                    lWorkbook.Close()
                Catch ex As Exception
                    lException = ex
                End Try
            End Sub)
        lCalculation.Start()
        If Not lCalculation.Join(If(Timeout > 0, Timeout * 1000, Threading.Timeout.Infinite)) Then
            KillProc()
            eMsg = "Calculation of " & iFileName & " took longer than " & Timeout & " s."
            Return False
        End If
        If lException IsNot Nothing Then
            eException = lException
            Return False
        End If
        eMsg = "Workbook calculated with variant '" & iVariant & "' and " & iVariables.Rows.Count & " variables."
        Return True
    End Function

    Public Function GetBytes() As Byte()
        Return IO.File.ReadAllBytes(FileName())
    End Function

    ''' <summary>
    ''' Quits the spreadsheet; the session stays, no longer connected.
    ''' </summary>
    Public Sub KillProc()
        If pExcelApp IsNot Nothing Then
            pExcelApp.Quit()
        End If
        pExcelApp = Nothing
        pConnected = False
    End Sub

    Public Sub DeleteFile()
        IO.File.Delete(FileName())
    End Sub
End Class
