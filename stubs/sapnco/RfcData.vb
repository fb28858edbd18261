' Stand-in for the connector library, which is not to be had here: functions, structures and
' tables. Each keeps one value per field, of the type that the field's RfcDataType gives.

Public Interface IRfcDataContainer
    Function GetString(ByVal iName As String) As String
    Function GetValue(ByVal iIndex As Integer) As Object
    Sub SetValue(ByVal iIndex As Integer, ByVal iValue As Object)
    Sub SetValue(ByVal iName As String, ByVal iValue As Object)
    Function GetTable(ByVal iName As String) As IRfcTable
    Function GetStructure(ByVal iName As String) As IRfcStructure
End Interface

Public Interface IRfcFunction
    Inherits IRfcDataContainer
End Interface

Public Interface IRfcStructure
    Inherits IRfcDataContainer
    ReadOnly Property Metadata As RfcStructureMetadata
    ''' <summary>
    ''' Here the indexer gives an RfcField that can only set a value, unlike the connector library,
    ''' whose IRfcField can also read the value and its metadata.
    ''' </summary>
    Default ReadOnly Property Item(ByVal iIndex As Integer) As RfcField
End Interface

''' <summary>
''' Unlike the connector library, where IRfcTable is itself a data container that reads and writes
''' the current row by field name, this stub's table offers only the members listed here, with
''' GetValue by index.
''' </summary>
Public Interface IRfcTable
    ReadOnly Property Metadata As RfcTableMetadata
    Property CurrentIndex As Integer
    ReadOnly Property CurrentRow As IRfcStructure
    ReadOnly Property RowCount As Integer
    ''' <summary>
    ''' The value of a field of the current row.
    ''' </summary>
    Function GetValue(ByVal iIndex As Integer) As Object
    Sub Append(ByVal iCount As Integer)
    Sub Clear()
End Interface

''' <summary>
''' One field of a structure or row.
''' </summary>
Public Class RfcField
    Private ReadOnly pContainer As IRfcDataContainer
    Private ReadOnly pIndex As Integer

    Friend Sub New(ByVal iContainer As IRfcDataContainer, ByVal iIndex As Integer)
        pContainer = iContainer
        pIndex = iIndex
    End Sub

    Public Sub SetValue(ByVal iValue As Object)
        pContainer.SetValue(pIndex, iValue)
    End Sub
End Class

Friend MustInherit Class RfcDataContainer
    Implements IRfcDataContainer
    Private ReadOnly pFields As List(Of RfcFieldMetadata)
    Private ReadOnly pValues As Object()

    Protected Sub New(ByVal iFields As List(Of RfcFieldMetadata))
        pFields = iFields
        pValues = iFields.Select(Function(lField) lField.ToValue(Nothing)).ToArray()
    End Sub

    Private Function IndexOf(ByVal iName As String) As Integer
        Dim lIndex As Integer = pFields.FindIndex(Function(lField) lField.Name = iName)
        If lIndex < 0 Then
            Throw New RfcBaseException("There is no field or parameter " & iName & ".")
        End If
        Return lIndex
    End Function

    Public Function GetValue(ByVal iIndex As Integer) As Object Implements IRfcDataContainer.GetValue
        Return pValues(iIndex)
    End Function

    Public Sub SetValue(ByVal iIndex As Integer, ByVal iValue As Object) Implements IRfcDataContainer.SetValue
        pValues(iIndex) = pFields(iIndex).ToValue(iValue)
    End Sub

    Public Sub SetValue(ByVal iName As String, ByVal iValue As Object) Implements IRfcDataContainer.SetValue
        SetValue(IndexOf(iName), iValue)
    End Sub

    Public Function GetString(ByVal iName As String) As String Implements IRfcDataContainer.GetString
        Return CStr(pValues(IndexOf(iName)))
    End Function

    Public Function GetTable(ByVal iName As String) As IRfcTable Implements IRfcDataContainer.GetTable
        Return CType(pValues(IndexOf(iName)), IRfcTable)
    End Function

    Public Function GetStructure(ByVal iName As String) As IRfcStructure Implements IRfcDataContainer.GetStructure
        Return CType(pValues(IndexOf(iName)), IRfcStructure)
    End Function

    ''' <summary>
    ''' An element named iName with one child per field: a structure's fields, an item per table
    ''' row, BYTE values in base64.
    ''' </summary>
    Friend Function ToXml(ByVal iName As String) As XElement
        Dim lElement As New XElement(iName)
        For lIndex As Integer = 0 To pFields.Count - 1
            Dim lName As String = pFields(lIndex).Name
            Dim lValue As Object = pValues(lIndex)
            If TypeOf lValue Is RfcDataContainer Then
                lElement.Add(CType(lValue, RfcDataContainer).ToXml(lName))
            ElseIf TypeOf lValue Is RfcTable Then
                lElement.Add(New XElement(lName, CType(lValue, RfcTable).Rows.Select(Function(lRow) lRow.ToXml("item"))))
            ElseIf TypeOf lValue Is Byte() Then
                lElement.Add(New XElement(lName, Convert.ToBase64String(CType(lValue, Byte()))))
            Else
                lElement.Add(New XElement(lName, lValue))
            End If
        Next
        Return lElement
    End Function

    ''' <summary>
    ''' Sets the fields that iElement names, in the form that ToXml writes; table rows are appended.
    ''' </summary>
    Friend Sub FromXml(ByVal iElement As XElement)
        For Each lChild As XElement In iElement.Elements()
            Dim lIndex As Integer = IndexOf(lChild.Name.LocalName)
            Dim lValue As Object = pValues(lIndex)
            If TypeOf lValue Is RfcDataContainer Then
                CType(lValue, RfcDataContainer).FromXml(lChild)
            ElseIf TypeOf lValue Is RfcTable Then
                For Each lItem As XElement In lChild.Elements("item")
                    CType(lValue, RfcTable).Append(1)
                    CType(lValue, RfcTable).Rows.Last().FromXml(lItem)
                Next
            ElseIf pFields(lIndex).DataType = RfcDataType.BYTE Then
                SetValue(lIndex, Convert.FromBase64String(lChild.Value))
            Else
                SetValue(lIndex, lChild.Value)
            End If
        Next
    End Sub
