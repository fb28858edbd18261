''' <summary>
''' Functions from the project's own repository, and the rows of their tables.
''' </summary>
Friend Module Rfc
    Friend ReadOnly Handlers As New BExPreCalcRFCServerImpl()
    Private ReadOnly pRepository As RfcCustomRepository = RfcFunctionMetaDataLookUp.PrepareRfcFunctionMetaData()

    Friend Function NewFunction(ByVal iName As String) As IRfcFunction
        Return pRepository.GetFunctionMetadata(iName).CreateFunction()
    End Function

    ''' <summary>
    ''' Appends a row with the fields given as name, value, name, value and so on.
    ''' </summary>
    Friend Sub AddRow(ByVal iTable As IRfcTable, ByVal ParamArray iFields() As Object)
        iTable.Append(1)
        For lIndex As Integer = 0 To iFields.Length - 1 Step 2
            iTable.CurrentRow(iTable.Metadata.TryNameToIndex(CStr(iFields(lIndex)))).SetValue(iFields(lIndex + 1))
        Next
    End Sub

    ''' <summary>
    ''' The values of one field in every row.
    ''' </summary>
    Friend Function Column(ByVal iTable As IRfcTable, ByVal iField As String) As List(Of Object)
        Dim lValues As New List(Of Object)
        For lRow As Integer = 0 To iTable.RowCount - 1
            iTable.CurrentIndex = lRow
            lValues.Add(iTable.GetValue(iTable.Metadata.TryNameToIndex(iField)))
        Next
        Return lValues
    End Function

    ''' <summary>
    ''' The texts of all messages, each MSGV1 followed by its MSGV2.
    ''' </summary>
    Friend Function Messages(ByVal iFunction As IRfcFunction) As String
        Dim lTable As IRfcTable = iFunction.GetTable("E_T_MESSAGE")
        Return String.Concat(Column(lTable, "MSGV1").Zip(Column(lTable, "MSGV2"), Function(lV1, lV2) CStr(lV1) & CStr(lV2)))
    End Function

    Friend Function Launch(ByVal iSessionId As String) As IRfcFunction
        Dim lFunction As IRfcFunction = NewFunction("RS_PREC_LAUNCH_EXCEL")
        lFunction.SetValue("SESSIONID", iSessionId)
        Handlers.RS_PREC_LAUNCH_EXCEL(Nothing, lFunction)
        Return lFunction
    End Function

    ''' <summary>
    ''' Calls the precalculation handler iName for the session with the workbook in rows of 2886
    ''' bytes, the first iFileSize of them to count, and iTicket as logon ticket.
    ''' </summary>
    Friend Function Precalculate(ByVal iName As String, ByVal iSessionId As String, ByVal iWorkbook As Byte(), _
                                 ByVal iTicket As String, Optional ByVal iFileSize As Integer = 0) As IRfcFunction
        Dim lFunction As IRfcFunction = NewFunction(iName)
        lFunction.SetValue("I_SESSIONID", iSessionId)
        lFunction.SetValue("I_VARIANT", "0000")
        For lRow As Integer = 0 To (iWorkbook.Length - 1) \ 2886
            AddRow(lFunction.GetTable("C_T_BIN_FILE"), "WORKBOOKID", "WB1", "LINENUMBER", lRow + 1, "CLUSTD", iWorkbook.Skip(lRow * 2886).Take(2886).ToArray())
        Next
        AddRow(lFunction.GetTable("I_T_SERVERPROPERTIES"), "NAME", "TICKET", "VALUE", iTicket)
        AddRow(lFunction.GetTable("I_T_WORKBOOKPROPERTIES"), "NAME", "FILE_EXTENSION", "VALUE", "xlsx")
        AddRow(lFunction.GetTable("I_T_WORKBOOKPROPERTIES"), "NAME", "FILE_SIZE", "VALUE", iFileSize.ToString())
        AddRow(lFunction.GetTable("I_T_VAR"), "VNAM", "0CALMONTH", "SIGN", "I", "OPT", "EQ", "LOW", "202612")
        CallByName(Handlers, iName, CallType.Method, Nothing, lFunction)
        Return lFunction
    End Function

    Friend Function Field(ByVal iStructure As IRfcStructure, ByVal iField As String) As Object
        Return iStructure.GetValue(iStructure.Metadata.TryNameToIndex(iField))
    End Function
End Module
