' Collects the BACnet-specific compile hooks for a stack-based code compiler, which is handed in
' once through the constructor and kept for the life of the object. GetCompilationMethods builds a
' table from each supported block type to the routine that generates its code.
' GetConnectionVerificationMethods builds a smaller table for blocks whose wiring is checked
' before generation. GetInstruction turns a generic instruction code into its BACnet counterpart,
' so the generators can emit target instructions without knowing the BACnet enumeration. The class
' is Partial, so the generator and verifier routines the tables point to sit in its other parts.
Imports System.Collections.Generic
Imports DCBase = RALNEZO.Devices.Base
Imports Dc.Gpl
Imports RALNEZO.Network.Data.BacnetIpFull
Imports RALNEZO.Network.Data.Utilities
Imports DConv = RALNEZO.Network.Data.TypeConversion
Imports DMath = RALNEZO.Network.Data.Math
Imports DSType = RALNEZO.Network.Data.SensorValuesTypes

Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Connectors
Imports Braretix.Gpl.Model.Shapes.Blocks.Constants
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Imports System.Linq
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports RALNEZO.Network.Data.Bacnet


Namespace Compilation.Bacnet
#Region "Bacnet part"

    Partial Public Class BacnetCompilation

#Region "Const"

        ''' <summary>
        ''' BACnet command priorities run from 1, the highest, to 16, the lowest. A default of 14
        ''' therefore sits near the bottom, so a write made at this level is overridden by any
        ''' command at priorities 1 through 13.
        ''' </summary>
        Public Const DefaultWritePriority As Integer = 14

#End Region

#Region "Properties"

        ''' <summary>
        ''' Compilation helper
        ''' </summary>
        Private m_Compiler As StackBasedCodeCompiler

        ''' <summary>
        ''' Read-only view of the compiler passed to the constructor. The reference cannot be
        ''' replaced after construction, but the compiler object itself is shared with whoever
        ''' created this instance.
        ''' </summary>
        Public ReadOnly Property Compiler As StackBasedCodeCompiler
            Get
                Return m_Compiler
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Stores the compiler as given, with no null check. A Nothing argument is only noticed
        ''' later, when some routine dereferences Compiler.
        ''' </summary>
        Public Sub New(ByVal compiler As StackBasedCodeCompiler)
            m_Compiler = compiler
        End Sub

#End Region

#Region "Interface"

        ''' <summary>
        ''' Builds a fresh dictionary on every call, so a caller may add or remove entries without
        ''' affecting other callers. Keys are exact Type objects: a Dictionary lookup with a derived
        ''' block type finds no entry unless the caller also tries the base types.
        ''' </summary>
        Public Function GetCompilationMethods() As Dictionary(Of Type, BlockCompilationCallback)
            ' The From initializer calls Add for each pair, so a repeated block type would throw
            ' ArgumentException the moment this method runs. Some routines are registered under
            ' several keys. GenerateAdvancedMath serves all nine math blocks, Power through
            ' ArcTangent. GeneratePsychrometric serves the ten humidity and air-property blocks,
            ' RelativeHumidity through Enthalpy2. Each of those two routines is therefore reached
            ' with blocks of more than one type.
            Return New Dictionary(Of Type, BlockCompilationCallback) From {
                {GetType(BacnetHardwareInput), New BlockCompilationCallback(AddressOf GenerateHardwareInput)},
                {GetType(BacnetHardwareOutput), New BlockCompilationCallback(AddressOf GenerateHardwareOutput)},
                {GetType(BacnetFloatingOutput), New BlockCompilationCallback(AddressOf GenerateFloatingOutput)},
                {GetType(BacnetLcdScreen), New BlockCompilationCallback(AddressOf GenerateLcdScreen)},
                {GetType(BacnetWirelessModule), New BlockCompilationCallback(AddressOf GenerateWirelessModule)},
                {GetType(BacnetGenericExtension), New BlockCompilationCallback(AddressOf GenerateGenericExtension)},
                {GetType(Blocks.Power), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.NaturalLog), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.Log), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.Sine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.Cosine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.Tangent), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.ArcSine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.ArcCosine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.ArcTangent), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Blocks.RelativeHumidity), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.AbsoluteHumidity), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.HumidityRatio), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.AirDensity), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.SaturationVaporPressure), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.ActualVaporPressure), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.HeatIndex), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.DewPoint2), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.WetBulb2), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Blocks.Enthalpy2), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(BacnetAnalogValue), New BlockCompilationCallback(AddressOf GenerateAnalogValue)},
                {GetType(BacnetBinaryValue), New BlockCompilationCallback(AddressOf GenerateBinaryValue)},
                {GetType(BacnetMultiStateValue), New BlockCompilationCallback(AddressOf GenerateMultiStateValue)},
                {GetType(InternalTimer), New BlockCompilationCallback(AddressOf GenerateInternalTimer)},
                {GetType(GenericInternalTimer), New BlockCompilationCallback(AddressOf GenerateGenericInternalTimer)},
                {GetType(CodeScanTime), New BlockCompilationCallback(AddressOf GenerateCodeScanTime)},
                {GetType(BacnetRealTimeClock), New BlockCompilationCallback(AddressOf GenerateRealTimeClock)},
                {GetType(BacnetTimer), New BlockCompilationCallback(AddressOf GenerateTimer)},
                {GetType(BacnetSchedule), New BlockCompilationCallback(AddressOf GenerateSchedule)},
                {GetType(BacnetCalendar), New BlockCompilationCallback(AddressOf GenerateCalendar)},
                {GetType(BacnetWeather), New BlockCompilationCallback(AddressOf GenerateWeather)},
                {GetType(ExternalPoint), New BlockCompilationCallback(AddressOf GenerateNetworkPoint)},
                {GetType(InternalVariable), New BlockCompilationCallback(AddressOf GenerateInternalVariable)},
                {GetType(BacnetPidLoop), New BlockCompilationCallback(AddressOf GeneratePidLoop)},
                {GetType(BacnetSmartVueModule), New BlockCompilationCallback(AddressOf GenerateSmartVueModule)},
                {GetType(BacnetSmartVueCondition), New BlockCompilationCallback(AddressOf GenerateSmartVueCondition)},
                {GetType(BacnetSmartVueConditionSelector), New BlockCompilationCallback(AddressOf GenerateSmartVueConditionSelector)},
                {GetType(BacnetSmartVueRegister), New BlockCompilationCallback(AddressOf GenerateSmartVueRegister)},
                {GetType(BacnetSmartVueRegisterSelector), New BlockCompilationCallback(AddressOf GenerateSmartVueRegisterSelector)},
                {GetType(BacnetDiffPressure), New BlockCompilationCallback(AddressOf GenerateDiffPressure)},
                {GetType(BacnetInternalActuator), New BlockCompilationCallback(AddressOf GenerateInternalActuator)},
                {GetType(GenericMemoryElementReader), New BlockCompilationCallback(AddressOf GenerateGenericValueReader)},
                {GetType(GenericMemoryElementWriter), New BlockCompilationCallback(AddressOf GenerateGenericValueWriter)},
                {GetType(GenericBacnetTimer), New BlockCompilationCallback(AddressOf GenerateGenericTimer)},
                {GetType(IsNull), New BlockCompilationCallback(AddressOf GenerateIsNull)},
                {GetType(BacnetDeviceInfo), New BlockCompilationCallback(AddressOf GenerateDeviceInfo)},
                {GetType(BacnetLightSunblindModuleInput), New BlockCompilationCallback(AddressOf GenerateLightSunblindInput)},
                {GetType(BacnetLightOutput), New BlockCompilationCallback(AddressOf GenerateLightOutput)},
                {GetType(BacnetSunblindOutput), New BlockCompilationCallback(AddressOf GenerateSunblindOutput)},
                {GetType(BacnetSmartButton), New BlockCompilationCallback(AddressOf GenerateSmartButton)},
                {GetType(BacnetMultiSensor), New BlockCompilationCallback(AddressOf GenerateMultiSensor)},
                {GetType(DynamicAssemblyLoader), New BlockCompilationCallback(AddressOf GenerateDynamicAssemblyLoader)},
                {GetType(GenericBacnetFloatingOutput), New BlockCompilationCallback(AddressOf GenerateGenericFloatingOutput)}
            }
        End Function

        ''' <summary>
        ''' Returns a new map of the block types whose connections get a dedicated check. Only three
        ''' types are listed, so any other type has no entry here.
        ''' </summary>
        Public Function GetConnectionVerificationMethods() As Dictionary(Of Type, BlockConnectionVerificationCallback)
            ' The memory-element check is keyed on GenericMemoryElementBlock. The compilation map
            ' instead keys GenericMemoryElementReader and GenericMemoryElementWriter. Because
            ' lookups match exact types, a reader or writer block finds this check only if the
            ' caller also tries base types.
            Return New Dictionary(Of Type, BlockConnectionVerificationCallback) From {
                {GetType(GenericMemoryElementBlock), New BlockConnectionVerificationCallback(AddressOf VerifyGenericMemoryElementConnections)},
                {GetType(BacnetLightOutput), New BlockConnectionVerificationCallback(AddressOf VerifyLightOutput)},
                {GetType(BacnetSunblindOutput), New BlockConnectionVerificationCallback(AddressOf VerifySunblindOutput)}
            }
        End Function

