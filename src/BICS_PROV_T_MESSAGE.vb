''' <summary>
''' Message
''' </summary>
<Serializable()> _
Public Class BICS_PROV_MESSAGE

    ''' <summary>
    ''' refer to context id of dimension
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("CONTEXT_ID", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CONTEXT_ID As Integer

    ''' <summary>
    ''' message type
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("MSGTY", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MSGTY As String

    ''' <summary>
    ''' message id
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("MSGID", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MSGID As String

    ''' <summary>
    ''' message number
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("MSGNO", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MSGNO As String

    ''' <summary>
    ''' message value v1
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("MSGV1", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MSGV1 As String

    ''' <summary>
    ''' message value v2
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("MSGV2", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MSGV2 As String

    ''' <summary>
    ''' message value v3
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("MSGV3", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MSGV3 As String

    ''' <summary>
    ''' message value v4
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("MSGV4", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MSGV4 As String

    ''' <summary>
    ''' Text
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlElement("TEXT", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TEXT As String

End Class

''' <summary>
''' Message List
''' </summary>
<Serializable()> _
Public Class BICS_PROV_T_MESSAGE
    Inherits BExTable

    ''' <summary>
    ''' Reports the row type the table holds, so code that works through the base type can learn
    ''' that each row is a BICS_PROV_MESSAGE without knowing this subclass.
    ''' </summary>
    Public Function GetElementType() As Type
        Return GetType(BICS_PROV_MESSAGE)
    End Function

    ''' <summary>
    ''' Returns a new, empty message whose string properties are Nothing and whose CONTEXT_ID is 0.
    ''' The row is not added to the list, so callers must pass it to Add or Insert themselves.
    ''' </summary>
    Public Function CreateNewRow() As Object
        Return New BICS_PROV_MESSAGE()
    End Function

    ''' <summary>
    ''' Typed indexer over the inherited List. A read casts the stored element back to
    ''' BICS_PROV_MESSAGE, so it fails with a cast error if an element of another type was stored
    ''' through the untyped list.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As BICS_PROV_MESSAGE
        Get
            Return CType(List(Index), BICS_PROV_MESSAGE)
        End Get
        Set(ByVal Value As BICS_PROV_MESSAGE)
            List(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes back the position the list gives the new row, for example 0 for the first message
    ''' added to an empty table.
    ''' </summary>
    Public Function Add(ByVal Value As BICS_PROV_MESSAGE) As Integer
        Return List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As BICS_PROV_MESSAGE)
        List.Insert(Index, Value)
    End Sub

    ''' <summary>
    ''' BICS_PROV_MESSAGE does not override Equals, so this lookup matches by reference and not by
    ''' equal field values. It returns -1 when the message is not found.
    ''' </summary>
    Public Function IndexOf(ByVal Value As BICS_PROV_MESSAGE) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As BICS_PROV_MESSAGE) As Boolean
        Return List.Contains(Value)
    End Function

    ''' <summary>
    ''' Like IndexOf and Contains, removal matches by reference, so a separately built message with
    ''' the same fields is not removed.
    ''' </summary>
    Public Sub Remove(ByVal Value As BICS_PROV_MESSAGE)
        List.Remove(Value)
    End Sub

    ''' <summary>
    ''' Copies the rows into Array starting at Index, so the array needs room for every row from
    ''' that position on.
    ''' </summary>
    Public Sub CopyTo(ByVal Array() As BICS_PROV_MESSAGE, ByVal Index As Integer)
        List.CopyTo(Array, Index)
    End Sub

End Class