End Class

Friend Class RfcStructure
    Inherits RfcDataContainer
    Implements IRfcStructure

    Public ReadOnly Property Metadata As RfcStructureMetadata Implements IRfcStructure.Metadata

    Public Sub New(ByVal iMetadata As RfcStructureMetadata)
        MyBase.New(iMetadata.Fields)
        _Metadata = iMetadata
    End Sub

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As RfcField Implements IRfcStructure.Item
        Get
            Return New RfcField(Me, iIndex)
        End Get
    End Property
End Class

Friend Class RfcFunction
    Inherits RfcDataContainer
    Implements IRfcFunction

    Public Sub New(ByVal iMetadata As RfcFunctionMetadata)
        MyBase.New(iMetadata.Parameters)
    End Sub
End Class

Friend Class RfcTable
    Implements IRfcTable
    Friend ReadOnly Rows As New List(Of RfcStructure)

    Public ReadOnly Property Metadata As RfcTableMetadata Implements IRfcTable.Metadata
    Public Property CurrentIndex As Integer = -1 Implements IRfcTable.CurrentIndex

    Public Sub New(ByVal iMetadata As RfcTableMetadata)
        _Metadata = iMetadata
    End Sub

    Public ReadOnly Property CurrentRow As IRfcStructure Implements IRfcTable.CurrentRow
        Get
            Return Rows(CurrentIndex)
        End Get
    End Property

    Public ReadOnly Property RowCount As Integer Implements IRfcTable.RowCount
        Get
            Return Rows.Count
        End Get
    End Property

    Public Function GetValue(ByVal iIndex As Integer) As Object Implements IRfcTable.GetValue
        Return Rows(CurrentIndex).GetValue(iIndex)
    End Function

    ''' <summary>
    ''' Adds iCount empty rows; the last of them becomes the current row.
    ''' </summary>
    Public Sub Append(ByVal iCount As Integer) Implements IRfcTable.Append
        For lCount As Integer = 1 To iCount
            Rows.Add(New RfcStructure(Metadata.LineType))
        Next
        CurrentIndex = Rows.Count - 1
    End Sub

    Public Sub Clear() Implements IRfcTable.Clear
        Rows.Clear()
        CurrentIndex = -1
    End Sub
End Class
