''' <summary>
''' Converts source-side type information into Modbus slave data types. For a mapped item, the
''' ConnectedProperties member first picks a COM VarEnum (OPC DA) or an OPC UA TypeInfo.
''' VarEnumToDatatype or BuildInTypeToDatatype then turns that into a ModbusSlaveDataType, and
''' anything without a match becomes NotSent. GetVarName hands out numeric variable names from one
''' counter shared by every caller in the process.
''' </summary>
Friend Class SharedFunctions
    Public Const MaxArrayLength As Integer = 120

    Public Shared Function VarEnumToDatatype(ByVal t As Runtime.InteropServices.VarEnum) As Modbus.ModbusSlaveDataType
        'Se cambiano qua i segni, cambiare anche nel metodo reciproco
        Select Case t
            Case Runtime.InteropServices.VarEnum.VT_BOOL
                Return Landador.Modbus.ModbusSlaveDataType._BOOL
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_BOOL
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_BOOL
            ' Signed 8- and 16-bit types share _INT, and their unsigned counterparts share _WORD
            ' below, so VT_I1 and VT_I2 cannot be told apart after the mapping.
            Case Runtime.InteropServices.VarEnum.VT_I2, Runtime.InteropServices.VarEnum.VT_I1
                Return Landador.Modbus.ModbusSlaveDataType._INT
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_I2, Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_I1
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_INT
            Case Runtime.InteropServices.VarEnum.VT_UI1, Runtime.InteropServices.VarEnum.VT_UI2
                Return Landador.Modbus.ModbusSlaveDataType._WORD
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_UI1, Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_UI2
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_WORD
            Case Runtime.InteropServices.VarEnum.VT_I4
                Return Landador.Modbus.ModbusSlaveDataType._DINT
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_I4
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_DINT
            Case Runtime.InteropServices.VarEnum.VT_UI4
                Return Landador.Modbus.ModbusSlaveDataType._DWORD
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_UI4
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_DWORD
            Case Runtime.InteropServices.VarEnum.VT_R4
                Return Landador.Modbus.ModbusSlaveDataType._REAL
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_R4
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_REAL
            ' A 64-bit double maps to _QWORD, matching the UA Double case in
            ' BuildInTypeToDatatype.
            Case Runtime.InteropServices.VarEnum.VT_R8
                Return Landador.Modbus.ModbusSlaveDataType._QWORD
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_R8
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_QWORD
            Case Runtime.InteropServices.VarEnum.VT_I8
                Return Landador.Modbus.ModbusSlaveDataType._LINT
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_I8
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_LINT
            Case Runtime.InteropServices.VarEnum.VT_UI8
                Return Landador.Modbus.ModbusSlaveDataType._ULINT
            Case Runtime.InteropServices.VarEnum.VT_ARRAY Or Runtime.InteropServices.VarEnum.VT_UI8
                Return Landador.Modbus.ModbusSlaveDataType._ARRAY_OF_ULINT
            Case Runtime.InteropServices.VarEnum.VT_BSTR
                Return Landador.Modbus.ModbusSlaveDataType._STRING
            ' Everything else, such as VT_DATE, VT_VARIANT, VT_EMPTY or an array of VT_BSTR,
            ' becomes NotSent.
            Case Else
                Return Landador.Modbus.ModbusSlaveDataType.NotSent
        End Select
    End Function

    ''' <summary>
    ''' Gives a fixed COM type for each property without looking at any item, so Value is always
    ''' VT_BOOL here. There is no Case Else, so a value outside the enum returns 0 (VT_EMPTY), which
    ''' VarEnumToDatatype then turns into NotSent.
    ''' </summary>
    Public Shared Function ConnectedPropertiesToVarEnum(ByVal p As Mapping.ConnectedProperties) As Runtime.InteropServices.VarEnum
        Select Case p
            ' Quality is 16-bit, the timestamp is 64-bit, and each date or time part, from Year
            ' through Millisecond, is 16-bit.
            Case Mapping.ConnectedProperties.Quality
                Return Runtime.InteropServices.VarEnum.VT_I2
            Case Mapping.ConnectedProperties.Timestamp
                Return Runtime.InteropServices.VarEnum.VT_I8
            Case Mapping.ConnectedProperties.Value
                Return Runtime.InteropServices.VarEnum.VT_BOOL
            Case Mapping.ConnectedProperties.Year,
                Mapping.ConnectedProperties.Month,
                Mapping.ConnectedProperties.Day,
                Mapping.ConnectedProperties.Hour,
                Mapping.ConnectedProperties.Minute,
                Mapping.ConnectedProperties.Second,
                Mapping.ConnectedProperties.Millisecond
                Return Runtime.InteropServices.VarEnum.VT_I2
        End Select
    End Function

    ''' <summary>
    ''' Uses the same fixed types as ConnectedPropertiesToVarEnum, except for Value, whose type
    ''' comes from the DA item itself.
    ''' </summary>
    Public Shared Function DAConnectedPropertiesToVarEnum(ByVal item As OPC.DA.OPCItem, ByVal p As Mapping.ConnectedProperties) As Runtime.InteropServices.VarEnum
        Select Case p
            Case Mapping.ConnectedProperties.Quality
                Return Runtime.InteropServices.VarEnum.VT_I2
            Case Mapping.ConnectedProperties.Timestamp
                Return Runtime.InteropServices.VarEnum.VT_I8
            Case Mapping.ConnectedProperties.Year,
                Mapping.ConnectedProperties.Month,
                Mapping.ConnectedProperties.Day,
                Mapping.ConnectedProperties.Hour,
                Mapping.ConnectedProperties.Minute,
                Mapping.ConnectedProperties.Second,
                Mapping.ConnectedProperties.Millisecond
                Return Runtime.InteropServices.VarEnum.VT_I2
            Case Mapping.ConnectedProperties.Value
                ' A RequestedDataType of 0 (VT_EMPTY) means no type was asked for, so the server's
                ' canonical type is used. For example, requested 0 with canonical VT_R4 gives
                ' VT_R4, which VarEnumToDatatype maps to _REAL.
                If item.RequestedDataType = 0 Then
                    Return item.CanonicalDataType
                Else
                    Return item.RequestedDataType
                End If
        End Select
    End Function

    ''' <summary>
    ''' Returns the first numeric name, counting up from the counter, that ma.Variables does not
    ''' contain, and it does not add that name to the area.
    ''' </summary>
    Public Shared Function GetVarName(ma As Modbus.MemoryArea) As String
        ' Because it is Static, the counter lives for the whole process, is shared by all memory
        ' areas and never goes down. If an area holds "0" and "1", the call returns "2". A later
        ' call on an empty area also returns "2", and names freed below the counter are never
        ' handed out again.
        Static varname As Integer = 0
        Do While ma.Variables.Contains(varname.ToString)
            varname += 1
        Loop
        Return varname.ToString
    End Function


    ''' <summary>
    ''' Nothing, or any ValueRank other than scalar (-1) or one dimension (1), gives NotSent, so
    ''' matrices and open ranks such as ScalarOrOneDimension are never sent.
    ''' </summary>
    Public Shared Function BuildInTypeToDatatype(t As Global.Opc.Ua.TypeInfo) As Modbus.ModbusSlaveDataType
        'Se cambiano qua i segni, cambiare anche nel metodo reciproco
        If t Is Nothing Then
            Return Modbus.ModbusSlaveDataType.NotSent
        ElseIf t.ValueRank = Global.Opc.Ua.ValueRanks.Scalar Then
            Select Case t.BuiltInType
                Case Global.Opc.Ua.BuiltInType.String
                    Return Modbus.ModbusSlaveDataType._STRING
                ' A scalar ByteString is a byte sequence, so it maps to _ARRAY_OF_WORD, like
                ' VT_ARRAY Or VT_UI1 in VarEnumToDatatype. One-dimensional arrays of String or
                ' ByteString have no case and become NotSent.
                Case Global.Opc.Ua.BuiltInType.ByteString
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_WORD
                Case Global.Opc.Ua.BuiltInType.[Boolean]
                    Return Modbus.ModbusSlaveDataType._BOOL
                Case Global.Opc.Ua.BuiltInType.SByte, Global.Opc.Ua.BuiltInType.Int16
                    Return Modbus.ModbusSlaveDataType._INT
                Case Global.Opc.Ua.BuiltInType.Byte, Global.Opc.Ua.BuiltInType.UInt16
                    Return Modbus.ModbusSlaveDataType._WORD
                ' The abstract Integer and UInteger types are treated as 32-bit.
                Case Global.Opc.Ua.BuiltInType.Int32, Global.Opc.Ua.BuiltInType.[Integer]
                    Return Modbus.ModbusSlaveDataType._DINT
                Case Global.Opc.Ua.BuiltInType.UInt32, Global.Opc.Ua.BuiltInType.[UInteger]
                    Return Modbus.ModbusSlaveDataType._DWORD
                Case Global.Opc.Ua.BuiltInType.Int64
                    Return Modbus.ModbusSlaveDataType._LINT
                Case Global.Opc.Ua.BuiltInType.UInt64
                    Return Modbus.ModbusSlaveDataType._ULINT
                Case Global.Opc.Ua.BuiltInType.[Float]
                    Return Modbus.ModbusSlaveDataType._REAL
                Case Global.Opc.Ua.BuiltInType.[Double]
                    Return Modbus.ModbusSlaveDataType._QWORD
                Case Else
                    Return Modbus.ModbusSlaveDataType.NotSent
            End Select
        ElseIf t.ValueRank = 1 Then
            Select Case t.BuiltInType
                Case Global.Opc.Ua.BuiltInType.[Boolean]
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_BOOL
                Case Global.Opc.Ua.BuiltInType.SByte, Global.Opc.Ua.BuiltInType.Int16
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_INT
                Case Global.Opc.Ua.BuiltInType.Byte, Global.Opc.Ua.BuiltInType.UInt16
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_WORD
                Case Global.Opc.Ua.BuiltInType.Int32, Global.Opc.Ua.BuiltInType.[Integer]
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_DINT
                Case Global.Opc.Ua.BuiltInType.UInt32, Global.Opc.Ua.BuiltInType.[UInteger]
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_DWORD
                Case Global.Opc.Ua.BuiltInType.Int64
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_LINT
                Case Global.Opc.Ua.BuiltInType.UInt64
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_ULINT
                Case Global.Opc.Ua.BuiltInType.[Float]
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_REAL
                Case Global.Opc.Ua.BuiltInType.[Double]
                    Return Modbus.ModbusSlaveDataType._ARRAY_OF_QWORD
                Case Else
                    Return Modbus.ModbusSlaveDataType.NotSent
            End Select
        Else
            Return Modbus.ModbusSlaveDataType.NotSent
        End If
    End Function

    ''' <summary>
    ''' Returns scalar types (rank -1) for the metadata properties, but for Value it returns the
    ''' type that the item's current value wraps, so the result depends on the value the item holds
    ''' when this is called. An unmatched p returns Nothing, which BuildInTypeToDatatype turns into
    ''' NotSent.
    ''' </summary>
    Public Shared Function UAConnectedPropertiesToTypeInfo(ByVal item As OPCUA.ItemUA, ByVal p As Mapping.ConnectedProperties) As Global.Opc.Ua.TypeInfo
        Dim [Type] As Global.Opc.Ua.TypeInfo = Nothing
        Select Case p
            Case Mapping.ConnectedProperties.Quality
                ' UA quality is a 32-bit unsigned code, unlike the 16-bit VT_I2 used on the DA
                ' path.
                [Type] = New Global.Opc.Ua.TypeInfo(Global.Opc.Ua.BuiltInType.UInt32, -1)
            Case Mapping.ConnectedProperties.Timestamp
                [Type] = New Global.Opc.Ua.TypeInfo(Global.Opc.Ua.BuiltInType.Int64, -1)
            Case Mapping.ConnectedProperties.Year,
                Mapping.ConnectedProperties.Month,
                Mapping.ConnectedProperties.Day,
                Mapping.ConnectedProperties.Hour,
                Mapping.ConnectedProperties.Minute,
                Mapping.ConnectedProperties.Second,
                Mapping.ConnectedProperties.Millisecond
                [Type] = New Global.Opc.Ua.TypeInfo(Global.Opc.Ua.BuiltInType.Int16, -1)
            Case Mapping.ConnectedProperties.Value
                [Type] = item.Value.WrappedValue.TypeInfo
        End Select
        Return [Type]
    End Function
End Class
