' Exposes RFC server functions that a remote system calls to precalculate workbooks on this
' machine. A precalculation request writes the uploaded binary rows to a file, has the pooled
' per-session instance calculate it, and returns the result re-split into fixed-size rows plus a
' message table. RS_PREC_LAUNCH_EXCEL must run first for a session, because it adds the session id
' to the shared psInstances pool and initialises its connection. Both precalculate handlers then
' look the session up by id and finish by calling LeaveRS_PREC_PRECALULATE, which kills the
' instance's process, deletes its file and releases the slot. Handler threads share the pool and
' the flags psInUse, psLockedInstance and pVisibleState; when the entry executable is
' BExPrecalcWorker.exe, finishing a session also stops the whole process.
Imports System
Imports System.Text
Imports sapnco.utils
Imports SAP.Middleware.Connector
Imports System.IO
Imports com.sap.v2c
''' <summary>
''' Handler methods are instance members but work only on Shared fields, so every server object and
''' every RFC thread sees the same pool and the same flags.
''' </summary>
Public Class BExPreCalcRFCServerImpl
#Region "Constants"
    ''' <summary>
    ''' Passed to the BExInstances constructor that creates the shared psInstances pool.
    ''' </summary>
    Private Const cMaxServers As Integer = 1
    ''' <summary>
    ''' RS_PREC_INITIALIZE_LOG returns these in RSBOOL.BOOL: "X" for success, the empty string for
    ''' failure.
    ''' </summary>
    Private Const cTrue As String = "X"
    Private Const cFalse As String = ""

    Private Const cEnvVariableInfoProviderFolder As String = "BW_FILEPROV_FOLDER"

    Private Shared psCouunt As Integer
    Private pCount As Integer
    ''' <summary>
    ''' Written to MSGID by StringToMessage and ExceptionToMessage for every message they build.
    ''' </summary>
    Private Const cPrecalc As String = "RSRPREC"
    ''' <summary>
    ''' MSGNO of the single header message ExceptionToMessage adds before the exception text lines.
    ''' </summary>
    Private Const cMSGNOUnhandledException As String = "001"
    ''' <summary>
    ''' MSGNO used for plain text lines, including each line of an exception's text.
    ''' </summary>
    Private Const cMSGNOGenericMessage As String = "002"
    ''' <summary>
    ''' Byte length of each CLUSTD row built by FillRSRWBSTORE, and the value CLUSTR gets for full
    ''' rows.
    ''' </summary>
    Private Const cSizeClustd As Integer = 2886
    Private Const cObjversActive As String = "A"
    ''' <summary>
    ''' Name of an operating-system semaphore, so ticket setting is serialised across every process
    ''' that opens a semaphore with this name, not only across threads here.
    ''' </summary>
    Private Const cLocker As String = "LockLogon"
#End Region

    ' Threadsave pool


    Private Shared psInstances As New BExInstances(cMaxServers)
