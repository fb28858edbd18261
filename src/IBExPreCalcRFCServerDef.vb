Imports SAP.Middleware.Connector

''' <summary>
''' Contract for the functions this RFC server answers. Each method name matches the remote function
''' it serves. The two precalculation methods take the same arguments except I_T_VAR. That argument
''' is RSR_PREC_T_VAR in the plain method and RSR_PREC_T_VAR_740 in the 740 method, so a change to
''' one signature usually belongs in both. Parameter prefixes follow the ABAP convention: I_ for
''' imports, E_ for exports and C_ for changing values. Tables and structures are passed ByRef, so
''' an implementation can fill exports such as E_T_MESSAGE and C_T_BIN_FILE in place. The import
''' tables are ByRef as well, so an implementation could also replace them. In RS_PREC_OPEN_HUB,
''' E_SUBRC comes before I_T_DATA, and in RS_PREC_LAUNCH_EXCEL, NEWVERSION comes before SESSIONID.
''' Both orders differ from the parameter documentation, so callers must follow the signatures.
''' </summary>
Public Interface IBExPreCalcRFCServerDef
    ''' <summary>
    ''' <para>Starts precalculation of the workbook. The workbooks can either be downloaded either to the server or given back to the client.</para>
    ''' </summary>
    ''' <param name="I_JOBNAME">Constant in Variant; can be Direct or Batch in Variant 0000 but cannot be changed (BOL-re) in later variants.</param>
    ''' <param name="I_REQUESTEDTYPE">The type of output desired. Defaults to PDF in both variants.</param>
    ''' <param name="I_SESSIONID">For file name, e.g. in Batch or WebAnalyzer.</param>
    ''' <param name="I_TRANSPRINTER">Translation printer name</param>
    ''' <param name="I_VARIANT">Flag to trigger on whether this is Excel precalc (0000) or WebApplication precalc (BICS).</param>
    ''' <param name="C_T_BIN_FILE">Precalculated Excel and PDF workbooks</param>
    ''' <param name="E_T_MESSAGE">Messages</param>
    ''' <param name="I_T_SERVERPROPERTIES">General precalculation data</param>
    ''' <param name="I_T_VAR">For currently set variables to define the navigational status that shall be taken as initial query view for the precalculation, e.g. if the user wants to precalculate a filtered query.</param>
    ''' <param name="I_T_WORKBOOKPROPERTIES">Workbook meta data</param>
    Sub RS_PREC_PRECALCULATE(ByVal I_JOBNAME As String, _
                             ByVal I_REQUESTEDTYPE As String, _
                             ByVal I_SESSIONID As String, _
                             ByVal I_TRANSPRINTER As String, _
                             ByVal I_VARIANT As String, _
                             ByRef C_T_BIN_FILE As RSRWBSTORETable, _
                             ByRef E_T_MESSAGE As BICS_PROV_T_MESSAGE, _
                             ByRef I_T_SERVERPROPERTIES As RRX_T_W3QUERY, _
                             ByRef I_T_VAR As RSR_PREC_T_VAR, _
                             ByRef I_T_WORKBOOKPROPERTIES As RRX_T_W3QUERY)

    ''' <summary>
    ''' <para>Starts precalculation of the workbook. The workbooks can either be downloaded either to the server or given back to the client.</para>
    ''' </summary>
    ''' <param name="I_JOBNAME">Constant in Variant; can be Direct or Batch in Variant 0000 but cannot be changed (BOL-re) in later variants.</param>
    ''' <param name="I_REQUESTEDTYPE">The type of output desired. Defaults to PDF in both variants.</param>
    ''' <param name="I_SESSIONID">For file name, e.g. in Batch or WebAnalyzer.</param>
    ''' <param name="I_TRANSPRINTER">Translation printer name</param>
    ''' <param name="I_VARIANT">Flag to trigger on whether this is Excel precalc (0000) or WebApplication precalc (BICS).</param>
    ''' <param name="C_T_BIN_FILE">Precalculated Excel and PDF workbooks</param>
    ''' <param name="E_T_MESSAGE">Messages</param>
    ''' <param name="I_T_SERVERPROPERTIES">General precalculation data</param>
    ''' <param name="I_T_VAR">For currently set variables to define the navigational status that shall be taken as initial query view for the precalculation, e.g. if the user wants to precalculate a filtered query.</param>
    ''' <param name="I_T_WORKBOOKPROPERTIES">Workbook meta data</param>
    Sub RS_PREC_PRECALCULATE_740(ByVal I_JOBNAME As String, _
                                 ByVal I_REQUESTEDTYPE As String, _
                                 ByVal I_SESSIONID As String, _
                                 ByVal I_TRANSPRINTER As String, _
                                 ByVal I_VARIANT As String, _
                                 ByRef C_T_BIN_FILE As RSRWBSTORETable, _
                                 ByRef E_T_MESSAGE As BICS_PROV_T_MESSAGE, _
                                 ByRef I_T_SERVERPROPERTIES As RRX_T_W3QUERY, _
                                 ByRef I_T_VAR As RSR_PREC_T_VAR_740, _
                                 ByRef I_T_WORKBOOKPROPERTIES As RRX_T_W3QUERY)

    ''' <summary>
    ''' <para>Gets the current log of the precalculation server which is asynchronously filled.</para>
    ''' </summary>
    ''' <param name="E_LOG">Log of the precalculation server; structured in lines, for readability in BI Administrators cockpit.</param>
    Sub RS_PREC_GET_CURRENT_LOG(ByRef E_LOG As String)

    ''' <summary>
    ''' <para>Gets the stop status of the precalculation server.</para>
    ''' </summary>
    ''' <param name="E_S_STATE">Status of the PreCalc Server</param>
    Sub RS_PREC_GET_SERVER_STATUS(ByRef E_S_STATE As RSR_S_PREC_STATE)

    ''' <summary>
    ''' <para>Initializes the log of the precalculation server; a call in regular intervals is necessary (e.g. every couple of minutes).</para>
    ''' </summary>
    ''' <param name="E_SUBRC">Return code in sy-Subrc</param>
    Sub RS_PREC_INITIALIZE_LOG(ByRef E_SUBRC As RSBOOL)

    ''' <summary>
    ''' <para>Launch Excel</para>
    ''' </summary>
    ''' <param name="GWHOST">SAP gateway host</param>
    ''' <param name="GWSERVICE">SAP gateway service</param>
    ''' <param name="JOBNAME">ABAP program name</param>
    ''' <param name="SESSIONID">Session ID</param>
    ''' <param name="NEWVERSION">Excel version</param>
    ''' <param name="SYSNO">SAP system number</param>
    ''' <param name="USER">User name</param>
    ''' <param name="E_T_MESSAGE">Messages that assigned with the Excel workbook</param>
    Sub RS_PREC_LAUNCH_EXCEL(ByVal GWHOST As String, _
                             ByVal GWSERVICE As String, _
                             ByVal JOBNAME As String, _
                             ByVal NEWVERSION As String, _
                             ByVal SESSIONID As String, _
                             ByVal SYSNO As String, _
                             ByVal USER As String, _
                             ByRef E_T_MESSAGE As BICS_PROV_T_MESSAGE)

    ''' <summary>
    ''' <para>Opens the information / log of the data load.</para>
    ''' </summary>
    ''' <param name="I_FILENAME">File name of log file</param>
    ''' <param name="I_T_DATA">Log information in table form (max. length per line is defined in the function make the buffer and can be adjusted by the user by params.</param>
    ''' <param name="E_SUBRC">Return code</param>
    Sub RS_PREC_OPEN_HUB(ByVal I_FILENAME As String, _
                         ByRef E_SUBRC As Integer, _
                         ByRef I_T_DATA As RSBO_S_CHARLINETable)

    ''' <summary>
    ''' <para>Stops the precalculation server if it is running as RFC server.</para>
    ''' </summary>
    ''' <param name="IDUMMY">Dummy filed</param>
    Sub RS_PREC_STOP_RFC_SERVER(ByVal IDUMMY As String)

End Interface
