' Supplies the SAP .NET Connector with RFC server settings and defines the XML-serializable row
' and table types that go with them. RfcServerConfiguration takes program ID, gateway host,
' gateway service and name from a string array when it is built. It returns them in a new
' RfcConfigParameters each time the connector calls GetParameters, and adds trace settings when
' BExPrecNCo3Trace reports a nonzero level. The other classes are plain property bags whose
' XmlElement attributes fix the element names, plus BExTable subclasses that wrap the inherited
' List with members typed to one row class. RRX_VAR and RRX_X_VAR declare the same child elements
' in the same order, so their tables differ in .NET types but not in row content.
Imports System
Imports System.Xml.Serialization
Imports System.Xml.Schema

''' <summary>
''' Summary description for BExPreCalcSupportTypes
''' </summary>
Public Class RfcServerConfiguration
    Implements Global.SAP.Middleware.Connector.IServerConfiguration

    ''' <summary>
    ''' Assigned only by the constructor, from args(3), and read only by GetParameters, so the Name
    ''' parameter stays the same for the life of the instance.
    ''' </summary>
    Dim lName As String
    ''' <summary>
    ''' Comes from args(1); like the other connection fields it is stored as given, with no check
    ''' for Nothing or empty text.
    ''' </summary>
    Dim lGatewayHost As String
    Dim lGatewayService As String
    Dim lProgId As String
    ''' <summary>
    ''' Overwritten on every GetParameters call with the current trace evaluation and read only
    ''' inside that method; zero means no trace settings are added.
    ''' </summary>
    Dim lNCo3TraceLevel As Integer

    ''' <summary>
    ''' Expects at least four elements in a fixed order: program ID, gateway host, gateway service,
    ''' name. For {"PROG", "host1", "sapgw00", "SRV"}, lProgId becomes "PROG", lGatewayHost "host1",
    ''' lGatewayService "sapgw00" and lName "SRV". A shorter array throws IndexOutOfRangeException,
    ''' a Nothing array throws NullReferenceException, and extra elements are ignored.
    ''' </summary>
    Public Sub New(ByVal args As String())
        lProgId = args(0)
        lGatewayHost = args(1)
        lGatewayService = args(2)
        lName = args(3)
    End Sub


    ''' <summary>
    ''' The empty body returns Boolean's default value, False, so the settings never change after
    ''' the connector has read them through GetParameters.
    ''' </summary>
    Public Function ChangeEventsSupported() As Boolean Implements Global.SAP.Middleware.Connector.IServerConfiguration.ChangeEventsSupported

    End Function

    ' This event will never be raised, as ChangeEventsSupported() returns false.
    Public Event ConfigurationChanged As Global.SAP.Middleware.Connector.RfcServerManager.ConfigurationChangeHandler Implements Global.SAP.Middleware.Connector.IServerConfiguration.ConfigurationChanged

    ''' <summary>
    ''' destinationName is never read, so every requested name gets the same four connection values,
    ''' the two fixed registration counts and the optional trace level. A new RfcConfigParameters is
    ''' built on each call, which means the trace level is evaluated again every time and no two
    ''' callers share one parameter object.
    ''' </summary>
    Public Function GetParameters(ByVal destinationName As String) As Global.SAP.Middleware.Connector.RfcConfigParameters Implements Global.SAP.Middleware.Connector.IServerConfiguration.GetParameters

        Dim rcfg As Global.SAP.Middleware.Connector.RfcConfigParameters = New Global.SAP.Middleware.Connector.RfcConfigParameters()
        ' Values pass through unchecked; whatever the constructor stored, Nothing included, goes
        ' straight into the parameter set.
        rcfg.Add(Global.SAP.Middleware.Connector.RfcConfigParameters.Name, lName)
        rcfg.Add(Global.SAP.Middleware.Connector.RfcConfigParameters.GatewayHost, lGatewayHost)
        rcfg.Add(Global.SAP.Middleware.Connector.RfcConfigParameters.GatewayService, lGatewayService)
        rcfg.Add(Global.SAP.Middleware.Connector.RfcConfigParameters.ProgramID, lProgId)

        'Maximum number of Connector instances that may be connected with this Server at one time.  If the limit is exceeded the Server is rejected. 
        rcfg.Add("MAX_REG_COUNT", "100")
        ' Like every value added here, the count is given as text; it stays below the
        ' MAX_REG_COUNT limit of 100 set on the line above.
        rcfg.Add("REG_COUNT", "2")

        'check whether there is an instruction for a connector trace
        lNCo3TraceLevel = BExPrecNCo3Trace.NCo3TraceEvaluation()
        ' The result of NCo3TraceEvaluation decides tracing. Zero adds no Trace entry and leaves
        ' TraceDirectory as it was. Any other value, negative included, is added as text, so a
        ' level of 4 becomes the Trace entry "4".
        If lNCo3TraceLevel <> 0 Then
            rcfg.Add(Global.SAP.Middleware.Connector.RfcConfigParameters.Trace, lNCo3TraceLevel.ToString())
            ' TraceDirectory is set through the RfcTrace type rather than an instance, so it
            ' applies process-wide and keeps this path even after a later call evaluates the level
            ' to zero.
            Global.SAP.Middleware.Connector.RfcTrace.TraceDirectory = BExPrecNCo3Trace.BExTempPath

        End If

        ' The caller gets its own parameter object; changing it does not alter the fields of this
        ' class.
        Return rcfg
    End Function
End Class

''' <summary>
''' Serializable covers runtime serialization of the private fields, while XmlSerializer works
''' through the public properties and the element names given in their XmlElement attributes.
''' </summary>
<Serializable()> _
Public Class RRX_S_W3QUERY

    ''' <summary>
    ''' XmlSchemaForm.Unqualified writes NAME and VALUE as child elements without a namespace prefix
    ''' even when the document has a target namespace; a property left Nothing is omitted from the
    ''' XML.
    ''' </summary>
    Private _NAME As String
    <XmlElement("NAME", Form:=XmlSchemaForm.Unqualified)> _
    Public Property NAME() As String
        Get
            Return _NAME
        End Get
        Set(ByVal value As String)
            _NAME = value
        End Set
    End Property

    Private _VALUE As String
    <XmlElement("VALUE", Form:=XmlSchemaForm.Unqualified)> _
    Public Property VALUE() As String
        Get
            Return _VALUE
        End Get
        Set(ByVal value As String)
            _VALUE = value
        End Set
    End Property


