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

    Friend Function Field(ByVal iStructure As IRfcStructure, ByVal iField As String) As Object
        Return iStructure.GetValue(iStructure.Metadata.TryNameToIndex(iField))
    End Function
End Module
