' Stand-in for the connector library, which is not to be had here: the metadata part, with only
' the members that the project calls. Direction, optional flags, Unicode lengths and offsets are
' taken and left unused, as this stand-in has no binary layout.

''' <summary>
''' The type of a field or parameter. STRUCTURE and TABLE mark the parameters that hold one.
''' </summary>
Public Enum RfcDataType
    [STRING]
    INT
    [CHAR]
    INT2
    [BYTE]
    [STRUCTURE]
    TABLE
End Enum

Public Enum RfcDirection
    IMPORT
    EXPORT
    CHANGING
    TABLES
End Enum

Public Class RfcFieldMetadata
    Public ReadOnly Property Name As String
    Public ReadOnly Property DataType As RfcDataType
    ''' <summary>
    ''' Characters of a CHAR field, bytes of a BYTE field.
    ''' </summary>
    Private ReadOnly pLength As Integer

    Public Sub New(ByVal iName As String, ByVal iDataType As RfcDataType, ByVal iNucLength As Integer, ByVal iNucOffset As Integer)
        _Name = iName
        _DataType = iDataType
        pLength = iNucLength
    End Sub

    Public Sub New(ByVal iName As String, ByVal iDataType As RfcDataType, ByVal iNucLength As Integer, ByVal iNucOffset As Integer, _
                   ByVal iUcLength As Integer, ByVal iUcOffset As Integer)
        Me.New(iName, iDataType, iNucLength, iNucOffset)
    End Sub

    ''' <summary>
    ''' The value that a field of this type keeps for iValue; Nothing gives the initial value. A
    ''' value that does not convert throws.
    ''' </summary>
    Friend Overridable Function ToValue(ByVal iValue As Object) As Object
        Select Case DataType
            Case RfcDataType.INT
                Return CInt(iValue)
            Case RfcDataType.INT2
                Return CShort(iValue)
            Case RfcDataType.CHAR
                Return Left(If(CStr(iValue), ""), pLength)
            Case RfcDataType.BYTE
                Dim lBytes As Byte() = CType(iValue, Byte())
                ReDim Preserve lBytes(pLength - 1)
                Return lBytes
            Case Else
                Return If(CStr(iValue), "")
        End Select
    End Function
End Class

Public Class RfcParameterMetadata
    Inherits RfcFieldMetadata
    Private ReadOnly pStructure As RfcStructureMetadata
    Private ReadOnly pTable As RfcTableMetadata

    Public Sub New(ByVal iName As String, ByVal iDataType As RfcDataType, ByVal iDirection As RfcDirection, ByVal iOptional As Boolean)
        MyBase.New(iName, iDataType, 0, 0)
    End Sub

    Public Sub New(ByVal iName As String, ByVal iStructure As RfcStructureMetadata, ByVal iDirection As RfcDirection, ByVal iOptional As Boolean)
        MyBase.New(iName, RfcDataType.STRUCTURE, 0, 0)
        pStructure = iStructure
    End Sub

    Public Sub New(ByVal iName As String, ByVal iTable As RfcTableMetadata, ByVal iDirection As RfcDirection, ByVal iOptional As Boolean)
        MyBase.New(iName, RfcDataType.TABLE, 0, 0)
        pTable = iTable
    End Sub

    ''' <summary>
    ''' A structure parameter takes a whole structure; a table parameter keeps its table.
    ''' </summary>
    Friend Overrides Function ToValue(ByVal iValue As Object) As Object
        Select Case DataType
            Case RfcDataType.STRUCTURE
                Return If(DirectCast(iValue, RfcStructure), New RfcStructure(pStructure))
            Case RfcDataType.TABLE
                Return If(DirectCast(iValue, RfcTable), New RfcTable(pTable))
        End Select
        Return MyBase.ToValue(iValue)
    End Function
End Class

Public Class RfcStructureMetadata
    Public ReadOnly Property Name As String
    Friend ReadOnly Fields As New List(Of RfcFieldMetadata)

    Public Sub New(ByVal iName As String)
        _Name = iName
    End Sub

    Public Sub AddField(ByVal iField As RfcFieldMetadata)
        Fields.Add(iField)
    End Sub

    ''' <summary>
    ''' The index of the field of exactly this name, -1 when there is none.
    ''' </summary>
    Public Function TryNameToIndex(ByVal iName As String) As Integer
        Return Fields.FindIndex(Function(lField) lField.Name = iName)
    End Function
End Class

Public Class RfcTableMetadata
    Public ReadOnly Property Name As String
    Friend ReadOnly LineType As RfcStructureMetadata

    Public Sub New(ByVal iName As String, ByVal iLineType As RfcStructureMetadata)
        _Name = iName
        LineType = iLineType
    End Sub

    Public ReadOnly Property FieldCount As Integer
        Get
            Return LineType.Fields.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As RfcFieldMetadata
        Get
            Return LineType.Fields(iIndex)
        End Get
    End Property

    Public Function TryNameToIndex(ByVal iName As String) As Integer
        Return LineType.TryNameToIndex(iName)
    End Function
End Class

Public Class RfcFunctionMetadata
    Public ReadOnly Property Name As String
    Friend ReadOnly Parameters As New List(Of RfcFieldMetadata)

    Public Sub New(ByVal iName As String)
        _Name = iName
    End Sub

    Public Sub AddParameter(ByVal iParameter As RfcParameterMetadata)
        Parameters.Add(iParameter)
    End Sub

    Public Function CreateFunction() As IRfcFunction
        Return New RfcFunction(Me)
    End Function
End Class

Public Class RfcCustomRepository
    Private ReadOnly pFunctions As New Dictionary(Of String, RfcFunctionMetadata)

    Public Sub AddFunctionMetadata(ByVal iFunction As RfcFunctionMetadata)
        pFunctions(iFunction.Name) = iFunction
    End Sub

    Public Function GetFunctionMetadata(ByVal iName As String) As RfcFunctionMetadata
        Dim lFunction As RfcFunctionMetadata = Nothing
        If Not pFunctions.TryGetValue(iName, lFunction) Then
            Throw New RfcBaseException("Function " & iName & " is not in the repository.")
        End If
        Return lFunction
    End Function
End Class
