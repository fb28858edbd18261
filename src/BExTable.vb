''' <summary>
''' Base of the typed tables that hold the rows of an RFC table.
''' </summary>
<Serializable()> _
Public Class BExTable
    Inherits CollectionBase

    ''' <summary>
    ''' The rows of iRfcTable as a DataTable with one column per field, named as the field.
    ''' </summary>
    Public Function ToADODataTable(ByVal iRfcTable As IRfcTable) As DataTable
        Dim lDataTable As New DataTable()
        For lField As Integer = 0 To iRfcTable.Metadata.FieldCount - 1
            lDataTable.Columns.Add(iRfcTable.Metadata(lField).Name, GetType(Object))
        Next
        For lRow As Integer = 0 To iRfcTable.RowCount - 1
            iRfcTable.CurrentIndex = lRow
            lDataTable.Rows.Add(Enumerable.Range(0, lDataTable.Columns.Count).Select(Function(lField) iRfcTable.GetValue(lField)).ToArray())
        Next
        Return lDataTable
    End Function
End Class
