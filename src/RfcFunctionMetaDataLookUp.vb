' Builds a custom metadata repository for the SAP .NET Connector by reflecting over the public
' methods of BExPreCalcRFCServerImpl and keeping those marked with RfcServerFunctionAttribute. For
' each marked method it creates function metadata under the attribute's name. It then attaches
' import, export, changing and table parameters that are declared by hand and chosen by that name
' in a Select Case. The filled repository goes back to the caller, so the names and layouts
' written here have to match what the calling system sends. The order of the AddParameter and
' AddField calls sets the order of parameters and fields in the metadata.
Imports System.Reflection
Imports SAP.Middleware.Connector

''' <summary>
''' Holds no state: its only member is a shared factory, so each caller gets metadata built from
''' scratch.
''' </summary>
Public Class RfcFunctionMetaDataLookUp

    ' if you change function signature in the RFC function you have to do it here, too
    Shared Function PrepareRfcFunctionMetaData() As RfcCustomRepository

        ' A new repository is built and filled on every call, and no instance is cached or shared
        ' between calls.
        Dim repository As RfcCustomRepository = New RfcCustomRepository
        ' GetMethods with no arguments returns public instance and static methods, including
        ' inherited ones, so a non-public method carrying the attribute is never registered.
        For Each m As MethodInfo In GetType(BExPreCalcRFCServerImpl).GetMethods

            ' With inherit set to True, an attribute declared on an overridden base method is also
            ' found; the result is Nothing when the method has no such attribute.
            Dim functionAttribute As RfcServerFunctionAttribute = CType(Attribute.GetCustomAttribute(m, GetType(RfcServerFunctionAttribute), True), RfcServerFunctionAttribute)
            ' Methods without the attribute are skipped, so helper methods on the server class
            ' never reach the repository.
            If Not functionAttribute Is Nothing Then
                ' The function is named after the attribute's Name, not the .NET method name, and
                ' that same string is what the Select Case below matches on.
                Dim metaData As New RfcFunctionMetadata(functionAttribute.Name)
                ' These two locals are reused across every table in a case, but each table gets a
                ' freshly constructed structure. That way, adding fields for a later table never
                ' changes an earlier one.
                Dim tableMetaData As RfcTableMetadata
                Dim structureMetaData As RfcStructureMetadata
                ' The strings are compared exactly. A name that matches no case falls through with
                ' no parameters and is still added to the repository below with an empty
                ' signature.
                Select Case metaData.Name
                    Case "RS_PREC_GET_SERVER_STATUS"
                        structureMetaData = New RfcStructureMetadata("RSR_S_PREC_STATE")
                        ' Only the four-argument constructor is used here, with two equal numbers
                        ' and no offsets, unlike the other structures in this method, which spell
                        ' out offsets.
                        structureMetaData.AddField(New RfcFieldMetadata("CURRENT_ACTIVITY", RfcDataType.STRING, 100, 100))
                        structureMetaData.AddField(New RfcFieldMetadata("CURRENT_INSTANCES", RfcDataType.INT, 10, 10))
                        ' The state structure is returned as a single export parameter, not as a
                        ' table.
                        metaData.AddParameter(New RfcParameterMetadata("E_S_STATE", structureMetaData, RfcDirection.EXPORT, False))
                    Case "RS_PREC_LAUNCH_EXCEL"
                        ' All seven launch parameters are plain string imports, so no lengths or
                        ' offsets are needed for them.
                        metaData.AddParameter(New RfcParameterMetadata("GWHOST", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("GWSERVICE", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("JOBNAME", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("NEWVERSION", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("SESSIONID", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("SYSNO", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("USER", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        ' This message structure is declared identically in three places; a change
                        ' to its layout has to be repeated in each copy.
                        structureMetaData = New RfcStructureMetadata("BICS_PROV_MESSAGE")
                        ' The six-argument form takes name, type, non-Unicode length, non-Unicode
                        ' offset, Unicode length and Unicode offset. The INT field is 4 bytes at
                        ' offset 0 in both layouts.
                        structureMetaData.AddField(New RfcFieldMetadata("CONTEXT_ID", RfcDataType.INT, 4, 0, 4, 0))
                        ' In the Unicode layout a CHAR field takes twice its non-Unicode length,
                        ' so offsets drift apart. MSGTY sits at 4 in both layouts, but MSGID then
                        ' starts at 4+1=5 in one and 4+2=6 in the other.
                        structureMetaData.AddField(New RfcFieldMetadata("MSGTY", RfcDataType.CHAR, 1, 4, 2, 4))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGID", RfcDataType.CHAR, 20, 5, 40, 6))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGNO", RfcDataType.CHAR, 3, 25, 6, 46))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV1", RfcDataType.CHAR, 50, 28, 100, 52))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV2", RfcDataType.CHAR, 50, 78, 100, 152))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV3", RfcDataType.CHAR, 50, 128, 100, 252))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV4", RfcDataType.CHAR, 50, 178, 100, 352))
                        ' TEXT starts right after MSGV4: 178+50=228 non-Unicode and 352+100=452
                        ' Unicode, so each row ends at 448 and 892 bytes.
                        structureMetaData.AddField(New RfcFieldMetadata("TEXT", RfcDataType.CHAR, 220, 228, 440, 452))
                        ' The table takes the parameter's name and uses the message structure as
                        ' its row type.
                        tableMetaData = New RfcTableMetadata("E_T_MESSAGE", structureMetaData)
                        ' RfcDirection.TABLES lets the table carry rows in either direction, as
                        ' opposed to the scalar imports declared above.
                        metaData.AddParameter(New RfcParameterMetadata("E_T_MESSAGE", tableMetaData, RfcDirection.TABLES, False))
                    Case "RS_PREC_PRECALCULATE"
                        ' These five string imports are the same as in the 740 case, so a
                        ' signature change usually belongs in both cases.
                        metaData.AddParameter(New RfcParameterMetadata("I_JOBNAME", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_REQUESTEDTYPE", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_SESSIONID", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_TRANSPRINTER", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_VARIANT", RfcDataType.STRING, RfcDirection.IMPORT, False))

                        ' The binary workbook store layout is identical in both precalculation
                        ' cases.
                        structureMetaData = New RfcStructureMetadata("RSRWBSTORE")
                        structureMetaData.AddField(New RfcFieldMetadata("WORKBOOKID", RfcDataType.CHAR, 25, 0, 50, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("OBJVERS", RfcDataType.CHAR, 1, 25, 2, 50))
                        ' The numbers show a gap before the INT field: 25+1=26 non-Unicode is
                        ' raised to 28, while 50+2=52 Unicode is left as it is.
                        structureMetaData.AddField(New RfcFieldMetadata("LINENUMBER", RfcDataType.INT, 4, 28, 4, 52))
                        structureMetaData.AddField(New RfcFieldMetadata("CLUSTR", RfcDataType.INT2, 2, 32, 2, 56))
                        ' The BYTE field keeps 2886 bytes in both layouts because raw bytes are
                        ' not widened for Unicode, so its two offsets differ only by what comes
                        ' before it.
                        structureMetaData.AddField(New RfcFieldMetadata("CLUSTD", RfcDataType.BYTE, 2886, 34, 2886, 58))

                        tableMetaData = New RfcTableMetadata("C_T_BIN_FILE", structureMetaData)
                        ' The binary workbook content is exchanged through this table.
                        metaData.AddParameter(New RfcParameterMetadata("C_T_BIN_FILE", tableMetaData, RfcDirection.TABLES, False))

                        ' A second, separate message structure object is built with the same
                        ' layout as the one in the launch case.
                        structureMetaData = New RfcStructureMetadata("BICS_PROV_MESSAGE")
                        structureMetaData.AddField(New RfcFieldMetadata("CONTEXT_ID", RfcDataType.INT, 4, 0, 4, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGTY", RfcDataType.CHAR, 1, 4, 2, 4))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGID", RfcDataType.CHAR, 20, 5, 40, 6))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGNO", RfcDataType.CHAR, 3, 25, 6, 46))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV1", RfcDataType.CHAR, 50, 28, 100, 52))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV2", RfcDataType.CHAR, 50, 78, 100, 152))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV3", RfcDataType.CHAR, 50, 128, 100, 252))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV4", RfcDataType.CHAR, 50, 178, 100, 352))
                        structureMetaData.AddField(New RfcFieldMetadata("TEXT", RfcDataType.CHAR, 220, 228, 440, 452))
                        tableMetaData = New RfcTableMetadata("E_T_MESSAGE", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("E_T_MESSAGE", tableMetaData, RfcDirection.TABLES, False))

                        ' Name/value rows: NAME is 30 characters at 0, and VALUE is 250 characters
                        ' at 30 non-Unicode or 60 Unicode.
                        structureMetaData = New RfcStructureMetadata("RRX_S_W3QUERY")
                        structureMetaData.AddField(New RfcFieldMetadata("NAME", RfcDataType.CHAR, 30, 0, 60, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("VALUE", RfcDataType.CHAR, 250, 30, 500, 60))
                        tableMetaData = New RfcTableMetadata("I_T_SERVERPROPERTIES", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("I_T_SERVERPROPERTIES", tableMetaData, RfcDirection.TABLES, False))

                        '' old table RRX_VAR
                        structureMetaData = New RfcStructureMetadata("RRX_VAR")
                        ' This narrower variable layout is used only by the non-740 precalculation
                        ' function; the 740 case declares wider fields under the same I_T_VAR
                        ' parameter name.
                        structureMetaData.AddField(New RfcFieldMetadata("VNAM", RfcDataType.CHAR, 30, 0, 60, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("VARTYP", RfcDataType.CHAR, 1, 30, 2, 60))
                        structureMetaData.AddField(New RfcFieldMetadata("VPARSEL", RfcDataType.CHAR, 1, 31, 2, 62))
                        structureMetaData.AddField(New RfcFieldMetadata("SIGN", RfcDataType.CHAR, 1, 32, 2, 64))
                        structureMetaData.AddField(New RfcFieldMetadata("OPT", RfcDataType.CHAR, 2, 33, 4, 66))
                        structureMetaData.AddField(New RfcFieldMetadata("LOW", RfcDataType.CHAR, 60, 35, 120, 70))
                        structureMetaData.AddField(New RfcFieldMetadata("LOW_EXT", RfcDataType.CHAR, 70, 95, 140, 190))
                        structureMetaData.AddField(New RfcFieldMetadata("HIGH", RfcDataType.CHAR, 60, 165, 120, 330))
                        structureMetaData.AddField(New RfcFieldMetadata("HIGH_EXT", RfcDataType.CHAR, 70, 225, 140, 450))
                        structureMetaData.AddField(New RfcFieldMetadata("LOWTXT", RfcDataType.CHAR, 60, 295, 120, 590))
                        ' The length field is raised to a 4-byte boundary. LOWTXT ends at
                        ' 295+60=355 non-Unicode, giving offset 356, and at 590+120=710 Unicode,
                        ' giving offset 712.
                        structureMetaData.AddField(New RfcFieldMetadata("LOWTXT_LEN", RfcDataType.INT, 4, 356, 4, 712))
                        structureMetaData.AddField(New RfcFieldMetadata("HIGHTXT", RfcDataType.CHAR, 60, 360, 120, 716))
                        structureMetaData.AddField(New RfcFieldMetadata("HIGHTXT_LEN", RfcDataType.INT, 4, 420, 4, 836))
                        structureMetaData.AddField(New RfcFieldMetadata("HRYTXT", RfcDataType.CHAR, 60, 424, 120, 840))
                        structureMetaData.AddField(New RfcFieldMetadata("HRYTXT_LEN", RfcDataType.INT, 4, 484, 4, 960))
                        structureMetaData.AddField(New RfcFieldMetadata("VTXT", RfcDataType.CHAR, 60, 488, 120, 964))
                        structureMetaData.AddField(New RfcFieldMetadata("VTXT_LEN", RfcDataType.INT, 4, 548, 4, 1084))
                        ' After the last INT field the one-character fields pack tightly again:
                        ' HELP_AVAIL at 548+4=552, then MSG_NR at 553.
                        structureMetaData.AddField(New RfcFieldMetadata("HELP_AVAIL", RfcDataType.CHAR, 1, 552, 2, 1088))
                        structureMetaData.AddField(New RfcFieldMetadata("MSG_NR", RfcDataType.CHAR, 3, 553, 6, 1090))
                        structureMetaData.AddField(New RfcFieldMetadata("IOBJNM", RfcDataType.CHAR, 30, 556, 60, 1096))
                        structureMetaData.AddField(New RfcFieldMetadata("LOW_CMP", RfcDataType.CHAR, 60, 586, 120, 1156))
                        ' The variable table's parameter name is the same in both precalculation
                        ' cases, and only its row structure differs.
                        tableMetaData = New RfcTableMetadata("I_T_VAR", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("I_T_VAR", tableMetaData, RfcDirection.TABLES, False))

                        ' The properties row structure is built again for each table parameter
                        ' instead of being shared between I_T_SERVERPROPERTIES and
                        ' I_T_WORKBOOKPROPERTIES.
                        structureMetaData = New RfcStructureMetadata("RRX_S_W3QUERY")
                        structureMetaData.AddField(New RfcFieldMetadata("NAME", RfcDataType.CHAR, 30, 0, 60, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("VALUE", RfcDataType.CHAR, 250, 30, 500, 60))
                        tableMetaData = New RfcTableMetadata("I_T_WORKBOOKPROPERTIES", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("I_T_WORKBOOKPROPERTIES", tableMetaData, RfcDirection.TABLES, False))
                    ' Mirrors the previous case field for field, except for the wider row
                    ' structure of I_T_VAR.
                    Case "RS_PREC_PRECALCULATE_740"
                        metaData.AddParameter(New RfcParameterMetadata("I_JOBNAME", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_REQUESTEDTYPE", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_SESSIONID", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_TRANSPRINTER", RfcDataType.STRING, RfcDirection.IMPORT, False))
                        metaData.AddParameter(New RfcParameterMetadata("I_VARIANT", RfcDataType.STRING, RfcDirection.IMPORT, False))

                        structureMetaData = New RfcStructureMetadata("RSRWBSTORE")
                        structureMetaData.AddField(New RfcFieldMetadata("WORKBOOKID", RfcDataType.CHAR, 25, 0, 50, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("OBJVERS", RfcDataType.CHAR, 1, 25, 2, 50))
                        structureMetaData.AddField(New RfcFieldMetadata("LINENUMBER", RfcDataType.INT, 4, 28, 4, 52))
                        structureMetaData.AddField(New RfcFieldMetadata("CLUSTR", RfcDataType.INT2, 2, 32, 2, 56))
                        structureMetaData.AddField(New RfcFieldMetadata("CLUSTD", RfcDataType.BYTE, 2886, 34, 2886, 58))

                        tableMetaData = New RfcTableMetadata("C_T_BIN_FILE", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("C_T_BIN_FILE", tableMetaData, RfcDirection.TABLES, False))

                        structureMetaData = New RfcStructureMetadata("BICS_PROV_MESSAGE")
                        structureMetaData.AddField(New RfcFieldMetadata("CONTEXT_ID", RfcDataType.INT, 4, 0, 4, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGTY", RfcDataType.CHAR, 1, 4, 2, 4))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGID", RfcDataType.CHAR, 20, 5, 40, 6))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGNO", RfcDataType.CHAR, 3, 25, 6, 46))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV1", RfcDataType.CHAR, 50, 28, 100, 52))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV2", RfcDataType.CHAR, 50, 78, 100, 152))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV3", RfcDataType.CHAR, 50, 128, 100, 252))
                        structureMetaData.AddField(New RfcFieldMetadata("MSGV4", RfcDataType.CHAR, 50, 178, 100, 352))
                        structureMetaData.AddField(New RfcFieldMetadata("TEXT", RfcDataType.CHAR, 220, 228, 440, 452))
                        tableMetaData = New RfcTableMetadata("E_T_MESSAGE", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("E_T_MESSAGE", tableMetaData, RfcDirection.TABLES, False))

                        structureMetaData = New RfcStructureMetadata("RRX_S_W3QUERY")
                        structureMetaData.AddField(New RfcFieldMetadata("NAME", RfcDataType.CHAR, 30, 0, 60, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("VALUE", RfcDataType.CHAR, 250, 30, 500, 60))
                        tableMetaData = New RfcTableMetadata("I_T_SERVERPROPERTIES", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("I_T_SERVERPROPERTIES", tableMetaData, RfcDirection.TABLES, False))

                        ' Wider variable layout: LOW, LOW_EXT, HIGH, HIGH_EXT and LOW_CMP grow to
                        ' 250 characters, and LOWTXT and HIGHTXT grow to 1333, which shifts every
                        ' later offset.
                        structureMetaData = New RfcStructureMetadata("RRX_X_VAR")
                        structureMetaData.AddField(New RfcFieldMetadata("VNAM", RfcDataType.CHAR, 30, 0, 60, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("VARTYP", RfcDataType.CHAR, 1, 30, 2, 60))
                        structureMetaData.AddField(New RfcFieldMetadata("VPARSEL", RfcDataType.CHAR, 1, 31, 2, 62))
                        structureMetaData.AddField(New RfcFieldMetadata("SIGN", RfcDataType.CHAR, 1, 32, 2, 64))
                        structureMetaData.AddField(New RfcFieldMetadata("OPT", RfcDataType.CHAR, 2, 33, 4, 66))
                        structureMetaData.AddField(New RfcFieldMetadata("LOW", RfcDataType.CHAR, 250, 35, 500, 70))
                        structureMetaData.AddField(New RfcFieldMetadata("LOW_EXT", RfcDataType.CHAR, 250, 285, 500, 570))
                        structureMetaData.AddField(New RfcFieldMetadata("HIGH", RfcDataType.CHAR, 250, 535, 500, 1070))
                        structureMetaData.AddField(New RfcFieldMetadata("HIGH_EXT", RfcDataType.CHAR, 250, 785, 500, 1570))
                        structureMetaData.AddField(New RfcFieldMetadata("LOWTXT", RfcDataType.CHAR, 1333, 1035, 2666, 2070))
                        ' LOWTXT ends at 1035+1333=2368 non-Unicode and 2070+2666=4736 Unicode;
                        ' both values are already multiples of 4, so the INT follows directly.
                        structureMetaData.AddField(New RfcFieldMetadata("LOWTXT_LEN", RfcDataType.INT, 4, 2368, 4, 4736))
                        structureMetaData.AddField(New RfcFieldMetadata("HIGHTXT", RfcDataType.CHAR, 1333, 2372, 2666, 4740))
                        ' HIGHTXT ends at 2372+1333=3705, which is raised to 3708; its Unicode
                        ' end, 4740+2666=7406, is raised to 7408.
                        structureMetaData.AddField(New RfcFieldMetadata("HIGHTXT_LEN", RfcDataType.INT, 4, 3708, 4, 7408))
                        structureMetaData.AddField(New RfcFieldMetadata("HRYTXT", RfcDataType.CHAR, 60, 3712, 120, 7412))
                        structureMetaData.AddField(New RfcFieldMetadata("HRYTXT_LEN", RfcDataType.INT, 4, 3772, 4, 7532))
                        structureMetaData.AddField(New RfcFieldMetadata("VTXT", RfcDataType.CHAR, 60, 3776, 120, 7536))
                        structureMetaData.AddField(New RfcFieldMetadata("VTXT_LEN", RfcDataType.INT, 4, 3836, 4, 7656))
                        structureMetaData.AddField(New RfcFieldMetadata("HELP_AVAIL", RfcDataType.CHAR, 1, 3840, 2, 7660))
                        structureMetaData.AddField(New RfcFieldMetadata("MSG_NR", RfcDataType.CHAR, 3, 3841, 6, 7662))
                        structureMetaData.AddField(New RfcFieldMetadata("IOBJNM", RfcDataType.CHAR, 30, 3844, 60, 7668))
                        ' The last field ends at 3874+250=4124 bytes non-Unicode and 7728+500=8228
                        ' Unicode, which is the row size implied by this layout.
                        structureMetaData.AddField(New RfcFieldMetadata("LOW_CMP", RfcDataType.CHAR, 250, 3874, 500, 7728))
                        tableMetaData = New RfcTableMetadata("I_T_VAR", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("I_T_VAR", tableMetaData, RfcDirection.TABLES, False))

                        structureMetaData = New RfcStructureMetadata("RRX_S_W3QUERY")
                        structureMetaData.AddField(New RfcFieldMetadata("NAME", RfcDataType.CHAR, 30, 0, 60, 0))
                        structureMetaData.AddField(New RfcFieldMetadata("VALUE", RfcDataType.CHAR, 250, 30, 500, 60))
                        tableMetaData = New RfcTableMetadata("I_T_WORKBOOKPROPERTIES", structureMetaData)
                        metaData.AddParameter(New RfcParameterMetadata("I_T_WORKBOOKPROPERTIES", tableMetaData, RfcDirection.TABLES, False))
                    Case "RS_PREC_INITIALIZE_LOG"
                        ' The return code is declared as a string export rather than an integer.
                        metaData.AddParameter(New RfcParameterMetadata("E_SUBRC", RfcDataType.STRING, RfcDirection.EXPORT, False))
                    Case "RS_PREC_STOP_RFC_SERVER"
                        ' A single string import is the whole signature of this function.
                        metaData.AddParameter(New RfcParameterMetadata("IDUMMY", RfcDataType.STRING, RfcDirection.IMPORT, False))
                    Case "RS_PREC_GET_CURRENT_LOG"
                        ' CHANGING makes the log a parameter that is both received from and
                        ' returned to the caller.
                        metaData.AddParameter(New RfcParameterMetadata("E_LOG", RfcDataType.STRING, RfcDirection.CHANGING, False))
                End Select

                ' Every attributed method is registered here, whether or not its name matched a
                ' case above.
                repository.AddFunctionMetadata(metaData)
            End If
        Next

        ' The caller receives the fully populated repository; nothing in this method keeps a
        ' reference to it afterwards.
        Return repository
    End Function

End Class
