' Copies values between NCo 3.0 RFC function parameters and plain .NET objects by reflection,
' pairing each public instance property with the table or structure field of the same name. The
' import helpers read properties from one record, or from every item of a CollectionBase, and
' write them into the function's structure or table rows. The export helpers do the reverse: they
' create records with Activator or fill a given object from the returned fields. CreateRfcFunction
' builds the IRfcFunction from the destination's repository, and the Fill and Get helpers then act
' on that function. Properties with no matching field are ignored, and a Nothing target or source
' object makes the fill helpers return without copying anything.
Imports System.Reflection

#Region "Support"

''' <summary>Support class for RFC data types.</summary>
''' <remarks> Fills RFC tables and structures with data from NCo 3.0 proxy objects.</remarks>
Public Class Nco3Support

    ''' <summary> Fills RFC table with data from NCo 3.0 based collection if values and declared type .</summary>
    ''' <param name="iIRfcFunction">SAP function module used as third argument within the calling client method.</param>
    ''' <param name="iTableName">Name of RFC structure i.e. tablename as uppercase string.</param>
    ''' <param name="iStructureType">Record type of the RFC structure to fill.</param>
    ''' <param name="cCollectionBase">NCo 3.0 based collection with values and declared type .</param>
    Friend Shared Sub FillImportSapTable(ByVal iIRfcFunction As Global.SAP.Middleware.Connector.IRfcFunction, _
                                         ByVal iTableName As String, _
                                         ByVal iStructureType As System.Type, _
                                         ByVal cCollectionBase As System.Collections.CollectionBase)
        ' A Nothing collection leaves the RFC table untouched and the method returns early.
        If (cCollectionBase Is Nothing)
            If (System.Diagnostics.Debugger.IsAttached) Then
                If (CheckForExceptionalEmptyTables(iTableName)) Then

                End If
            End If
            Exit Sub
        End If
        Dim cRfcTable As Global.SAP.Middleware.Connector.IRfcTable = iIRfcFunction.GetTable(iTableName)
        Dim iIndex As Integer
        Dim iPropertyValue As Object
        Dim cSAPRecord As Object = Activator.CreateInstance(iStructureType)
        Dim cPropertyInfoArray As PropertyInfo() = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        ' A VB array bound is the upper index, so this holds Length + 1 entries; only the first
        ' Length are filled and read.
        Dim iFieldIndexes As Integer() = New Integer(cPropertyInfoArray.Length) {}
        Dim iLoop As Integer
        ' Adds one empty row per collection item in a single call, so each row can then be
        ' selected by position, e.g. three items give rows 0 to 2.
        cRfcTable.Append(cCollectionBase.Count)
        For iLoop = 0 To cPropertyInfoArray.Length - 1
            ' TryNameToIndex yields a negative index when the table has no field of that name.
            ' Resolving each index once here spares a name lookup per row.
            iFieldIndexes(iLoop) = cRfcTable.Metadata.TryNameToIndex(cPropertyInfoArray(iLoop).Name)
        Next
        For iRow As Integer = 0 To cCollectionBase.Count - 1
            ' CollectionBase implements IList, which gives positional access; each item must
            ' expose the properties of iStructureType.
            cSAPRecord = CType(cCollectionBase, IList).Item(iRow)
            ' Moves the table cursor so that CurrentRow addresses row iRow.
            cRfcTable.CurrentIndex = iRow
            For iLoop = 0 To cPropertyInfoArray.Length - 1
                iIndex = iFieldIndexes(iLoop)
                If iIndex >= 0 Then
                    iPropertyValue = cPropertyInfoArray(iLoop).GetValue(cSAPRecord, Nothing)
                    ' Nothing values are skipped, so such fields keep the initial value of the
                    ' freshly appended row.
                    If Not (iPropertyValue Is Nothing) Then
                        cRfcTable.CurrentRow(iIndex).SetValue(iPropertyValue)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary> Fills RFC structure with data from NCo 3.0 based class if values and declared type .</summary>
    ''' <param name="iIRfcFunction">SAP function module used as third argument within the calling client method.</param>
    ''' <param name="iStructureName">Name of RFC structure as uppercase string.</param>
    ''' <param name="iStructureType">IRecord type of the RFC structure to fill.</param>
    ''' <param name="cSAPStructure">NCo 3.0 based class with values and declared type .</param>
    ''' <remarks> Serialized XML stream is filled into special BAPI datatype (e.g. BAPI_XML_TABLE).</remarks>
    Friend Shared Sub FillImportSapStructure(ByVal iIRfcFunction As Global.SAP.Middleware.Connector.IRfcFunction, _
                                             ByVal iStructureName As String, _
                                             ByVal iStructureType As System.Type, _
                                             ByVal cSAPStructure As Object)
        If (cSAPStructure Is Nothing)
            If (System.Diagnostics.Debugger.IsAttached) Then
            End If
            Exit Sub
        End If
        Dim cRfcStructure As Global.SAP.Middleware.Connector.IRfcStructure = iIRfcFunction.GetStructure(iStructureName)

        Dim iIndex As Integer
        Dim iPropertyValue As Object
        Dim cPropertyInfo As PropertyInfo
        Dim cPropertyInfoArray As PropertyInfo() = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        For Each cPropertyInfo In cPropertyInfoArray
            ' A single record needs no cached index table; each property is resolved once against
            ' the structure metadata.
            iIndex = cRfcStructure.Metadata.TryNameToIndex(cPropertyInfo.Name)
            If iIndex >= 0 Then
                iPropertyValue = cPropertyInfo.GetValue(cSAPStructure, Nothing)
                If Not (iPropertyValue Is Nothing) Then
                    cRfcStructure(iIndex).SetValue(iPropertyValue)
                End If
            End If
        Next

        ' Assigns the structure whose fields were just set back to the function parameter of the
        ' same name.
        iIRfcFunction.SetValue(iStructureName, cRfcStructure)
    End Sub

    ''' <summary>
    ''' Any exception from the repository lookup or from function creation sets eSubrc to 20000 and
    ''' returns Nothing, so callers must test the result. On success eSubrc keeps whatever value the
    ''' caller passed.
    ''' </summary>
    Friend Shared Function CreateRfcFunction(ByVal iNCoDestination As Global.SAP.Middleware.Connector.RfcDestination, _
                                             ByVal iAbapFunction As String, _
                                             Optional ByRef eSubrc As Integer = 0) As Global.SAP.Middleware.Connector.IRfcFunction
        Try
            Return iNCoDestination.Repository.GetFunctionMetadata(iAbapFunction).CreateFunction
        Catch ex As Exception
            eSubrc = 20000
            Return Nothing
        End Try
    End Function

    Friend Shared Sub FillExportSapStructure(ByVal iIRfcFunction As Global.SAP.Middleware.Connector.IRfcFunction, _
                                             ByVal iStructureName As String, _
                                             ByVal iStructureType As System.Type, _
                                             ByVal cSAPStructure As Object)
        If (cSAPStructure Is Nothing)
            If (System.Diagnostics.Debugger.IsAttached) Then
            End If
            Exit Sub
        End If
        Dim cRfcStructure As Global.SAP.Middleware.Connector.IRfcStructure = iIRfcFunction.GetStructure(iStructureName)

        Dim iIndex As Integer
        Dim cSAPRecord As Object
        Dim cPropertyInfoArray As PropertyInfo() = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        Dim iFieldIndexes As Integer() = New Integer(cPropertyInfoArray.Length) {}
        Dim iLoop As Integer

        For iLoop = 0 To cPropertyInfoArray.Length - 1
            iFieldIndexes(iLoop) = cRfcStructure.Metadata.TryNameToIndex(cPropertyInfoArray(iLoop).Name)
        Next
        ' cSAPRecord refers to the caller's object, so the properties are set on that instance and
        ' nothing new is created.
        cSAPRecord = cSAPStructure
        For iLoop = 0 To cPropertyInfoArray.Length - 1
            iIndex = iFieldIndexes(iLoop)
            If iIndex >= 0 Then
                ' The field value is assigned as GetValue returns it. If its type does not fit the
                ' property, PropertyInfo.SetValue throws.
                cPropertyInfoArray(iLoop).SetValue(cSAPRecord, cRfcStructure.GetValue(iIndex), Nothing)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Rows are added to the collection the caller supplies; existing items are kept.
    ''' </summary>
    Friend Shared Sub FillExportSapTable(ByVal iIRfcFunction As Global.SAP.Middleware.Connector.IRfcFunction, _
                                         ByVal iTableName As String, _
                                         ByVal iStructureType As System.Type, _
                                         ByRef cCollectionBase As System.Collections.CollectionBase)
        Dim cRfcTable As Global.SAP.Middleware.Connector.IRfcTable = iIRfcFunction.GetTable(iTableName)

        Dim iIndex As Integer
        Dim cPropertyInfoArray As PropertyInfo() = iStructureType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
        Dim iFieldIndexes As Integer() = New Integer(cPropertyInfoArray.Length) {}
        Dim iLoop As Integer
        ' Returns before reading any rows when no collection is supplied.
        If cCollectionBase Is Nothing Then
            If System.Diagnostics.Debugger.IsAttached Then
                If CheckForExceptionalEmptyTables(iTableName) Then

                End If
            End If
            Exit Sub
        End If
        For iLoop = 0 To cPropertyInfoArray.Length - 1
            iFieldIndexes(iLoop) = cRfcTable.Metadata.TryNameToIndex(cPropertyInfoArray(iLoop).Name)
        Next
        ' A table with RowCount 0 adds nothing to the collection.
        For iRow As Integer = 0 To cRfcTable.RowCount - 1
            cRfcTable.CurrentIndex = iRow
            ' Activator.CreateInstance needs a public parameterless constructor on iStructureType.
            Dim cSAPRecord As Object = Activator.CreateInstance(iStructureType)
            ' The record is added before its properties are set. Because it is a reference, the
            ' values set below show up in the collection item.
            CType(cCollectionBase, IList).Add(cSAPRecord)
            For iLoop = 0 To cPropertyInfoArray.Length - 1
                iIndex = iFieldIndexes(iLoop)
                If iIndex >= 0 Then
                    cPropertyInfoArray(iLoop).SetValue(cSAPRecord, cRfcTable.GetValue(iIndex), Nothing)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns True only when the table name is one of the listed names and the current stack trace
    ''' text contains one of the caller names paired with it. The fill helpers call it only for a
    ''' Nothing collection while a debugger is attached.
    ''' </summary>
    Private Shared Function CheckForExceptionalEmptyTables(ByVal iTableName As String) As Boolean
        Dim iRetVal As Boolean = False
        ' The match is a plain substring test on the stack trace text, so it depends on the method
        ' names that appear in the stack.
        Dim iCallingStackString As String = System.Environment.StackTrace
        ' Table names not listed here fall through and give False.
        Select Case iTableName
            Case "C_T_ELTTXT"
                If iCallingStackString.Contains("RZX0rfc.rszxComponentGet") OrElse iCallingStackString.Contains("RZX0rfc.rszxComponentSetNew") Then
                    iRetVal = True
                End If
            Case "E_T_TREESTRUCTURE", "E_T_WHERE_USED_LIST"
                If iCallingStackString.Contains("RZX0rfc.rszxWhereUsedListGet") Then
                    iRetVal = True
                End If
            Case "I_T_INFO_OBJECT"
                If iCallingStackString.Contains("RZX0rfc.rszxSingleInfoObjectGet") Then
                    iRetVal = True
                End If
            Case "I_T_STATISTIC_INFO"
                If iCallingStackString.Contains("RSBOLAP_BICSnco3.RSBOLAP_BICS_GET_OLAP_STATISTI") OrElse iCallingStackString.Contains("RSBOLAP_BICS_CONSUMERnco3.BICS_GET_Serialized_Queryview") Then
                    iRetVal = True
                End If
        End Select
        Return iRetVal
    End Function

    Friend Shared Sub FillExportSapTableXML(ByVal iIRfcFunction As Global.SAP.Middleware.Connector.IRfcFunction, _
                                         ByVal iTableName As String, _
                                         ByVal iTableType As System.Type, _
                                         ByRef cCollectionBase As System.Collections.CollectionBase)

    End Sub

    ''' <summary>
    ''' Reads the named export parameter as a string. An RfcBaseException, for example from an
    ''' unknown name, yields Nothing; other exception types propagate to the caller.
    ''' </summary>
    Friend Shared Function GetExportParameter(ByVal iIRfcFunction As Global.SAP.Middleware.Connector.IRfcFunction, _
                                               ByVal iName As String) As String
        Dim iRetVal As String = Nothing
        Try
            iRetVal = iIRfcFunction.GetString(iName)
        Catch ex As Global.SAP.Middleware.Connector.RfcBaseException

        End Try
        Return iRetVal
    End Function

    ''' <summary>
    ''' Looks up the property with the caller's binding flags and returns its value's ToString. A
    ''' missing property, a Nothing value or any exception gives Nothing; for example, a Nothing
    ''' iObject raises inside the Try and returns Nothing.
    ''' </summary>
    Friend Shared Function GetPropertyStringValue(ByVal iObject As Object, _
                                                  ByVal propertyName As String, _
                                                  ByVal flags As System.Reflection.BindingFlags) As String
        Dim iProperty As System.Reflection.PropertyInfo
        Dim iResult As Object = Nothing
        Try
            iProperty = iObject.GetType.GetProperty(propertyName, flags)
            If Not (iProperty Is Nothing) Then
                iResult = iProperty.GetValue(iObject, Nothing)
            End If
        Catch ex As Exception
        End Try
        If iResult IsNot Nothing Then
            Return iResult.ToString
        End If
        Return Nothing
    End Function

End Class

#End Region