End Class

''' <summary>
''' Typed wrapper over the inherited List for RRX_S_W3QUERY rows. Each member forwards directly, so
''' ordering, index ranges and duplicate handling are whatever List provides.
''' </summary>
<Serializable()> _
Public Class RRX_T_W3QUERY : Inherits BExTable

    ''' <summary>
    ''' Reports the row class, while CreateNewRow supplies a blank instance of it, so generic code
    ''' can fill the table without naming RRX_S_W3QUERY.
    ''' </summary>
    Public Function GetElementType() As Type
        Return GetType(RRX_S_W3QUERY)
    End Function

    Public Function CreateNewRow() As Object
        Return New RRX_S_W3QUERY
    End Function

    ''' <summary>
    ''' The getter casts with CType, so an object of another type placed in List through an untyped
    ''' path throws InvalidCastException here; an out-of-range Index is rejected by List itself.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As RRX_S_W3QUERY
        Get
            Return CType(Me.List(Index), RRX_S_W3QUERY)
        End Get
        Set(ByVal Value As RRX_S_W3QUERY)
            Me.List(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the index that List.Add reports for the new row; nothing here prevents adding
    ''' Nothing or a row that is already present.
    ''' </summary>
    Public Function Add(ByVal Value As RRX_S_W3QUERY) As Integer
        Return Me.List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As RRX_S_W3QUERY)
        Me.List.Insert(Index, Value)
    End Sub

    ''' <summary>
    ''' Matching goes through List. RRX_S_W3QUERY defines no Equals of its own, so an Equals-based
    ''' match finds the same instance, not another row with equal NAME and VALUE.
    ''' </summary>
    Public Function IndexOf(ByVal Value As RRX_S_W3QUERY) As Integer
        Return Me.List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RRX_S_W3QUERY) As Boolean
        Return Me.List.Contains(Value)
    End Function

    ''' <summary>
    ''' Following IList, only the first matching occurrence is removed, and rows after it move down
    ''' one index.
    ''' </summary>
    Public Sub Remove(ByVal Value As RRX_S_W3QUERY)
        Me.List.Remove(Value)
    End Sub

    ''' <summary>
    ''' Copies the rows into Array starting at Index, so the array needs room for every row from
    ''' that position on.
    ''' </summary>
    Public Sub CopyTo(ByVal [Array]() As RRX_S_W3QUERY, ByVal Index As Integer)
        Me.List.CopyTo([Array], Index)
    End Sub

End Class

''' <summary>
''' Flat record of string and Integer properties, each mapped to an XML element with the same
''' upper-case name. Integer properties default to 0 and are always written, while string properties
''' left Nothing are left out by XmlSerializer.
''' </summary>
<Serializable()> _
Public Class RRX_VAR

    Private _VNAM As String
    <XmlElement("VNAM", Form:=XmlSchemaForm.Unqualified)> _
    Public Property VNAM() As String
        Get
            Return _VNAM
        End Get
        Set(ByVal value As String)
            _VNAM = value
        End Set
    End Property

    Private _VARTYP As String
    <XmlElement("VARTYP", Form:=XmlSchemaForm.Unqualified)> _
    Public Property VARTYP() As String
        Get
            Return _VARTYP
        End Get
        Set(ByVal value As String)
            _VARTYP = value
        End Set
    End Property

    Private _VPARSEL As String
    <XmlElement("VPARSEL", Form:=XmlSchemaForm.Unqualified)> _
    Public Property VPARSEL() As String
        Get
            Return _VPARSEL
        End Get
        Set(ByVal value As String)
            _VPARSEL = value
        End Set
    End Property

    Private _SIGN As String
    <XmlElement("SIGN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property SIGN() As String
        Get
            Return _SIGN
        End Get
        Set(ByVal value As String)
            _SIGN = value
        End Set
    End Property

    Private _OPT As String
    <XmlElement("OPT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property OPT() As String
        Get
            Return _OPT
        End Get
        Set(ByVal value As String)
            _OPT = value
        End Set
    End Property

    Private _LOW As String
    <XmlElement("LOW", Form:=XmlSchemaForm.Unqualified)> _
    Public Property LOW() As String
        Get
            Return _LOW
        End Get
        Set(ByVal value As String)
            _LOW = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from _LOW; nothing in this class ties the two values together or checks one
    ''' against the other.
    ''' </summary>
    Private _LOW_EXT As String
    <XmlElement("LOW_EXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property LOW_EXT() As String
        Get
            Return _LOW_EXT
        End Get
        Set(ByVal value As String)
            _LOW_EXT = value
        End Set
    End Property

    Private _HIGH As String
    <XmlElement("HIGH", Form:=XmlSchemaForm.Unqualified)> _
    Public Property HIGH() As String
        Get
            Return _HIGH
        End Get
        Set(ByVal value As String)
            _HIGH = value
        End Set
    End Property

    Private _HIGH_EXT As String
    <XmlElement("HIGH_EXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property HIGH_EXT() As String
        Get
            Return _HIGH_EXT
        End Get
        Set(ByVal value As String)
            _HIGH_EXT = value
        End Set
    End Property

    Private _LOWTXT As String
    <XmlElement("LOWTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property LOWTXT() As String
        Get
            Return _LOWTXT
        End Get
        Set(ByVal value As String)
            _LOWTXT = value
        End Set
    End Property

    ''' <summary>
    ''' This count, like the other _LEN fields, is stored independently of its text, and nothing
    ''' here keeps it equal to the length of LOWTXT.
    ''' </summary>
    Private _LOWTXT_LEN As Integer
    <XmlElement("LOWTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property LOWTXT_LEN() As Integer
        Get
            Return _LOWTXT_LEN
        End Get
        Set(ByVal value As Integer)
            _LOWTXT_LEN = value
        End Set
    End Property

    Private _HIGHTXT As String
    <XmlElement("HIGHTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property HIGHTXT() As String
        Get
            Return _HIGHTXT
        End Get
        Set(ByVal value As String)
            _HIGHTXT = value
        End Set
    End Property

    Private _HIGHTXT_LEN As Integer
    <XmlElement("HIGHTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property HIGHTXT_LEN() As Integer
        Get
            Return _HIGHTXT_LEN
        End Get
        Set(ByVal value As Integer)
            _HIGHTXT_LEN = value
        End Set
    End Property

    Private _HRYTXT As String
    <XmlElement("HRYTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property HRYTXT() As String
        Get
            Return _HRYTXT
        End Get
        Set(ByVal value As String)
            _HRYTXT = value
        End Set
    End Property

    Private _HRYTXT_LEN As Integer
    <XmlElement("HRYTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property HRYTXT_LEN() As Integer
        Get
            Return _HRYTXT_LEN
        End Get
        Set(ByVal value As Integer)
            _HRYTXT_LEN = value
        End Set
    End Property

    Private _VTXT As String
    <XmlElement("VTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property VTXT() As String
        Get
            Return _VTXT
        End Get
        Set(ByVal value As String)
            _VTXT = value
        End Set
    End Property

    Private _VTXT_LEN As Integer
    <XmlElement("VTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property VTXT_LEN() As Integer
        Get
            Return _VTXT_LEN
        End Get
        Set(ByVal value As Integer)
            _VTXT_LEN = value
        End Set
    End Property

    Private _HELP_AVAIL As String
    <XmlElement("HELP_AVAIL", Form:=XmlSchemaForm.Unqualified)> _
    Public Property HELP_AVAIL() As String
        Get
            Return _HELP_AVAIL
        End Get
        Set(ByVal value As String)
            _HELP_AVAIL = value
        End Set
    End Property

    Private _MSG_NR As String
    <XmlElement("MSG_NR", Form:=XmlSchemaForm.Unqualified)> _
    Public Property MSG_NR() As String
        Get
            Return _MSG_NR
        End Get
        Set(ByVal value As String)
            _MSG_NR = value
        End Set
    End Property

    Private _IOBJNM As String
    <XmlElement("IOBJNM", Form:=XmlSchemaForm.Unqualified)> _
    Public Property IOBJNM() As String
        Get
            Return _IOBJNM
        End Get
        Set(ByVal value As String)
            _IOBJNM = value
        End Set
    End Property

    ''' <summary>
    ''' Last element in declaration order, which sets where XmlSerializer writes it; RRX_X_VAR ends
    ''' with the same element.
    ''' </summary>
    Private _LOW_CMP As String
    <XmlElement("LOW_CMP", Form:=XmlSchemaForm.Unqualified)> _
    Public Property LOW_CMP() As String
        Get
            Return _LOW_CMP
        End Get
        Set(ByVal value As String)
            _LOW_CMP = value
        End Set
    End Property

End Class

''' <summary>
''' Every child element name, its order and its type match RRX_VAR, so a row's content maps field
''' for field between the two classes. Only the .NET property casing and the class name differ.
''' </summary>
<Serializable()> _
Public Class RRX_X_VAR

    ''' <summary>
    ''' The element is written as VNAM because the XmlElement name decides the XML, not the property
    ''' name. Renaming the property keeps the XML unchanged, but changing the attribute argument
    ''' breaks the match with RRX_VAR.
    ''' </summary>
    Private _Vnam As String
    <XmlElement("VNAM", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Vnam() As String
        Get
            Return _Vnam
        End Get
        Set(ByVal value As String)
            _Vnam = value
        End Set
    End Property

    Private _Vartyp As String
    <XmlElement("VARTYP", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Vartyp() As String
        Get
            Return _Vartyp
        End Get
        Set(ByVal value As String)
            _Vartyp = value
        End Set
    End Property

    Private _Vparsel As String
    <XmlElement("VPARSEL", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Vparsel() As String
        Get
            Return _Vparsel
        End Get
        Set(ByVal value As String)
            _Vparsel = value
        End Set
    End Property

    Private _Sign As String
    <XmlElement("SIGN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Sign() As String
        Get
            Return _Sign
        End Get
        Set(ByVal value As String)
            _Sign = value
        End Set
    End Property

    Private _Opt As String
    <XmlElement("OPT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Opt() As String
        Get
            Return _Opt
        End Get
        Set(ByVal value As String)
            _Opt = value
        End Set
    End Property

    Private _Low As String
    <XmlElement("LOW", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Low() As String
        Get
            Return _Low
        End Get
        Set(ByVal value As String)
            _Low = value
        End Set
    End Property

    Private _Low_Ext As String
    <XmlElement("LOW_EXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Low_Ext() As String
        Get
            Return _Low_Ext
        End Get
        Set(ByVal value As String)
            _Low_Ext = value
        End Set
    End Property

    Private _High As String
    <XmlElement("HIGH", Form:=XmlSchemaForm.Unqualified)> _
    Public Property High() As String
        Get
            Return _High
        End Get
        Set(ByVal value As String)
            _High = value
        End Set
    End Property

    Private _High_Ext As String
    <XmlElement("HIGH_EXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property High_Ext() As String
        Get
            Return _High_Ext
        End Get
        Set(ByVal value As String)
            _High_Ext = value
        End Set
    End Property

    Private _Lowtxt As String
    <XmlElement("LOWTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Lowtxt() As String
        Get
            Return _Lowtxt
        End Get
        Set(ByVal value As String)
            _Lowtxt = value
        End Set
    End Property

    ''' <summary>
    ''' Integer like Lowtxt_Len's counterpart in RRX_VAR, so a zero value is still written rather
    ''' than omitted.
    ''' </summary>
    Private _Lowtxt_Len As Integer
    <XmlElement("LOWTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Lowtxt_Len() As Integer
        Get
            Return _Lowtxt_Len
        End Get
        Set(ByVal value As Integer)
            _Lowtxt_Len = value
        End Set
    End Property

    Private _Hightxt As String
    <XmlElement("HIGHTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Hightxt() As String
        Get
            Return _Hightxt
        End Get
        Set(ByVal value As String)
            _Hightxt = value
        End Set
    End Property

    Private _Hightxt_Len As Integer
    <XmlElement("HIGHTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Hightxt_Len() As Integer
        Get
            Return _Hightxt_Len
        End Get
        Set(ByVal value As Integer)
            _Hightxt_Len = value
        End Set
    End Property

    Private _Hrytxt As String
    <XmlElement("HRYTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Hrytxt() As String
        Get
            Return _Hrytxt
        End Get
        Set(ByVal value As String)
            _Hrytxt = value
        End Set
    End Property

    Private _Hrytxt_Len As Integer
    <XmlElement("HRYTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Hrytxt_Len() As Integer
        Get
            Return _Hrytxt_Len
        End Get
        Set(ByVal value As Integer)
            _Hrytxt_Len = value
        End Set
    End Property

    Private _Vtxt As String
    <XmlElement("VTXT", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Vtxt() As String
        Get
            Return _Vtxt
        End Get
        Set(ByVal value As String)
            _Vtxt = value
        End Set
    End Property

    Private _Vtxt_Len As Integer
    <XmlElement("VTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Vtxt_Len() As Integer
        Get
            Return _Vtxt_Len
        End Get
        Set(ByVal value As Integer)
            _Vtxt_Len = value
        End Set
    End Property

    Private _Help_Avail As String
    <XmlElement("HELP_AVAIL", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Help_Avail() As String
        Get
            Return _Help_Avail
        End Get
        Set(ByVal value As String)
            _Help_Avail = value
        End Set
    End Property

    Private _Msg_Nr As String
    <XmlElement("MSG_NR", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Msg_Nr() As String
        Get
            Return _Msg_Nr
        End Get
        Set(ByVal value As String)
            _Msg_Nr = value
        End Set
    End Property

    Private _Iobjnm As String
    <XmlElement("IOBJNM", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Iobjnm() As String
        Get
            Return _Iobjnm
        End Get
        Set(ByVal value As String)
            _Iobjnm = value
        End Set
    End Property

    ''' <summary>
    ''' Adding, removing or reordering a property here without the same change in RRX_VAR makes the
    ''' two classes produce different XML.
    ''' </summary>
    Private _Low_Cmp As String
    <XmlElement("LOW_CMP", Form:=XmlSchemaForm.Unqualified)> _
    Public Property Low_Cmp() As String
        Get
            Return _Low_Cmp
        End Get
        Set(ByVal value As String)
            _Low_Cmp = value
        End Set
    End Property


End Class

''' <summary>
''' Wraps one string in a BOOL element. The value stays text, so no conversion to Boolean happens
''' here and any string is accepted.
''' </summary>
<Serializable()> _
Public Class RSBOOL

    Private _BOOL As String
    <XmlElement("BOOL", Form:=XmlSchemaForm.Unqualified)> _
    Public Property BOOL() As String
        Get
            Return _BOOL
        End Get
        Set(ByVal value As String)
            _BOOL = value
        End Set
    End Property

End Class

''' <summary>
''' Holds a single LINE string; RSBO_S_CHARLINETable keeps these rows in the order List stores them.
''' </summary>
<Serializable()> _
Public Class RSBO_S_CHARLINE

    Private _LINE As String
    <XmlElement("LINE", Form:=XmlSchemaForm.Unqualified)> _
    Public Property LINE() As String
        Get
            Return _LINE
        End Get
        Set(ByVal value As String)
            _LINE = value
        End Set
    End Property


End Class

''' <summary>
''' Same forwarding members as RRX_T_W3QUERY, typed for RSBO_S_CHARLINE. Rows stay in Add order
''' unless Insert places one elsewhere.
''' </summary>
<Serializable()> _
Public Class RSBO_S_CHARLINETable : Inherits BExTable

    Public Function GetElementType() As Type
        Return GetType(RSBO_S_CHARLINE)
    End Function

    Public Function CreateNewRow() As Object
        Return New RSBO_S_CHARLINE
    End Function

    Default Public Property Item(ByVal Index As Integer) As RSBO_S_CHARLINE
        Get
            ' The CType cast throws InvalidCastException if the slot holds any other type.
            Return CType(Me.List(Index), RSBO_S_CHARLINE)
        End Get
        Set(ByVal Value As RSBO_S_CHARLINE)
            Me.List(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As RSBO_S_CHARLINE) As Integer
        Return Me.List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As RSBO_S_CHARLINE)
        Me.List.Insert(Index, Value)
    End Sub

    Public Function IndexOf(ByVal Value As RSBO_S_CHARLINE) As Integer
        Return Me.List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RSBO_S_CHARLINE) As Boolean
        Return Me.List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As RSBO_S_CHARLINE)
        Me.List.Remove(Value)
    End Sub

    Public Sub CopyTo(ByVal [Array]() As RSBO_S_CHARLINE, ByVal Index As Integer)
        Me.List.CopyTo([Array], Index)
    End Sub

End Class

''' <summary>
''' Combines string, Integer, Short and byte-array properties; CLUSTD is the only binary one.
''' </summary>
<Serializable()> _
Public Class RSRWBSTORE

    Private _WORKBOOKID As String
    <XmlElement("WORKBOOKID", Form:=XmlSchemaForm.Unqualified)> _
    Public Property WORKBOOKID() As String
        Get
            Return _WORKBOOKID
        End Get
        Set(ByVal value As String)
            _WORKBOOKID = value
        End Set
    End Property

    Private _OBJVERS As String
    <XmlElement("OBJVERS", Form:=XmlSchemaForm.Unqualified)> _
    Public Property OBJVERS() As String
        Get
            Return _OBJVERS
        End Get
        Set(ByVal value As String)
            _OBJVERS = value
        End Set
    End Property

    ''' <summary>
    ''' Integer defaults to 0, so an unset LINENUMBER is written as 0 rather than left out.
    ''' </summary>
    Private _LINENUMBER As Integer
    <XmlElement("LINENUMBER", Form:=XmlSchemaForm.Unqualified)> _
    Public Property LINENUMBER() As Integer
        Get
            Return _LINENUMBER
        End Get
        Set(ByVal value As Integer)
            _LINENUMBER = value
        End Set
    End Property

    ''' <summary>
    ''' Short limits CLUSTR to -32768 through 32767, and XML text outside that range fails when
    ''' deserialized.
    ''' </summary>
    Private _CLUSTR As Short
    <XmlElement("CLUSTR", Form:=XmlSchemaForm.Unqualified)> _
    Public Property CLUSTR() As Short
        Get
            Return _CLUSTR
        End Get
        Set(ByVal value As Short)
            _CLUSTR = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer writes a Byte() as base64 text inside the CLUSTD element. The property hands
    ''' out and takes the array reference itself, so changing the returned array changes the stored
    ''' data.
    ''' </summary>
    Private _CLUSTD() As Byte
    <XmlElement("CLUSTD", Form:=XmlSchemaForm.Unqualified)> _
    Public Property CLUSTD() As Byte()
        Get
            Return _CLUSTD
        End Get
        Set(ByVal value As Byte())
            _CLUSTD = value
        End Set
    End Property

End Class

''' <summary>
''' Typed list of RSRWBSTORE rows with the same forwarding members as the other tables.
''' </summary>
<Serializable()> _
Public Class RSRWBSTORETable : Inherits BExTable

    Public Function GetElementType() As Type
        Return GetType(RSRWBSTORE)
    End Function

    Public Function CreateNewRow() As Object
        Return New RSRWBSTORE
    End Function

    Default Public Property Item(ByVal Index As Integer) As RSRWBSTORE
        Get
            ' The cast here throws InvalidCastException if the slot holds anything other than an
            ' RSRWBSTORE.
            Return CType(Me.List(Index), RSRWBSTORE)
        End Get
        Set(ByVal Value As RSRWBSTORE)
            Me.List(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As RSRWBSTORE) As Integer
        Return Me.List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As RSRWBSTORE)
        Me.List.Insert(Index, Value)
    End Sub

    Public Function IndexOf(ByVal Value As RSRWBSTORE) As Integer
        Return Me.List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RSRWBSTORE) As Boolean
        Return Me.List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As RSRWBSTORE)
        Me.List.Remove(Value)
    End Sub

    Public Sub CopyTo(ByVal [Array]() As RSRWBSTORE, ByVal Index As Integer)
        Me.List.CopyTo([Array], Index)
    End Sub

End Class

''' <summary>
''' Holds RRX_VAR rows, while RSR_PREC_T_VAR_740 holds RRX_X_VAR rows. Because both row classes
''' produce the same child elements, the two tables differ only in their .NET types.
''' </summary>
<Serializable()> _
Public Class RSR_PREC_T_VAR : Inherits BExTable

    Public Function GetElementType() As Type
        Return GetType(RRX_VAR)
    End Function

    Public Function CreateNewRow() As Object
        Return New RRX_VAR
    End Function

    Default Public Property Item(ByVal Index As Integer) As RRX_VAR
        Get
            Return CType(Me.List(Index), RRX_VAR)
        End Get
        Set(ByVal Value As RRX_VAR)
            Me.List(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes only RRX_VAR, so an RRX_X_VAR row has to be copied field by field before it can be
    ''' added here.
    ''' </summary>
    Public Function Add(ByVal Value As RRX_VAR) As Integer
        Return Me.List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As RRX_VAR)
        Me.List.Insert(Index, Value)
    End Sub

    Public Function IndexOf(ByVal Value As RRX_VAR) As Integer
        Return Me.List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RRX_VAR) As Boolean
        Return Me.List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As RRX_VAR)
        Me.List.Remove(Value)
    End Sub

    Public Sub CopyTo(ByVal [Array]() As RRX_VAR, ByVal Index As Integer)
        Me.List.CopyTo([Array], Index)
    End Sub

End Class

''' <summary>
''' Counterpart of RSR_PREC_T_VAR for RRX_X_VAR rows; the typed members reject RRX_VAR at compile
''' time.
''' </summary>
<Serializable()> _
Public Class RSR_PREC_T_VAR_740 : Inherits BExTable

    Public Function GetElementType() As Type
        Return GetType(RRX_X_VAR)
    End Function

    Public Function CreateNewRow() As Object
        Return New RRX_X_VAR
    End Function

    Default Public Property Item(ByVal Index As Integer) As RRX_X_VAR
        Get
            ' Casting to RRX_X_VAR makes an RRX_VAR placed in List through an untyped path fail
            ' here with InvalidCastException.
            Return CType(Me.List(Index), RRX_X_VAR)
        End Get
        Set(ByVal Value As RRX_X_VAR)
            Me.List(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As RRX_X_VAR) As Integer
        Return Me.List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As RRX_X_VAR)
        Me.List.Insert(Index, Value)
    End Sub

    Public Function IndexOf(ByVal Value As RRX_X_VAR) As Integer
        Return Me.List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RRX_X_VAR) As Boolean
        Return Me.List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As RRX_X_VAR)
        Me.List.Remove(Value)
    End Sub

    Public Sub CopyTo(ByVal [Array]() As RRX_X_VAR, ByVal Index As Integer)
        Me.List.CopyTo([Array], Index)
    End Sub

End Class

''' <summary>
''' Two-field status record. CURRENT_ACTIVITY is free text with no fixed set of values enforced
''' here.
''' </summary>
<Serializable()> _
Public Class RSR_S_PREC_STATE

    Private _CURRENT_ACTIVITY As String
    <XmlElement("CURRENT_ACTIVITY", Form:=XmlSchemaForm.Unqualified)> _
    Public Property CURRENT_ACTIVITY() As String
        Get
            Return _CURRENT_ACTIVITY
        End Get
        Set(ByVal value As String)
            _CURRENT_ACTIVITY = value
        End Set
    End Property

    ''' <summary>
    ''' Integer that defaults to 0, so a new instance reports zero instances until it is set, and
    ''' the value is always written to XML.
    ''' </summary>
    Private _CURRENT_INSTANCES As Integer
    <XmlElement("CURRENT_INSTANCES", Form:=XmlSchemaForm.Unqualified)> _
    Public Property CURRENT_INSTANCES() As Integer
        Get
            Return _CURRENT_INSTANCES
        End Get
        Set(ByVal value As Integer)
            _CURRENT_INSTANCES = value
        End Set
    End Property

End Class