#Region "Nested types"
    Public Delegate Sub HostStop(ByVal iInstance As BExPreCalcRFCServerImpl)
    ''' <summary>
    ''' Raised by RS_PREC_INITIALIZE_LOG inside the worker process instead of clearing the trace
    ''' directly, so a subscribed host does the clearing.
    ''' </summary>
    Public Shared Event clearTrace()
    ''' <summary>
    ''' Raised by killMeAsync right before its 20-second wait and the forced process kill.
    ''' </summary>
    Public Shared Event stopHost()

#End Region
    Private Shared LockMe As String = "LockME"
    ''' <summary>
    ''' Used only as the SyncLock object guarding pscount.
    ''' </summary>
    Private Shared psThreadCountString As String = "LockThreadCountString"
    ''' <summary>
    ''' Next number to hand out as a thread name; starts at 0.
    ''' </summary>
    Private Shared pscount As Integer
    ''' <summary>
    ''' Gives each RFC thread a stable name for traces. The first call on an unnamed thread (VB
    ''' compares Nothing equal to "") sets the name to the counter and increments it, so the first
    ''' two threads become "0" and "1". The emptiness check runs outside the lock because only the
    ''' current thread names itself; the lock just keeps two threads from taking the same number.
    ''' </summary>
    Private Shared ReadOnly Property ThreadName() As String
        Get
            If System.Threading.Thread.CurrentThread.Name = "" Then
                SyncLock psThreadCountString
                    System.Threading.Thread.CurrentThread.Name = pscount.ToString
                    pscount = pscount + 1
                End SyncLock
            End If
            Return System.Threading.Thread.CurrentThread.Name
        End Get
    End Property
    ''' <summary>
    ''' Writes the CLUSTD arrays of all rows, in order, to a new file. A non-zero iFileSize caps the
    ''' output at that many bytes, which drops the zero padding FillRSRWBSTORE leaves in a final
    ''' row. The file must not exist yet.
    ''' </summary>
    Friend Shared Sub PersistWorkbook(ByVal iFilename As String, ByVal I_T_BIN As RSRWBSTORETable, Optional ByVal iExtension As String = "xls", Optional ByVal iFileSize As Integer = 0)
        ' An existing file is traced and rejected with an exception, which the precalculate
        ' handlers catch and report.
        If IO.File.Exists(iFilename) Then
            BExTrace.WriteLine("File " & iFilename & " already exists.")
            Throw New Exception("File already exsist!")
        End If
        Dim fs As FileStream = New FileStream(iFilename, FileMode.CreateNew)
        Dim writer As New BinaryWriter(fs)
        Dim lRow As RSRWBSTORE
        ' Counts down the bytes still allowed. With iFileSize 6000 and 2886-byte rows, rows 1 and
        ' 2 go out whole (6000 to 3114 to 228), row 3 writes only 228 bytes, and total_size drops
        ' to -2658.
        Dim total_size = iFileSize
        For Each lRow In I_T_BIN
            If (iFileSize <> 0) Then
                If total_size < lRow.CLUSTD.Length Then
                    ' Once total_size is zero or negative this loop runs no times, so later rows
                    ' add nothing.
                    For index = 0 To total_size - 1
                        writer.Write(lRow.CLUSTD(index))
                    Next
                Else
                    writer.Write(lRow.CLUSTD)
                End If
                total_size = total_size - lRow.CLUSTD.Length
            Else
                writer.Write(lRow.CLUSTD)
            End If
        Next
        ' Closing the writer flushes its buffered bytes before the file is registered and checked
        ' below.
        writer.Close()
        fs.Close()
        BExFileUtilities.AddFile(iFilename)
        ' A missing file is only traced here; the caller carries on.
        If Not IO.File.Exists(iFilename) Then
            BExTrace.WriteLine("Failed to persist " & iFilename)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds E_T_BIN from a byte array, replacing its previous rows. The table must hold at
    ''' least one row on entry, because the WORKBOOKID of its first row is read before clearing and
    ''' stamped on every new row.
    ''' </summary>
    Private Shared Sub FillRSRWBSTORE(ByRef iBytes As Byte(), ByRef E_T_BIN As RSRWBSTORETable)
        Dim index As Integer
        Dim lRow As RSRWBSTORE
        index = 0
        Dim workbookid As String
        workbookid = E_T_BIN(0).WORKBOOKID
        If (E_T_BIN Is Nothing) Then
            E_T_BIN = New RSRWBSTORETable()
        Else
            E_T_BIN.Clear()
        End If
        ' Splits the bytes into rows of cSizeClustd bytes each. For 6000 bytes, rows 1 and 2 take
        ' 2886 bytes each. Row 3 takes the last 228 bytes, is zero-padded to 2886 and gets CLUSTR
        ' 228. An empty array leaves the table empty.
        While ((index * cSizeClustd) < iBytes.Length)
            lRow = New RSRWBSTORE()
            ' LINENUMBER is 1-based, in byte order.
            lRow.LINENUMBER = index + 1
            lRow.CLUSTR = cSizeClustd
            ' Allocates cSizeClustd zeroed bytes (indexes 0 to 2885), so a short final row keeps
            ' zeros after its data.
            ReDim lRow.CLUSTD(cSizeClustd - 1)
            lRow.OBJVERS = cObjversActive
            ' A row is copied in full only when bytes remain after it. If the length is an exact
            ' multiple, the final row also takes the Else branch, so 5772 bytes end with a row
            ' whose CLUSTR is 2886.
            If (iBytes.Length - ((index + 1) * cSizeClustd) > 0) Then
                Buffer.BlockCopy(iBytes, index * cSizeClustd, lRow.CLUSTD, 0, cSizeClustd)
            Else
                Buffer.BlockCopy(iBytes, index * cSizeClustd, lRow.CLUSTD, 0, iBytes.Length - (index * cSizeClustd))
                ' CLUSTR of the last row holds its real byte count, 1 to 2886.
                lRow.CLUSTR = CShort(iBytes.Length - (index * cSizeClustd))
            End If
            lRow.WORKBOOKID = workbookid
            E_T_BIN.Add(lRow)
            index = index + 1
        End While
    End Sub

    ''' <summary>
    ''' Reports pool capacity and activity to the caller. Exceptions are only traced, and E_S_STATE
    ''' is still written after the Try, possibly with Nothing if the failure came before the
    ''' structure was created.
    ''' </summary>
    <RfcServerFunctionAttribute(Name:="RS_PREC_GET_SERVER_STATUS")> _
    Public Sub RS_PREC_GET_SERVER_STATUS(ByVal iServerContext As RfcServerContext, ByVal iRfcFunction As IRfcFunction)
        Dim lReturnStructure As RSR_S_PREC_STATE = Nothing
        Try
            BExTrace.WriteLine("RS_PREC_GET_SERVER_STATUS invoked.")
            ' The entry assembly's file name tells apart the worker process from other hosts of
            ' this class.
            Dim FileName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly.Location())
            lReturnStructure = New RSR_S_PREC_STATE()
            lReturnStructure.CURRENT_INSTANCES = psInstances.getFreeInstances
            lReturnStructure.CURRENT_ACTIVITY = psInstances.getState
            BExTrace.WriteLine("RS_PREC_GET_SERVER_STATUS finished")
            ' The worker process reports busy with 0 instances once a launch has succeeded
            ' (psInUse) or a session has been left (psLockedInstance), whatever the pool says.
            If psLockedInstance Or (FileName = "BExPrecalcWorker.exe" And psInUse = True) Then
                lReturnStructure.CURRENT_ACTIVITY = "01" ' busy
                lReturnStructure.CURRENT_INSTANCES = 0
            End If
        Catch ex As Exception
            BExTrace.WriteLine(ex)
        End Try
        Nco3Support.FillImportSapStructure(iRfcFunction, "E_S_STATE", GetType(RSR_S_PREC_STATE), lReturnStructure)
    End Sub
    ''' <summary>
    ''' Appends each LINE of I_T_DATA to I_FILENAME as a text line. It has no RFC attribute, unlike
    ''' the handlers around it.
    ''' </summary>
    Protected Sub RS_PREC_OPEN_HUB(ByVal I_FILENAME As String, ByRef E_SUBRC As Integer, ByRef I_T_DATA As RSBO_S_CHARLINETable)
        Dim lStreamWriter As StreamWriter
        Dim lLine As RSBO_S_CHARLINE
        ' Errors are traced and set E_SUBRC to 1.
        Try
            ' any other value but 0 means an error
            E_SUBRC = 0
            Console.WriteLine("RSBO_OPEN_HUB Start of writing File " & I_FILENAME.ToString)
            Try
                ' The append constructor creates the file if needed; only if it throws is a second
                ' attempt made in overwrite mode.
                lStreamWriter = New StreamWriter(I_FILENAME, True)
            Catch ex As Exception
                lStreamWriter = New StreamWriter(I_FILENAME, False)
            End Try
            For Each lLine In I_T_DATA
                lStreamWriter.WriteLine(lLine.LINE.ToString)
            Next
            lStreamWriter.Close()
        Catch ex As Exception
            BExTrace.WriteLine(ex)
            E_SUBRC = 1
        End Try
    End Sub

    ''' <summary>
    ''' Reads the connection parameters, registers SESSIONID in the pool and initialises that
    ''' instance's connection. Every outcome is appended to the caller's E_T_MESSAGE table, which is
    ''' written back at the end.
    ''' </summary>
    <RfcServerFunctionAttribute(Name:="RS_PREC_LAUNCH_EXCEL")> _
    Public Sub RS_PREC_LAUNCH_EXCEL(ByVal iServerContext As RfcServerContext, ByVal iRfcFunction As IRfcFunction)
        Dim lConnectionSuccess As Boolean
        Dim gwHost As String = iRfcFunction.GetString("GWHOST")
        Dim gwService As String = iRfcFunction.GetString("GWSERVICE")
        Dim JobName As String = iRfcFunction.GetString("JOBNAME")
        Dim newversion As String = iRfcFunction.GetString("NEWVERSION")
        Dim sessionid As String = iRfcFunction.GetString("SESSIONID")
        Dim sysno As String = iRfcFunction.GetString("SYSNO")
        Dim user As String = iRfcFunction.GetString("USER")
        Dim E_T_MESSAGE As New BICS_PROV_T_MESSAGE
        ' Loads rows the caller already put in E_T_MESSAGE, the same helper that loads
        ' C_T_BIN_FILE before it is written to disk, so new messages are appended after them.
        Nco3Support.FillExportSapTable(iRfcFunction, "E_T_MESSAGE", GetType(BICS_PROV_MESSAGE), E_T_MESSAGE)
        Try
            BExTrace.WriteLine("RS_PREC_LAUNCH_EXCEL invoked in thread " + ThreadName + " and job '" + JobName + "'.")
            If E_T_MESSAGE Is Nothing Then
                E_T_MESSAGE = New BICS_PROV_T_MESSAGE
            End If
            ' The session enters the pool before the GUI check and leaves it again when the
            ' check fails.
            psInstances.Add(sessionid)
            Dim lIsTicketConnectionMode As Boolean
            ' False means the GUI version check failed; the check has already appended its error
            ' message.
            lIsTicketConnectionMode = IsTicketConnectionMode(E_T_MESSAGE)
            ' Leaving the Try here still copies E_T_MESSAGE back to the caller at the end, with
            ' the error added by the check.
            If Not lIsTicketConnectionMode Then
                psInstances.Release(sessionid)
                Exit Try
            End If
            Dim msgText As String = ""
            ' Reached only in ticket mode, so this branch is the one taken: InitConnection gets
            ' False as its last argument and an informational message (MSGV1 "720", MSGNO "723")
            ' follows.
            If lIsTicketConnectionMode Then
                BExTrace.WriteLine("InitConnection(720) in thread " + ThreadName)
                lConnectionSuccess = psInstances.Item(sessionid).InitConnection(sysno _
                                                    , user, gwService, gwHost, sessionid, newversion, msgText, False)
                BExTrace.WriteLine("EndOfInitConnection(720) in thread " + ThreadName)
                StringToMessage("720", E_T_MESSAGE, "I", cPrecalc, "723")
            Else
                BExTrace.WriteLine("InitConnection in thread " + ThreadName)
                lConnectionSuccess = psInstances.Item(sessionid).InitConnection(sysno _
                                                    , user, gwService, gwHost, sessionid, newversion, msgText, True)
                BExTrace.WriteLine("EndOfInitConnection in thread " + ThreadName)
            End If
            ' Non-empty msgText is reported as a success message followed by the executing
            ' assembly's file version, or as an error when the connection failed.
            If msgText <> "" Then
                If lConnectionSuccess Then
                    StringToMessage(msgText, E_T_MESSAGE, "S", _
                        cPrecalc, _
                        cMSGNOGenericMessage)
                    StringToMessage("Version: " & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion, E_T_MESSAGE, "S", _
                       cPrecalc, _
                       cMSGNOGenericMessage)
                Else
                    StringToMessage(msgText, E_T_MESSAGE, "E", _
                        cPrecalc, _
                        cMSGNOGenericMessage)
                End If

            End If

        Catch ex As Exception
            ' A failure while converting the exception is traced with both exceptions instead of
            ' escaping the handler.
            Try
                ExceptionToMessage(ex, E_T_MESSAGE)
            Catch ex2 As Exception
                BExTrace.WriteLine(ex)
                BExTrace.WriteLine(ex2)
            End Try
        End Try
        ' lConnectionSuccess is False unless InitConnection returned True, so the early exit and
        ' any exception both end in "Connection not passed". Setting psInUse makes the worker
        ' process report itself busy from now on.
        If lConnectionSuccess Then
            psInUse = True
            StringToMessage("Connection passed", E_T_MESSAGE, "S", _
                cPrecalc, _
                cMSGNOGenericMessage)
        Else
            StringToMessage("Connection not passed", E_T_MESSAGE, "E", _
                cPrecalc, _
                cMSGNOGenericMessage)
        End If
        BExTrace.WriteLine("RS_PREC_LAUNCH_EXCEL finished")
        ' Runs outside the Try, so the message table is written back on every path.
        Nco3Support.FillImportSapTable(iRfcFunction, "E_T_MESSAGE", GetType(BICS_PROV_MESSAGE), E_T_MESSAGE)
    End Sub
    ''' <summary>
    ''' Clears the trace log and returns "X" on success or "" on failure in parameter 0.
    ''' </summary>
    <RfcServerFunctionAttribute(Name:="RS_PREC_INITIALIZE_LOG")> _
    Public Sub RS_PREC_INITIALIZE_LOG(ByVal iServerContext As RfcServerContext, ByVal iRfcFunction As IRfcFunction)
        Dim lReturnValue As New RSBOOL
        Try
            If IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly.Location()) = "BExPrecalcWorker.exe" Then
                ' Inside the worker process the clearing is left to whoever handles clearTrace.
                RaiseEvent clearTrace()
            Else
                BExTrace.ClearTraceString()
            End If
            lReturnValue.BOOL = cTrue
        Catch ex As Exception
            BExTrace.WriteLine(ex)
            lReturnValue.BOOL = cFalse
        End Try
        iRfcFunction.SetValue(0, lReturnValue.BOOL)
    End Sub

    ''' <summary>
    ''' Returns the current trace text in parameter 0, or the empty string if reading it fails.
    ''' </summary>
    <RfcServerFunctionAttribute(Name:="RS_PREC_GET_CURRENT_LOG")> _
    Public Sub RS_PREC_GET_CURRENT_LOG(ByVal iServerContext As RfcServerContext, ByVal iRfcFunction As IRfcFunction)
        Dim lReturnValue As String = String.Empty
        Try
            lReturnValue = BExTrace.TraceString
        Catch ex As Exception
            BExTrace.WriteLine(ex)
        End Try
        iRfcFunction.SetValue(0, lReturnValue)
    End Sub

    ''' <summary>
    ''' With IDUMMY "YES" the process is killed at once, without releasing sessions or deleting
    ''' files. Otherwise, only inside the worker process, the session at pool position 0 goes
    ''' through the normal leave path, which also schedules the process kill; its messages go only
    ''' to the trace.
    ''' </summary>
    <RfcServerFunctionAttribute(Name:="RS_PREC_STOP_RFC_SERVER")> _
    Public Sub RS_PREC_STOP_RFC_SERVER(ByVal iServerContext As RfcServerContext, _
        ByVal iRfcFunction As IRfcFunction)
        If iRfcFunction.GetString("IDUMMY").Equals("YES") Then
            Diagnostics.Process.GetCurrentProcess.Kill()
        Else
            Dim lMessages = New BICS_PROV_T_MESSAGE()
            Dim FileName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly.Location())
            If FileName = "BExPrecalcWorker.exe" Then
                Dim lSession As String = psInstances.Item(0)
                LeaveRS_PREC_PRECALULATE(lSession, lMessages)
                For Each Msg As BICS_PROV_MESSAGE In lMessages
                    BExTrace.WriteLine(Msg.MSGTY & "  " & Msg.MSGID & "  " & Msg.MSGNO & "  " & Msg.MSGV1 & "  " & Msg.MSGV2 & "  " & Msg.MSGV3 & "  " & Msg.MSGV4 & "  " & Msg.TEXT & ControlChars.CrLf)
                Next
            End If
        End If
    End Sub

#Region "Callback-Function"
    '';\brief Calculation
    '';\details Calculation will be done
    '';
    '';Do the calculation of the transient workbook including
    '';global filters. Format and Layout will not be included into the result:
    ''BAPI-Function:
    'I_JOBNAME IMPORTING Type  BI_PROVIDER.REQUESTNAME
    'I_REQUESTEDTYPE IMPORTING Type  STRING
    'I_SESSIONID IMPORTING Type  CHAR32
    'I_TRANSPRINTER IMPORTING Type  RSPRINTLIST
    'I_VARIANT IMPORTING Type  RSTOOLS.TT_REVAR
    '
    'C_T_BIN_FILE EXPORTING Type  W3MIME
    'E_T_MESSAGE EXPORTING Type  BICS_PROV_T_MESSAGE
    'I_T_SERVERPROPERTIES EXPORTING Type  W3QUERY_T
    'I_T_VAR EXPORTING Type  RRX_X_VAR_T
    'I_T_WORKBOOKPROPERTIES EXPORTING Type  W3QUERY_T

    <RfcServerFunctionAttribute(Name:="RS_PREC_PRECALCULATE")> _
    Public Sub RS_PREC_PRECALCULATE(ByVal iServerContext As RfcServerContext, ByVal iRfcFunction As IRfcFunction)
        ' Handles one precalculation: load the tables, set the connection ticket, apply workbook
        ' properties, write the upload to the session's file, calculate, then split the result
        ' into rows and always run LeaveRS_PREC_PRECALULATE before writing every table back. The
        ' session must already be in the pool from RS_PREC_LAUNCH_EXCEL.
        Dim I_JOBNAME As String
        Dim I_REQUESTEDTYPE As String
        Dim I_SESSIONID As String
        Dim I_TRANSPRINTER As String
        Dim I_VARIANT As String
        Dim C_T_BIN_FILE As RSRWBSTORETable
        Dim E_T_MESSAGE As BICS_PROV_T_MESSAGE

        Dim I_T_SERVERPROPERTIES As RRX_T_W3QUERY
        Dim I_T_VAR As RSR_PREC_T_VAR
        Dim I_T_WORKBOOKPROPERTIES As RRX_T_W3QUERY

        I_JOBNAME = iRfcFunction.GetString("I_JOBNAME")
        I_REQUESTEDTYPE = iRfcFunction.GetString("I_REQUESTEDTYPE")
        I_SESSIONID = iRfcFunction.GetString("I_SESSIONID")
        I_TRANSPRINTER = iRfcFunction.GetString("I_TRANSPRINTER")
        I_VARIANT = iRfcFunction.GetString("I_VARIANT")
        C_T_BIN_FILE = New RSRWBSTORETable
        E_T_MESSAGE = New BICS_PROV_T_MESSAGE
        I_T_SERVERPROPERTIES = New RRX_T_W3QUERY
        I_T_VAR = New RSR_PREC_T_VAR
        I_T_WORKBOOKPROPERTIES = New RRX_T_W3QUERY
        ' These loads run before the Try, so an exception here leaves the handler before
        ' LeaveRS_PREC_PRECALULATE runs; the _740 handler performs them inside its Try.
        Nco3Support.FillExportSapTable(iRfcFunction, "C_T_BIN_FILE", GetType(RSRWBSTORE), C_T_BIN_FILE)
        Nco3Support.FillExportSapTable(iRfcFunction, "E_T_MESSAGE", GetType(BICS_PROV_MESSAGE), E_T_MESSAGE)
        Nco3Support.FillExportSapTable(iRfcFunction, "I_T_SERVERPROPERTIES", GetType(RRX_S_W3QUERY), I_T_SERVERPROPERTIES)
        Nco3Support.FillExportSapTable(iRfcFunction, "I_T_VAR", GetType(RRX_VAR), I_T_VAR)
        Nco3Support.FillExportSapTable(iRfcFunction, "I_T_WORKBOOKPROPERTIES", GetType(RRX_S_W3QUERY), I_T_WORKBOOKPROPERTIES)
        Try
            BExTrace.WriteLine("Calculation Request " + I_SESSIONID + " received for job '" + I_JOBNAME + "'.")
            Dim lIsTicketConnectionMode = IsTicketConnectionMode(E_T_MESSAGE)
            If lIsTicketConnectionMode Then
                Dim lsem As System.Threading.Semaphore
                ' Initial count 1 and maximum 1 make the named semaphore a lock; the Finally
                ' releases it and closes this handle even when SetConnectionTicket throws.
                lsem = New System.Threading.Semaphore(1, 1, cLocker)
                lsem.WaitOne()
                Try
                    BExTrace.WriteLine("Entering the semaphore ")
                    psInstances.Item(I_SESSIONID).SetConnectionTicket(I_T_SERVERPROPERTIES.ToADODataTable(iRfcFunction.GetTable("I_T_SERVERPROPERTIES")))
                    BExTrace.WriteLine("Exiting the semaphore ")
                Finally
                    lsem.Release()
                    lsem.Close()
                End Try
            End If
            If (E_T_MESSAGE Is Nothing) Then
                E_T_MESSAGE = New BICS_PROV_T_MESSAGE
            End If
            ' Only FILE_EXTENSION, FILE_SIZE and TIMEOUT are applied; other names are ignored. A
            ' non-numeric size or timeout makes CInt throw, and the outer Catch reports it and
            ' returns no binary rows.
            For Each lWorkbookProperty As RRX_S_W3QUERY In I_T_WORKBOOKPROPERTIES
                Select Case lWorkbookProperty.NAME
                    Case "FILE_EXTENSION"
                        psInstances.Item(I_SESSIONID).Extension = lWorkbookProperty.VALUE
                    Case "FILE_SIZE"
                        psInstances.Item(I_SESSIONID).FileSize = CInt(lWorkbookProperty.VALUE)
                    Case "TIMEOUT"
                        psInstances.Item(I_SESSIONID).Timeout = CInt(lWorkbookProperty.VALUE)
                End Select
            Next
            ' Writes the uploaded rows to the session's file, capped at FILE_SIZE bytes when that
            ' property was non-zero; an existing file throws.
            PersistWorkbook(psInstances.Item(I_SESSIONID).FileName(), C_T_BIN_FILE, psInstances.Item(I_SESSIONID).Extension, psInstances.Item(I_SESSIONID).FileSize)
            If Not lIsTicketConnectionMode Then
                ' Waits up to about 31 seconds for the connection, logging each second.
                EnsureConnection(I_SESSIONID, E_T_MESSAGE)
            End If
            If Not psInstances.Item(I_SESSIONID).IsConnected() Then
                ' Setting the table to Nothing makes the write-back leave C_T_BIN_FILE empty.
                C_T_BIN_FILE.Clear()
                C_T_BIN_FILE = Nothing
                StringToMessage( _
                    "Precalculation in thread " & System.Threading.Thread.CurrentThread.Name & " not connected.", _
                    E_T_MESSAGE, _
                    "E", _
                    cPrecalc, _
                    cMSGNOGenericMessage)
            Else
                Dim lmsg As String = ""
                Dim lexception As Exception = Nothing
                ' The shared toggle can make the window visible but never hides an already visible
                ' one.
                psInstances.Item(I_SESSIONID).ExcelApp.Visible = pVisibleState Or psInstances.Item(I_SESSIONID).ExcelApp.Visible
                If psInstances.Item(I_SESSIONID).Calculate(psInstances.Item(I_SESSIONID).FileName(), RTrim(I_VARIANT), I_T_VAR.ToADODataTable(iRfcFunction.GetTable("I_T_VAR")), lexception, lmsg) Then
                    ' Success
                    Dim lbytes As Byte() = psInstances.Item(I_SESSIONID).GetBytes
                    ' Splits the result into 2886-byte rows carrying the WORKBOOKID of the first
                    ' uploaded row; a 6000-byte result gives three rows.
                    FillRSRWBSTORE(lbytes, C_T_BIN_FILE)
                    Dim lnew_file_size As New RRX_S_W3QUERY
                    ' Reports the exact result length, the inverse of the FILE_SIZE cap
                    ' PersistWorkbook applies to the padded final row.
                    lnew_file_size.NAME = "FILE_SIZE_NEW"
                    lnew_file_size.VALUE = lbytes.Length.ToString
                    I_T_WORKBOOKPROPERTIES.Add(lnew_file_size)
                    If lmsg <> "" Then
                        StringToMessage(lmsg, E_T_MESSAGE, "S", _
                            cPrecalc, _
                            cMSGNOGenericMessage)
                    End If
                Else
                    ' On failure the exception, then the instance's text, then a generic failure
                    ' line are added in that order, and no binary rows are returned.
                    If lexception IsNot Nothing Then
                        ExceptionToMessage(lexception, E_T_MESSAGE)
                    End If
                    ' Failed
                    If lmsg <> "" Then
                        StringToMessage(lmsg, E_T_MESSAGE, "E", _
                            cPrecalc, _
                            cMSGNOGenericMessage)
                    End If
                    StringToMessage( _
                        "Precalculation in thread " & _
                            System.Threading.Thread.CurrentThread.Name & _
                            " failed.", _
                         E_T_MESSAGE, _
                         "E", _
                         cPrecalc, _
                         cMSGNOGenericMessage)
                    C_T_BIN_FILE = Nothing
                End If
            End If
        Catch ex As Exception
            ' Any exception in the steps above becomes error messages and suppresses the binary
            ' result.
            ExceptionToMessage(ex, E_T_MESSAGE)
            C_T_BIN_FILE = Nothing
        End Try
        Try
            ' Runs before the write-back so its messages are included, and on every path, so the
            ' process and file are cleaned up even after a failure. In the worker process this
            ' also starts the 20-second countdown to the process kill.
            LeaveRS_PREC_PRECALULATE(I_SESSIONID, E_T_MESSAGE)

            ' Each function table is cleared before refilling so the caller's input rows are not
            ' returned alongside the results; a Nothing C_T_BIN_FILE leaves the table empty.
            iRfcFunction.GetTable("C_T_BIN_FILE").Clear()
            If (Not C_T_BIN_FILE Is Nothing) Then
                Nco3Support.FillImportSapTable(iRfcFunction, "C_T_BIN_FILE", GetType(RSRWBSTORE), C_T_BIN_FILE)
            End If
            iRfcFunction.GetTable("E_T_MESSAGE").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "E_T_MESSAGE", GetType(BICS_PROV_MESSAGE), E_T_MESSAGE)
            iRfcFunction.GetTable("I_T_SERVERPROPERTIES").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "I_T_SERVERPROPERTIES", GetType(RRX_S_W3QUERY), I_T_SERVERPROPERTIES)

            iRfcFunction.GetTable("I_T_VAR").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "I_T_VAR", GetType(RRX_VAR), I_T_VAR)

            iRfcFunction.GetTable("I_T_WORKBOOKPROPERTIES").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "I_T_WORKBOOKPROPERTIES", GetType(RRX_S_W3QUERY), I_T_WORKBOOKPROPERTIES)
        Catch ex As Exception
            ' Write-back failures are only traced; the caller sees whatever was written before the
            ' failure.
            BExTrace.WriteLine(ex)
        End Try
        BExTrace.WriteLine("Calculation Request " + I_SESSIONID + " finished in job '" + I_JOBNAME + "'.")
    End Sub
#End Region

    ''' <summary>
    ''' Polls the session's connection once per second while lCycle is at most 30, so up to 31
    ''' waits. Each wait adds info message 003 with the session id and cycle number; connecting
    ''' after three waits adds MSGV2 "1", "2" and "3". If still unconnected, error 004 is added.
    ''' These messages carry no MSGID.
    ''' </summary>
    Private Sub EnsureConnection(ByVal iSessionid As String, ByVal c_t_message As BICS_PROV_T_MESSAGE)
        Dim lCycle As Integer
        While Not psInstances.Item(iSessionid).IsConnected And lCycle <= 30
            System.Threading.Thread.Sleep(1000)
            Dim lTempMessage As New BICS_PROV_MESSAGE()
            lCycle = lCycle + 1
            lTempMessage.MSGNO = "003"
            lTempMessage.MSGTY = "I"
            lTempMessage.MSGV1 = iSessionid
            lTempMessage.MSGV2 = lCycle.ToString
            c_t_message.Add(lTempMessage)
        End While
        If Not psInstances.Item(iSessionid).IsConnected Then
            Dim lTempMessage As New BICS_PROV_MESSAGE()
            lCycle = lCycle + 1
            lTempMessage.MSGNO = "004"
            lTempMessage.MSGTY = "E"
            lTempMessage.MSGV1 = iSessionid
            c_t_message.Add(lTempMessage)
        End If
    End Sub

    ''' <summary>
    ''' Kills the session's process, deletes its file and frees its pool slot. A session missing
    ''' from the pool is only traced and nothing else happens. Failures are traced and added to
    ''' E_T_MESSAGE.
    ''' </summary>
    Private Sub LeaveRS_PREC_PRECALULATE(ByVal i_SESSIONID As String, _
        ByVal E_T_MESSAGE As BICS_PROV_T_MESSAGE)
        Try
            BExTrace.WriteLine("LeaveRS_PREC_PRECALULATE1")
            Dim lSess As BexExcelPrecDll = psInstances.Item(i_SESSIONID)
            If lSess Is Nothing Then
                BExTrace.WriteLine("No Instance found!")
                Exit Sub
            End If
            lSess.KillProc()
            lSess.DeleteFile()
            psInstances.Release(i_SESSIONID)
            Dim FileName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly.Location())
            If FileName = "BExPrecalcWorker.exe" Then
                ' From here on RS_PREC_GET_SERVER_STATUS reports busy with 0 instances.
                psLockedInstance = True
                ' Kill me async, because the Command line, where i start the BExPreCalcWorker.exe woke up in a wired state 
                Dim lProcess As New Threading.Thread(AddressOf killMeAsync)
                ' The kill runs on its own thread, so the current RFC call can finish writing its
                ' tables back during the wait.
                lProcess.Start()
            End If
        Catch ex As Exception
            BExTrace.WriteLine(ex)
            ExceptionToMessage(ex, E_T_MESSAGE)
        End Try
    End Sub
    ''' <summary>
    ''' Raises stopHost, waits 20 seconds, then kills the current process whether or not the host
    ''' has stopped.
    ''' </summary>
    Private Sub killMeAsync()
        Trace.WriteLine("killmeAsync: Entry")
        RaiseEvent stopHost()
        System.Threading.Thread.Sleep(20000)
        Trace.WriteLine("killmeAsync: before Kill")

        Diagnostics.Process.GetCurrentProcess.Kill()
    End Sub
    ''' <summary>
    ''' Shared across all sessions; read each time a calculation starts.
    ''' </summary>
    Private Shared pVisibleState As Boolean = False
    Public Shared Sub ToggleVisibleState()
        pVisibleState = Not pVisibleState
    End Sub
    ''' <summary>
    ''' Adds a header message 001 with no text, then the exception's ToString, Message and
    ''' StackTrace as 002 lines. Line feeds are turned into carriage returns before splitting, so a
    ''' CR LF pair yields an empty piece, which StringToMessage skips.
    ''' </summary>
    Private Shared Sub ExceptionToMessage(ByVal iException As Exception, ByVal C_T_MESSAGE As BICS_PROV_T_MESSAGE)
        Dim lMessage As BICS_PROV_MESSAGE
        lMessage = New BICS_PROV_MESSAGE()
        lMessage.MSGID = cPrecalc
        lMessage.MSGNO = cMSGNOUnhandledException
        lMessage.MSGTY = "E"
        C_T_MESSAGE.Add(lMessage)
        If iException.ToString() IsNot Nothing Then
            StringToMessage(iException.ToString().Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr), C_T_MESSAGE, "E", _
                cPrecalc, _
                cMSGNOGenericMessage)
        End If
        If iException.Message IsNot Nothing Then
            StringToMessage(iException.Message.Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr), C_T_MESSAGE, "E", _
                cPrecalc, _
                cMSGNOGenericMessage)
        End If
        If iException.StackTrace IsNot Nothing Then
            StringToMessage(iException.StackTrace.Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr), C_T_MESSAGE, "E", _
                cPrecalc, _
                cMSGNOGenericMessage)
        End If
    End Sub
    ''' <summary>
    ''' Splits iString at carriage returns, strips line feeds, and chunks each line into messages of
    ''' one or two 50-character fields. A 230-character line gives three messages: 0-49 and 50-99,
    ''' 100-149 and 150-199, then 200-229 in MSGV1 only. A 100-character line gives two MSGV1-only
    ''' messages, because two fields are used only when more than 100 characters remain. An empty
    ''' line adds nothing.
    ''' </summary>
    Private Shared Sub StringToMessage(ByVal iString As String, ByVal C_T_MESSAGE As BICS_PROV_T_MESSAGE, _
        ByVal iType As String, ByVal iId As String, ByVal iNo As String)
        Dim lStringArray As String() = iString.Split(ControlChars.Cr)
        For i = 0 To lStringArray.Length - 1
            Dim lLine As String = lStringArray(i).Replace(vbLf, "")
            Dim lCurrentMessage As BICS_PROV_MESSAGE
            Dim lIndex = 0
            While (lIndex < lLine.Length)
                lCurrentMessage = New BICS_PROV_MESSAGE()
                lCurrentMessage.MSGTY = iType
                lCurrentMessage.MSGID = iId
                lCurrentMessage.MSGNO = iNo
                ' Taking two fields advances lIndex by 50 here and 50 more below, 100 in total.
                If ((lIndex + 100) < lLine.Length) Then
                    lCurrentMessage.MSGV1 = lLine.Substring(lIndex, 50)
                    lCurrentMessage.MSGV2 = lLine.Substring(lIndex + 50, 50)
                    lIndex = lIndex + 50
                ElseIf ((lIndex + 50) < lLine.Length) Then
                    lCurrentMessage.MSGV1 = lLine.Substring(lIndex, 50)
                Else
                    lCurrentMessage.MSGV1 = lLine.Substring(lIndex)
                End If
                lIndex = lIndex + 50
                C_T_MESSAGE.Add(lCurrentMessage)
            End While
        Next
    End Sub
    ''' <summary>
    ''' Applies the single-string overload to each element in order.
    ''' </summary>
    Private Shared Sub StringToMessage(ByVal iString As String(), ByVal C_T_MESSAGE As BICS_PROV_T_MESSAGE, _
        ByVal iType As String, ByVal iId As String, ByVal iNo As String)
        For Each lStr In iString
            StringToMessage(lStr, C_T_MESSAGE, iType, iId, iNo)
        Next
    End Sub
    ''' <summary>
    ''' Zero means no version found yet, so the registry and file are checked again on every call
    ''' until a version is stored.
    ''' </summary>
    Private Shared psSapGuiVersion As Integer = 0
    ''' <summary>
    ''' Returns True when the product major part of sapfront.dll under the registry's SAPDestDir
    ''' folder is at least 7200. Otherwise, including when the key, folder or file is missing, it
    ''' adds an error message to iMessages and returns False.
    ''' </summary>
    Public Shared Function IsTicketConnectionMode(ByRef iMessages As BICS_PROV_T_MESSAGE) As Boolean

        ' check the SapGui folder
        Dim lSapinstallationfolder As String = ""
        If psSapGuiVersion = 0 Then
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\SAP\SAP Shared")

            If (rk IsNot Nothing) Then
                lSapinstallationfolder = CStr(rk.GetValue("SAPDestDir", ""))
                If lSapinstallationfolder <> "" Then
                    Dim lSapFrontFilePath As String = lSapinstallationfolder + "\SapGui\sapfront.dll"
                    If System.IO.File.Exists(lSapFrontFilePath) Then
                        Dim info = System.Diagnostics.FileVersionInfo.GetVersionInfo(lSapFrontFilePath)
                        ' Once stored, a non-zero version is reused for the rest of the process.
                        psSapGuiVersion = info.ProductMajorPart
                    End If
                End If
            End If
        End If
        If psSapGuiVersion >= 7200 Then
            Return True
        Else
            StringToMessage("You are using old version of SAP GUI. Please upgrade to SAP GUI 7.20 or higher", iMessages, "E", cPrecalc, cMSGNOGenericMessage)
            Return False
        End If
    End Function
#Region "Callback-Function"
    '';\brief Calculation
    '';\details Calculation will be done
    '';
    '';Do the calculation of the transient workbook including
    '';global filters. Format and Layout will not be included into the result:
    ''BAPI-Function:
    'I_JOBNAME IMPORTING Type  BI_PROVIDER.REQUESTNAME
    'I_REQUESTEDTYPE IMPORTING Type  STRING
    'I_SESSIONID IMPORTING Type  CHAR32
    'I_TRANSPRINTER IMPORTING Type  RSPRINTLIST
    'I_VARIANT IMPORTING Type  RSTOOLS.TT_REVAR
    '
    'C_T_BIN_FILE EXPORTING Type  W3MIME
    'E_T_MESSAGE EXPORTING Type  BICS_PROV_T_MESSAGE
    'I_T_SERVERPROPERTIES EXPORTING Type  W3QUERY_T
    'I_T_VAR EXPORTING Type  RRX_X_VAR_T
    'I_T_WORKBOOKPROPERTIES EXPORTING Type  W3QUERY_T

    <RfcServerFunctionAttribute(Name:="RS_PREC_PRECALCULATE_740")> _
    Public Sub RS_PREC_PRECALCULATE_740(ByVal iServerContext As RfcServerContext, ByVal iRfcFunction As IRfcFunction)
        ' Follows the same steps as RS_PREC_PRECALCULATE, but the variables table uses
        ' RSR_PREC_T_VAR_740 with row type RRX_X_VAR, and the table loads sit inside the Try, so a
        ' load failure is reported as messages and still runs LeaveRS_PREC_PRECALULATE.
        Dim I_JOBNAME As String
        Dim I_REQUESTEDTYPE As String
        Dim I_SESSIONID As String
        Dim I_TRANSPRINTER As String
        Dim I_VARIANT As String
        Dim C_T_BIN_FILE As RSRWBSTORETable
        Dim E_T_MESSAGE As BICS_PROV_T_MESSAGE

        Dim I_T_SERVERPROPERTIES As RRX_T_W3QUERY
        Dim I_T_VAR_740 As RSR_PREC_T_VAR_740
        Dim I_T_WORKBOOKPROPERTIES As RRX_T_W3QUERY

        I_JOBNAME = iRfcFunction.GetString("I_JOBNAME")
        I_REQUESTEDTYPE = iRfcFunction.GetString("I_REQUESTEDTYPE")
        I_SESSIONID = iRfcFunction.GetString("I_SESSIONID")
        I_TRANSPRINTER = iRfcFunction.GetString("I_TRANSPRINTER")
        I_VARIANT = iRfcFunction.GetString("I_VARIANT")
        C_T_BIN_FILE = New RSRWBSTORETable
        E_T_MESSAGE = New BICS_PROV_T_MESSAGE
        I_T_SERVERPROPERTIES = New RRX_T_W3QUERY
        I_T_VAR_740 = New RSR_PREC_T_VAR_740
        I_T_WORKBOOKPROPERTIES = New RRX_T_W3QUERY
        Try
            BExTrace.WriteLine("Calculation Request " + I_SESSIONID + " received for job '" + I_JOBNAME + "'.")
            Nco3Support.FillExportSapTable(iRfcFunction, "C_T_BIN_FILE", GetType(RSRWBSTORE), C_T_BIN_FILE)
            Nco3Support.FillExportSapTable(iRfcFunction, "E_T_MESSAGE", GetType(BICS_PROV_MESSAGE), E_T_MESSAGE)
            Nco3Support.FillExportSapTable(iRfcFunction, "I_T_SERVERPROPERTIES", GetType(RRX_S_W3QUERY), I_T_SERVERPROPERTIES)
            ' Rows are read as RRX_X_VAR and written back with the same type further down.
            Nco3Support.FillExportSapTable(iRfcFunction, "I_T_VAR", GetType(RRX_X_VAR), I_T_VAR_740)
            Nco3Support.FillExportSapTable(iRfcFunction, "I_T_WORKBOOKPROPERTIES", GetType(RRX_S_W3QUERY), I_T_WORKBOOKPROPERTIES)

            Dim lIsTicketConnectionMode = IsTicketConnectionMode(E_T_MESSAGE)
            If lIsTicketConnectionMode Then
                Dim lsem As System.Threading.Semaphore
                ' Same named lock as in RS_PREC_PRECALCULATE, so both handlers serialise ticket
                ' setting with each other and with other processes.
                lsem = New System.Threading.Semaphore(1, 1, cLocker)
                lsem.WaitOne()
                Try
                    BExTrace.WriteLine("Entering the semaphore ")

                    psInstances.Item(I_SESSIONID).SetConnectionTicket(I_T_SERVERPROPERTIES.ToADODataTable(iRfcFunction.GetTable("I_T_SERVERPROPERTIES")))

                    BExTrace.WriteLine("Exiting the semaphore ")
                Finally
                    lsem.Release()
                    lsem.Close()
                End Try
            End If
            If (E_T_MESSAGE Is Nothing) Then
                E_T_MESSAGE = New BICS_PROV_T_MESSAGE
            End If
            For Each lWorkbookProperty As RRX_S_W3QUERY In I_T_WORKBOOKPROPERTIES
                Select Case lWorkbookProperty.NAME
                    Case "FILE_EXTENSION"
                        psInstances.Item(I_SESSIONID).Extension = lWorkbookProperty.VALUE
                    Case "FILE_SIZE"
                        psInstances.Item(I_SESSIONID).FileSize = CInt(lWorkbookProperty.VALUE)
                    Case "TIMEOUT"
                        psInstances.Item(I_SESSIONID).Timeout = CInt(lWorkbookProperty.VALUE)
                End Select
            Next
            ' Writes the upload to the session's file, capped at FILE_SIZE when given.
            PersistWorkbook(psInstances.Item(I_SESSIONID).FileName(), C_T_BIN_FILE, psInstances.Item(I_SESSIONID).Extension, psInstances.Item(I_SESSIONID).FileSize)
            If Not lIsTicketConnectionMode Then
                EnsureConnection(I_SESSIONID, E_T_MESSAGE)
            End If
            If Not psInstances.Item(I_SESSIONID).IsConnected() Then
                C_T_BIN_FILE.Clear()
                C_T_BIN_FILE = Nothing
                StringToMessage( _
                    "Precalculation in thread " & System.Threading.Thread.CurrentThread.Name & " not connected.", _
                    E_T_MESSAGE, _
                    "E", _
                    cPrecalc, _
                    cMSGNOGenericMessage)
            Else
                Dim lmsg As String = ""
                Dim lexception As Exception = Nothing
                psInstances.Item(I_SESSIONID).ExcelApp.Visible = pVisibleState Or psInstances.Item(I_SESSIONID).ExcelApp.Visible
                ' The _740 variables table is converted from the function's I_T_VAR table for the
                ' calculation.
                If psInstances.Item(I_SESSIONID).Calculate(psInstances.Item(I_SESSIONID).FileName(), RTrim(I_VARIANT), I_T_VAR_740.ToADODataTable(iRfcFunction.GetTable("I_T_VAR")), lexception, lmsg) Then
                    ' Success
                    Dim lbytes As Byte() = psInstances.Item(I_SESSIONID).GetBytes
                    FillRSRWBSTORE(lbytes, C_T_BIN_FILE)
                    Dim lnew_file_size As New RRX_S_W3QUERY
                    lnew_file_size.NAME = "FILE_SIZE_NEW"
                    lnew_file_size.VALUE = lbytes.Length.ToString
                    I_T_WORKBOOKPROPERTIES.Add(lnew_file_size)
                    If lmsg <> "" Then
                        StringToMessage(lmsg, E_T_MESSAGE, "S", _
                            cPrecalc, _
                            cMSGNOGenericMessage)
                    End If
                Else
                    If lexception IsNot Nothing Then
                        ExceptionToMessage(lexception, E_T_MESSAGE)
                    End If
                    ' Failed
                    If lmsg <> "" Then
                        StringToMessage(lmsg, E_T_MESSAGE, "E", _
                            cPrecalc, _
                            cMSGNOGenericMessage)
                    End If
                    StringToMessage( _
                        "Precalculation in thread " & _
                            System.Threading.Thread.CurrentThread.Name & _
                            " failed.", _
                         E_T_MESSAGE, _
                         "E", _
                         cPrecalc, _
                         cMSGNOGenericMessage)
                    C_T_BIN_FILE = Nothing
                End If
            End If

        Catch ex As Exception
            ' Any exception, including a failed table load, becomes error messages and suppresses
            ' the binary result.
            ExceptionToMessage(ex, E_T_MESSAGE)
            C_T_BIN_FILE = Nothing
        End Try
        Try
            ' Cleans up the session before the write-back, on every path, as in
            ' RS_PREC_PRECALCULATE.
            LeaveRS_PREC_PRECALULATE(I_SESSIONID, E_T_MESSAGE)
            iRfcFunction.GetTable("C_T_BIN_FILE").Clear()
            If (Not C_T_BIN_FILE Is Nothing) Then
                Nco3Support.FillImportSapTable(iRfcFunction, "C_T_BIN_FILE", GetType(RSRWBSTORE), C_T_BIN_FILE)
            End If
            iRfcFunction.GetTable("E_T_MESSAGE").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "E_T_MESSAGE", GetType(BICS_PROV_MESSAGE), E_T_MESSAGE)
            iRfcFunction.GetTable("I_T_SERVERPROPERTIES").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "I_T_SERVERPROPERTIES", GetType(RRX_S_W3QUERY), I_T_SERVERPROPERTIES)
            iRfcFunction.GetTable("I_T_VAR").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "I_T_VAR", GetType(RRX_X_VAR), I_T_VAR_740)


            iRfcFunction.GetTable("I_T_WORKBOOKPROPERTIES").Clear()
            Nco3Support.FillImportSapTable(iRfcFunction, "I_T_WORKBOOKPROPERTIES", GetType(RRX_S_W3QUERY), I_T_WORKBOOKPROPERTIES)
        Catch ex As Exception
            BExTrace.WriteLine(ex)
        End Try
        BExTrace.WriteLine("Calculation Request " + I_SESSIONID + " finished in job '" + I_JOBNAME + "'.")
    End Sub
#End Region
    ''' <summary>
    ''' Set only when a session is left inside the worker process; makes the status call report
    ''' busy.
    ''' </summary>
    Private Shared psLockedInstance As Boolean
    ''' <summary>
    ''' Set after a successful launch; inside the worker process it also makes the status call
    ''' report busy.
    ''' </summary>
    Private Shared psInUse As Boolean
    ''' <summary>
    ''' Kills the process of each non-Nothing instance in the pool; unlike LeaveRS_PREC_PRECALULATE
    ''' it neither deletes files nor releases pool slots.
    ''' </summary>
    Public Sub DoStop()
        Dim lExcelInstance As BexExcelPrecDll
        For Each lExcelInstance In psInstances
            If lExcelInstance IsNot Nothing Then
                lExcelInstance.KillProc()
            End If
        Next
    End Sub

End Class
