' Translates the register description of a generic extension into Modbus point settings: register
' type, data type, access type, byte ordering per value width, and bitfield default values. All
' members are Shared and keep no state. Each one maps one enum to another and throws
' InvalidOperationException for register or data types it has no case for. The byte-ordering
' functions scan the extension's registers and use the endianness of the first register whose data
' type fits the width, so later registers of that width do not change the result.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.IP
Public Class IPGenericExtensionToModbusConfigurationHelper

    Public Shared Function GetModbusRegisterType(registerInfo As GenericExtensionRegisterInfo) As ModbusRegisterType
        Select Case registerInfo.RegisterType
            Case GenericExtensionRegisterType.RegisterTypeCoil
                Return ModbusRegisterType.Coil

            Case GenericExtensionRegisterType.RegisterTypeDiscreateInput
                Return ModbusRegisterType.DiscreteInput

            Case GenericExtensionRegisterType.RegisterTypeInputRegister
                Return ModbusRegisterType.InputRegister

            Case GenericExtensionRegisterType.RegisterTypeHoldingRegister
                Return ModbusRegisterType.HoldingRegister

            Case Else
                Throw New InvalidOperationException(String.Format("Unsupported GenericExtensionRegisterType '{0}'", registerInfo.RegisterType.ToString()))
        End Select
    End Function

    ''' <summary>
    ''' Integer and UInteger map to 16-bit types and Long and ULong to 32-bit types. Bit maps to a
    ''' bit field, and Update has its own point type.
    ''' </summary>
    Public Shared Function GetModbusDataType(registerInfo As GenericExtensionRegisterInfo) As ModbusPointDataType
        Select Case registerInfo.DataType

            Case GenericExtensionRegisterDataType.Float
                Return ModbusPointDataType.Float

            Case GenericExtensionRegisterDataType.Long
                Return ModbusPointDataType.Int32

            Case GenericExtensionRegisterDataType.ULong
                Return ModbusPointDataType.UInt32

            Case GenericExtensionRegisterDataType.Integer
                Return ModbusPointDataType.Int16

            Case GenericExtensionRegisterDataType.UInteger
                Return ModbusPointDataType.UInt16

            Case GenericExtensionRegisterDataType.Bit
                Return ModbusPointDataType.BitField

            Case GenericExtensionRegisterDataType.Update
                Return ModbusPointDataType.Update

            Case Else
                Throw New InvalidOperationException(String.Format("Unsupported GenericExtensionRegisterDataType '{0}'", registerInfo.DataType.ToString()))
        End Select
    End Function

    Public Shared Function GetModbusAccessType(registerInfo As GenericExtensionRegisterInfo) As ModbusPointAccessType
        ' Only ReadWrite False yields ReadOnly; True yields WriteOnly, and this function never
        ' returns any other access value.
        If registerInfo.ReadWrite = False Then
            Return ModbusPointAccessType.ReadOnly
        Else
            Return ModbusPointAccessType.WriteOnly
        End If
    End Function

    ''' <summary>
    ''' The 16-bit ordering comes from the first Integer, UInteger, Bit or Update register. Big
    ''' gives ByteSwap, while Little or any other endianness gives NoSwap. If no such register
    ''' exists, or the list is empty, NoSwap is returned.
    ''' </summary>
    Public Shared Function GetModbusInt16ByteOrdering(extensionInfo As GenericExtensionInfo) As ModbusPointByteOrdering
        For Each GenericExtensionRegisterInfo As GenericExtensionRegisterInfo In extensionInfo.GenericExtensionRegisterDataInfos
            Select Case GenericExtensionRegisterInfo.DataType
                Case GenericExtensionRegisterDataType.Integer, GenericExtensionRegisterDataType.UInteger, GenericExtensionRegisterDataType.Bit, GenericExtensionRegisterDataType.Update

                    Select Case GenericExtensionRegisterInfo.Endianness
                        Case Configuration.Modbus.ModbusEndianness.Big
                            Return ModbusPointByteOrdering.ByteSwap

                        Case Configuration.Modbus.ModbusEndianness.Little
                            Return ModbusPointByteOrdering.NoSwap

                        Case Else
                            Return ModbusPointByteOrdering.NoSwap
                    End Select

            End Select
        Next

        Return ModbusPointByteOrdering.NoSwap
    End Function

    ''' <summary>
    ''' For Long and ULong registers, Big sets both the ByteSwap and WordSwap flags with Or,
    ''' BigWordSwap sets only WordSwap, LittleWordSwap sets only ByteSwap, and Little sets neither.
    ''' </summary>
    Public Shared Function GetModbusInt32ByteOrdering(extensionInfo As GenericExtensionInfo) As ModbusPointByteOrdering
        For Each GenericExtensionRegisterInfo As GenericExtensionRegisterInfo In extensionInfo.GenericExtensionRegisterDataInfos
            Select Case GenericExtensionRegisterInfo.DataType
                Case GenericExtensionRegisterDataType.Long, GenericExtensionRegisterDataType.ULong
                    Select Case GenericExtensionRegisterInfo.Endianness
                        Case Configuration.Modbus.ModbusEndianness.Big
                            Return ModbusPointByteOrdering.ByteSwap Or ModbusPointByteOrdering.WordSwap

                        Case Configuration.Modbus.ModbusEndianness.Little
                            Return ModbusPointByteOrdering.NoSwap

                        Case Configuration.Modbus.ModbusEndianness.BigWordSwap
                            Return ModbusPointByteOrdering.WordSwap

                        Case Configuration.Modbus.ModbusEndianness.LittleWordSwap
                            Return ModbusPointByteOrdering.ByteSwap

                        Case Else
                            Return ModbusPointByteOrdering.NoSwap

                    End Select

            End Select
        Next

        Return ModbusPointByteOrdering.NoSwap
    End Function

    ''' <summary>
    ''' The 64-bit ordering ignores the extension and is always NoSwap.
    ''' </summary>
    Public Shared Function GetModbusInt64ByteOrdering(extensionInfo As GenericExtensionInfo) As ModbusPointByteOrdering
        Return ModbusPointByteOrdering.NoSwap
    End Function

    ''' <summary>
    ''' Uses the same mapping as the 32-bit case, but only Float registers are considered, so a Long
    ''' register's endianness never decides the float ordering.
    ''' </summary>
    Public Shared Function GetModbusFloatByteOrdering(extensionInfo As GenericExtensionInfo) As ModbusPointByteOrdering
        For Each GenericExtensionRegisterInfo As GenericExtensionRegisterInfo In extensionInfo.GenericExtensionRegisterDataInfos
            Select Case GenericExtensionRegisterInfo.DataType
                Case GenericExtensionRegisterDataType.Float

                    Select Case GenericExtensionRegisterInfo.Endianness
                        Case Configuration.Modbus.ModbusEndianness.Big
                            Return ModbusPointByteOrdering.ByteSwap Or ModbusPointByteOrdering.WordSwap

                        Case Configuration.Modbus.ModbusEndianness.Little
                            Return ModbusPointByteOrdering.NoSwap

                        Case Configuration.Modbus.ModbusEndianness.BigWordSwap
                            Return ModbusPointByteOrdering.WordSwap

                        Case Configuration.Modbus.ModbusEndianness.LittleWordSwap
                            Return ModbusPointByteOrdering.ByteSwap

                        Case Else
                            Return ModbusPointByteOrdering.NoSwap

                    End Select

            End Select
        Next

        Return ModbusPointByteOrdering.NoSwap
    End Function

    ''' <summary>
    ''' The Double ordering is likewise fixed at NoSwap.
    ''' </summary>
    Public Shared Function GetModbusDoubleByteOrdering(extensionInfo As GenericExtensionInfo) As ModbusPointByteOrdering
        Return ModbusPointByteOrdering.NoSwap
    End Function

    ''' <summary>
    ''' An explicit field default (UseDefault True) takes precedence over the register default.
    ''' </summary>
    Public Shared Function GetFieldDefaultValue(bitfieldInfo As GenericExtensionBitfieldInfo, registerInfo As GenericExtensionRegisterInfo) As Integer
        If bitfieldInfo.UseDefault = True Then
            Return CType(bitfieldInfo.DefaultValue, Integer)
        End If

        '   Reconstruct field value based on register default value
        Return CInt((registerInfo.DefaultValue >> bitfieldInfo.Offset) And ((1 << bitfieldInfo.Length) - 1))
    End Function

End Class
End Namespace