#End Region

#Region "Instruction"

        ''' <summary>
        ''' Shared, so it needs no instance and does not touch Compiler. Each call returns a new
        ''' BacnetInstruction, so two requests for the same code never share one object.
        ''' </summary>
        Public Shared Function GetInstruction(ByVal code As InstructionCode) As Instruction
            ' Each listed generic code maps to the BACnet code with the same name. Adding a member
            ' to InstructionCode means adding a Case here as well. Otherwise that code reaches
            ' Case Else and compilation fails at the point of emission.
            Select Case code
                ' Stack and data-movement codes: Push, Exchange, Move and PushReverse.
                Case InstructionCode.Push
                    Return New BacnetInstruction(BacnetInstructionCode.Push)
                Case InstructionCode.Exchange
                    Return New BacnetInstruction(BacnetInstructionCode.Exchange)
                Case InstructionCode.Move
                    Return New BacnetInstruction(BacnetInstructionCode.Move)
                Case InstructionCode.PushReverse
                    Return New BacnetInstruction(BacnetInstructionCode.PushReverse)

                ' Persistent-value codes. Reading and resetting the flag, and writing persistent
                ' data, keep their own BACnet opcodes rather than being built from ordinary stack
                ' moves.
                Case InstructionCode.ReadResetPersistentValueFlag
                    Return New BacnetInstruction(BacnetInstructionCode.ReadResetPersistentValueFlag)
                Case InstructionCode.WritePersistentData
                    Return New BacnetInstruction(BacnetInstructionCode.WritePersistentData)

                ' Control-flow codes: an unconditional branch, and branches taken on a nonzero or
                ' a zero value. Drop and DropCount are grouped with them.
                Case InstructionCode.Branch
                    Return New BacnetInstruction(BacnetInstructionCode.Branch)
                Case InstructionCode.BranchNotZero
                    Return New BacnetInstruction(BacnetInstructionCode.BranchNotZero)
                Case InstructionCode.BranchZero
                    Return New BacnetInstruction(BacnetInstructionCode.BranchZero)
                Case InstructionCode.Drop
                    Return New BacnetInstruction(BacnetInstructionCode.Drop)
                Case InstructionCode.DropCount
                    Return New BacnetInstruction(BacnetInstructionCode.DropCount)

                ' PushData, PopReverse and ReadPersistentData also carry over one to one.
                ' ReadPersistentData is the read side of the WritePersistentData mapping above.
                Case InstructionCode.PushData
                    Return New BacnetInstruction(BacnetInstructionCode.PushData)
                Case InstructionCode.PopReverse
                    Return New BacnetInstruction(BacnetInstructionCode.PopReverse)
                Case InstructionCode.ReadPersistentData
                    Return New BacnetInstruction(BacnetInstructionCode.ReadPersistentData)

                ' NoOperation still yields a real instruction object, not Nothing. Callers can
                ' therefore treat every returned value alike.
                Case InstructionCode.NoOperation
                    Return New BacnetInstruction(BacnetInstructionCode.NoOperation)

                ' Arithmetic codes. MulDiv has its own opcode here instead of being emitted as a
                ' Multiplication followed by a Division.
                Case InstructionCode.Addition
                    Return New BacnetInstruction(BacnetInstructionCode.Addition)
                Case InstructionCode.Subtraction
                    Return New BacnetInstruction(BacnetInstructionCode.Subtraction)
                Case InstructionCode.Multiplication
                    Return New BacnetInstruction(BacnetInstructionCode.Multiplication)
                Case InstructionCode.MulDiv
                    Return New BacnetInstruction(BacnetInstructionCode.MulDiv)
                Case InstructionCode.Division
                    Return New BacnetInstruction(BacnetInstructionCode.Division)
                Case InstructionCode.SquareRoot
                    Return New BacnetInstruction(BacnetInstructionCode.SquareRoot)
                Case InstructionCode.Absolute
                    Return New BacnetInstruction(BacnetInstructionCode.Absolute)

                ' Equal, Minimum, Maximum, Average, Limit, Linear and Modulus also map straight
                ' through. Equal sits apart from the other comparisons further down, but the
                ' mapping is the same.
                Case InstructionCode.Equal
                    Return New BacnetInstruction(BacnetInstructionCode.Equal)
                Case InstructionCode.Minimum
                    Return New BacnetInstruction(BacnetInstructionCode.Minimum)
                Case InstructionCode.Maximum
                    Return New BacnetInstruction(BacnetInstructionCode.Maximum)
                Case InstructionCode.Average
                    Return New BacnetInstruction(BacnetInstructionCode.Average)
                Case InstructionCode.Limit
                    Return New BacnetInstruction(BacnetInstructionCode.Limit)
                Case InstructionCode.Linear
                    Return New BacnetInstruction(BacnetInstructionCode.Linear)
                Case InstructionCode.Modulus
                    Return New BacnetInstruction(BacnetInstructionCode.Modulus)

                ' Logical and bitwise codes. And and Or are mapped separately from BitwiseAnd and
                ' BitwiseOr, so the target keeps both the logical and the bitwise forms.
                Case InstructionCode.And
                    Return New BacnetInstruction(BacnetInstructionCode.And)
                Case InstructionCode.Or
                    Return New BacnetInstruction(BacnetInstructionCode.Or)
                Case InstructionCode.BitwiseAnd
                    Return New BacnetInstruction(BacnetInstructionCode.BitwiseAnd)
                Case InstructionCode.BitwiseOr
                    Return New BacnetInstruction(BacnetInstructionCode.BitwiseOr)
                Case InstructionCode.BitShiftLeft
                    Return New BacnetInstruction(BacnetInstructionCode.BitShiftLeft)
                Case InstructionCode.BitShiftRight
                    Return New BacnetInstruction(BacnetInstructionCode.BitShiftRight)
                Case InstructionCode.Not
                    Return New BacnetInstruction(BacnetInstructionCode.Not)
                Case InstructionCode.Xor
                    Return New BacnetInstruction(BacnetInstructionCode.Xor)

                ' The remaining comparison codes. Together with Equal they give all six relational
                ' tests.
                Case InstructionCode.NotEqual
                    Return New BacnetInstruction(BacnetInstructionCode.NotEqual)
                Case InstructionCode.LessThan
                    Return New BacnetInstruction(BacnetInstructionCode.LessThan)
                Case InstructionCode.LessOrEqual
                    Return New BacnetInstruction(BacnetInstructionCode.LessOrEqual)
                Case InstructionCode.GreaterThan
                    Return New BacnetInstruction(BacnetInstructionCode.GreaterThan)
                Case InstructionCode.GreaterOrEqual
                    Return New BacnetInstruction(BacnetInstructionCode.GreaterOrEqual)

                ' Switch maps one to one like the others.
                Case InstructionCode.Switch
                    Return New BacnetInstruction(BacnetInstructionCode.Switch)

                ' SendDebugMessage is mapped like any other code. This method applies no
                ' build-mode filter to it.
                Case InstructionCode.SendDebugMessage
                    Return New BacnetInstruction(BacnetInstructionCode.SendDebugMessage)

                ' Any InstructionCode not named above lands here, and the message includes the
                ' code's value. For example, a member added to InstructionCode without a matching
                ' Case would raise NotImplementedException here. The exception propagates to
                ' whichever generator asked for that instruction.
                Case Else
                    Throw New System.NotImplementedException(String.Format("Instruction code {0} is not implemented.", code))
            End Select
        End Function

#End Region

    End Class

#End Region
End Namespace
