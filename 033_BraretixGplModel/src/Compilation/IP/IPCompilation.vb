Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.IP
Partial Public Class IPCompilation

    ''' <summary>
    ''' This is the write priority used when a block gives none of its own.
    ''' </summary>
    Public Const DefaultWritePriority As Integer = 16

    ''' <summary>
    ''' Holds the compiler handed to the constructor. Within this class's shown code only the
    ''' constructor assigns it, so it keeps that reference for the life of the object.
    ''' </summary>
    Private m_Compiler As StackBasedCodeCompiler
    ''' <summary>
    ''' There is no setter, so code outside the class cannot swap the compiler after construction.
    ''' The value returned is exactly what the constructor received, Nothing included.
    ''' </summary>
    Public ReadOnly Property Compiler As StackBasedCodeCompiler
        Get
            Return m_Compiler
        End Get
    End Property

    ''' <summary>
    ''' The compiler is stored without a null check. Passing Nothing only fails later, when a
    ''' routine uses the Compiler property.
    ''' </summary>
    Public Sub New(compiler As StackBasedCodeCompiler)
        ' Only the reference is stored, so this object and the caller that created it work with
        ' the same compiler instance.
        m_Compiler = compiler
    End Sub

    ''' <summary>
    ''' The map is rebuilt on every call, so a caller may add or remove entries without touching
    ''' other callers. Keys are exact Type objects, so a block class derived from one listed here is
    ''' a separate key and needs its own entry. Adding a type twice makes the collection initializer
    ''' throw ArgumentException when this runs, not at compile time.
    ''' </summary>
    Public Overridable Function GetCompilationMethods() As Dictionary(Of Type, BlockCompilationCallback)
        ' The collection initializer calls Add once per pair, in the order written, so keys must
        ' be unique. Several block classes share one routine: nine math classes from Power to
        ' ArcTangent share GenerateAdvancedMath, and ten humidity and air classes from
        ' RelativeHumidity to Enthalpy2 share GeneratePsychrometric. The map gives no hint of
        ' which class it held, so any difference between those classes must be handled inside the
        ' shared routine. Each Generic variant, such as GenericBacnetIPTimer next to
        ' BacnetIPTimer, is its own key with its own routine. An override can call
        ' MyBase.GetCompilationMethods and then add or replace entries, because the dictionary is
        ' new and belongs to the caller.
        Return New Dictionary(Of Type, BlockCompilationCallback) From
            {{GetType(Shapes.Blocks.IP.BacnetIPHardwareInput), AddressOf GenerateHardwareInput},
            {GetType(Shapes.Blocks.IP.BacnetIPHardwareOutput), AddressOf GenerateHardwareOutput},
            {GetType(Shapes.Blocks.IP.BacnetIPFloatingOutput), AddressOf GenerateFloatingOutput},
            {GetType(Shapes.Blocks.IP.IPLcdScreen), AddressOf GenerateLcdScreen},
            {GetType(Shapes.Blocks.Power), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.NaturalLog), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.Log), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.Sine), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.Cosine), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.Tangent), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.ArcSine), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.ArcCosine), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.ArcTangent), AddressOf GenerateAdvancedMath},
            {GetType(Shapes.Blocks.RelativeHumidity), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.AbsoluteHumidity), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.HumidityRatio), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.AirDensity), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.SaturationVaporPressure), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.ActualVaporPressure), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.HeatIndex), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.DewPoint2), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.WetBulb2), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.Enthalpy2), AddressOf GeneratePsychrometric},
            {GetType(Shapes.Blocks.IP.BacnetIPAnalogValue), AddressOf GenerateAnalogValue},
            {GetType(Shapes.Blocks.IP.BacnetIPBinaryValue), AddressOf GenerateBinaryValue},
            {GetType(Shapes.Blocks.IP.BacnetIPMultiStateValue), AddressOf GenerateMultiStateValue},
            {GetType(Shapes.Blocks.InternalTimer), AddressOf GenerateInternalTimer},
            {GetType(Shapes.Blocks.GenericInternalTimer), AddressOf GenerateGenericInternalTimer},
            {GetType(Shapes.Blocks.CodeScanTime), AddressOf GenerateCodeScanTime},
            {GetType(Shapes.Blocks.IP.BacnetIPRealTimeClock), AddressOf GenerateRealTimeClock},
            {GetType(Shapes.Blocks.IP.BacnetIPTimer), AddressOf GenerateTimer},
            {GetType(Shapes.Blocks.IP.BacnetIPSchedule), AddressOf GenerateSchedule},
            {GetType(Shapes.Blocks.IP.BacnetIPCalendar), AddressOf GenerateCalendar},
            {GetType(Shapes.Blocks.IP.BacnetIPNetworkValue), AddressOf GenerateNetworkValue},
            {GetType(Shapes.Blocks.InternalVariable), AddressOf GenerateInternalVariable},
            {GetType(Shapes.Blocks.IP.BacnetIPPidLoop), AddressOf GeneratePidLoop},
            {GetType(Shapes.Blocks.IP.BacnetIPNotificationClass), AddressOf GenerateNotificationClass},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPHardwareInput), AddressOf GenerateGenericHardwareInput},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPHardwareOutput), AddressOf GenerateGenericHardwareOutput},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPFloatingOutput), AddressOf GenerateGenericFloatingOutput},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPTimer), AddressOf GenerateGenericTimer},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPPidLoop), AddressOf GenerateGenericPidLoop},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPAnalogValue), AddressOf GenerateGenericAnalogValue},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPBinaryValue), AddressOf GenerateGenericBinaryValue},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPMultiStateValue), AddressOf GenerateGenericMultiStateValue},
            {GetType(Shapes.Blocks.IP.GenericBacnetIPNetworkValue), AddressOf GenerateGenericNetworkValue},
            {GetType(Shapes.Blocks.GenericMemoryElementReader), AddressOf GenerateGenericValueReader},
            {GetType(Shapes.Blocks.GenericMemoryElementWriter), AddressOf GenerateGenericValueWriter},
            {GetType(Shapes.Blocks.IP.IPSmartVueModule), AddressOf GenerateSmartVueModule},
            {GetType(Shapes.Blocks.IP.IPSmartVueCondition), AddressOf GenerateSmartVueCondition},
            {GetType(Shapes.Blocks.IP.IPSmartVueConditionSelector), AddressOf GenerateSmartVueConditionSelector},
            {GetType(Shapes.Blocks.IP.IPSmartVueRegister), AddressOf GenerateSmartVueRegister},
            {GetType(Shapes.Blocks.IP.IPSmartVueRegisterSelector), AddressOf GenerateSmartVueRegisterSelector},
            {GetType(Shapes.Blocks.IP.BacnetIPVavDiffPressure), AddressOf GenerateDiffPressure},
            {GetType(Shapes.Blocks.IP.BacnetIPVavInternalActuator), AddressOf GenerateInternalActuator},
            {GetType(Shapes.Blocks.IP.IPModbusDevice), AddressOf GenerateModbusDevice},
            {GetType(Shapes.Blocks.IsNull), AddressOf GenerateIsNull},
            {GetType(Shapes.Blocks.IP.IPDeviceInfo), AddressOf GenerateDeviceInfo},
            {GetType(Shapes.Blocks.IP.BacnetIPLightSunblindModuleInput), AddressOf GenerateLightSunblindInput},
            {GetType(Shapes.Blocks.IP.BacnetIPLightOutput), AddressOf GenerateLightOutput},
            {GetType(Shapes.Blocks.IP.BacnetIPSunblindOutput), AddressOf GenerateSunblindOutput},
            {GetType(Shapes.Blocks.IP.IPMultiSensor), AddressOf GenerateMultiSensor},
            {GetType(Shapes.Blocks.IP.IPGenericExtension), AddressOf GenerateGenericExtension},
            {GetType(Shapes.Blocks.DynamicAssemblyLoader), AddressOf GenerateDynamicAssemblyLoader},
            {GetType(Shapes.Blocks.IP.BacnetIPWeather), AddressOf GenerateWeather},
            {GetType(Shapes.Blocks.IP.BacnetIPOpenAdr), AddressOf GenerateOpenAdr}}
    End Function

    ''' <summary>
    ''' No connection checks are registered for this controller, so the result is always empty.
    ''' Unlike GetCompilationMethods, this is not Overridable.
    ''' </summary>
    Public Function GetConnectionVerificationMethods() As Dictionary(Of Type, BlockConnectionVerificationCallback)
        ' A new empty dictionary is built on each call, so entries a caller adds never appear in a
        ' later call's result. Looking up any block type in it finds nothing.
        Return New Dictionary(Of Type, BlockConnectionVerificationCallback)
    End Function

    ''' <summary>
    ''' This is Shared and does not depend on the compiler instance. Each call returns a new
    ''' instruction object, so callers may change the result without affecting other instructions.
    ''' </summary>
    Public Shared Function GetInstruction(code As InstructionCode) As Instruction
        ' Matching goes by the enum members named in each Case, not by their numeric values, so
        ' the two enums may number their members differently without changing the result. Only the
        ' code is passed in, so each returned IPInstruction is built from the code alone. Anything
        ' else an emitted instruction carries has to be set on the returned object by the caller.
        ' For example, InstructionCode.Push gives a new IPInstruction made with
        ' IPInstructionCode.Push.
        Select Case code
            ' The stack and data-movement codes from Push through ReadPersistentData each map to
            ' the IP code of the same name.
            Case InstructionCode.Push
                Return New IPInstruction(IPInstructionCode.Push)
            Case InstructionCode.Exchange
                Return New IPInstruction(IPInstructionCode.Exchange)
            Case InstructionCode.Move
                Return New IPInstruction(IPInstructionCode.Move)
            Case InstructionCode.PushReverse
                Return New IPInstruction(IPInstructionCode.PushReverse)
            Case InstructionCode.ReadResetPersistentValueFlag
                Return New IPInstruction(IPInstructionCode.ReadResetPersistentValueFlag)
            Case InstructionCode.WritePersistentData
                Return New IPInstruction(IPInstructionCode.WritePersistentData)
            ' The three branch codes stay distinct: Branch, BranchNotZero and BranchZero each map
            ' to their own IP code, so the choice between an unconditional jump and a test on zero
            ' is kept.
            Case InstructionCode.Branch
                Return New IPInstruction(IPInstructionCode.Branch)
            Case InstructionCode.BranchNotZero
                Return New IPInstruction(IPInstructionCode.BranchNotZero)
            Case InstructionCode.BranchZero
                Return New IPInstruction(IPInstructionCode.BranchZero)
            Case InstructionCode.Drop
                Return New IPInstruction(IPInstructionCode.Drop)
            Case InstructionCode.DropCount
                Return New IPInstruction(IPInstructionCode.DropCount)
            Case InstructionCode.PushData
                Return New IPInstruction(IPInstructionCode.PushData)
            Case InstructionCode.PopReverse
                Return New IPInstruction(IPInstructionCode.PopReverse)
            Case InstructionCode.ReadPersistentData
                Return New IPInstruction(IPInstructionCode.ReadPersistentData)
            ' The generic and controller enums do not always share member names, so this table,
            ' not name matching, decides the mapping. Other examples are Less to LessThan and
            ' LessEqual to LessOrEqual.
            Case InstructionCode.NoOperation
                ' From NoOperation to the end of the list, each shown case again maps to the IP
                ' code with the same name as the generic one.
                Return New IPInstruction(IPInstructionCode.NoOperation)
            Case InstructionCode.Addition
                Return New IPInstruction(IPInstructionCode.Addition)
            Case InstructionCode.Subtraction
                Return New IPInstruction(IPInstructionCode.Subtraction)
            Case InstructionCode.Multiplication
                Return New IPInstruction(IPInstructionCode.Multiplication)
            ' MulDiv is kept as its own code rather than being split into Multiplication followed
            ' by Division.
            Case InstructionCode.MulDiv
                Return New IPInstruction(IPInstructionCode.MulDiv)
            Case InstructionCode.Division
                Return New IPInstruction(IPInstructionCode.Division)
            Case InstructionCode.SquareRoot
                Return New IPInstruction(IPInstructionCode.SquareRoot)
            Case InstructionCode.Absolute
                Return New IPInstruction(IPInstructionCode.Absolute)
            Case InstructionCode.Equal
                Return New IPInstruction(IPInstructionCode.Equal)
            Case InstructionCode.Maximum
                Return New IPInstruction(IPInstructionCode.Maximum)
            Case InstructionCode.Minimum
                Return New IPInstruction(IPInstructionCode.Minimum)
            Case InstructionCode.Average
                Return New IPInstruction(IPInstructionCode.Average)
            Case InstructionCode.Ceiling
                Return New IPInstruction(IPInstructionCode.Ceiling)
            Case InstructionCode.Floor
                Return New IPInstruction(IPInstructionCode.Floor)
            Case InstructionCode.Round
                Return New IPInstruction(IPInstructionCode.Round)
            Case InstructionCode.Limit
                Return New IPInstruction(IPInstructionCode.Limit)
            Case InstructionCode.Linear
                Return New IPInstruction(IPInstructionCode.Linear)
            Case InstructionCode.Modulus
                Return New IPInstruction(IPInstructionCode.Modulus)
            ' Logical And and Or map to different IP codes than BitwiseAnd and BitwiseOr, so the
            ' two kinds of operation are never merged when translating.
            Case InstructionCode.And
                Return New IPInstruction(IPInstructionCode.And)
            Case InstructionCode.Or
                Return New IPInstruction(IPInstructionCode.Or)
            Case InstructionCode.BitwiseAnd
                Return New IPInstruction(IPInstructionCode.BitwiseAnd)
            Case InstructionCode.BitwiseOr
                Return New IPInstruction(IPInstructionCode.BitwiseOr)
            Case InstructionCode.BitShiftLeft
                Return New IPInstruction(IPInstructionCode.BitShiftLeft)
            Case InstructionCode.BitShiftRight
                Return New IPInstruction(IPInstructionCode.BitShiftRight)
            Case InstructionCode.Not
                Return New IPInstruction(IPInstructionCode.Not)
            Case InstructionCode.Xor
                Return New IPInstruction(IPInstructionCode.Xor)
            ' The six comparison codes, Equal above plus NotEqual, LessThan, LessOrEqual,
            ' GreaterThan and GreaterOrEqual, each map one to one. This keeps the strict and
            ' inclusive forms separate.
            Case InstructionCode.NotEqual
                Return New IPInstruction(IPInstructionCode.NotEqual)
            Case InstructionCode.LessThan
                Return New IPInstruction(IPInstructionCode.LessThan)
            Case InstructionCode.LessOrEqual
                Return New IPInstruction(IPInstructionCode.LessOrEqual)
            Case InstructionCode.GreaterThan
                Return New IPInstruction(IPInstructionCode.GreaterThan)
            Case InstructionCode.GreaterOrEqual
                Return New IPInstruction(IPInstructionCode.GreaterOrEqual)
            Case InstructionCode.Switch
                Return New IPInstruction(IPInstructionCode.Switch)
            ' SendDebugMessage is translated like any other code. Whether the instruction is
            ' emitted at all is decided by whoever calls this.
            Case InstructionCode.SendDebugMessage
                Return New IPInstruction(IPInstructionCode.SendDebugMessage)
            ' Any generic code without a case here throws NotImplementedException. A new
            ' InstructionCode must get a case here before a block routine emits it for this
            ' controller.
            Case Else
                ' String.Format renders the enum by its member name, or by its number when the
                ' value is not a defined member. So a value cast from 999 would read "Instruction
                ' code 999 is not implemented." The exception leaves this method at once, so the
                ' caller that asked for the instruction gets no instruction object back.
                Throw New NotImplementedException(String.Format("Instruction code {0} is not implemented.", code))
        End Select
    End Function

    ''' <summary>
    ''' The default number of a memory element is the enum's underlying integer value. Derived
    ''' compilations can override this to use different numbers without changing the enum.
    ''' </summary>
    Protected Overridable Function GetMemoryElement(memoryElement As IPMemoryElement) As Integer
        ' For example, a member whose underlying value is 5 returns 5. If the enum's underlying
        ' type is wider than Integer, CInt throws OverflowException for a value outside the
        ' Integer range instead of returning a truncated number.
        Return CInt(memoryElement)
    End Function

End Class
End Namespace
