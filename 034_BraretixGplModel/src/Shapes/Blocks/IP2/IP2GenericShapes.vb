Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Namespace Shapes.Blocks.IP2

    ''' <summary>
    ''' Generic hardware input block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetHardwareInput"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetHardwareInput
        Inherits GenericBacnetIPHardwareInput

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetHardwareInput()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetHardwareInput)
        End Function
    End Class

    ''' <summary>
    ''' Generic hardware output block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetHardwareOutput"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetHardwareOutput
        Inherits GenericBacnetIPHardwareOutput

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetHardwareOutput()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetHardwareOutput)
        End Function
    End Class

    ''' <summary>
    ''' Generic floating output block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetFloatingOutput"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetFloatingOutput
        Inherits GenericBacnetIPFloatingOutput

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetFloatingOutput()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetFloatingOutput)
        End Function
    End Class

    ''' <summary>
    ''' Generic timer block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2Timer"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2")>
    Public Class IP2GenericTimer
        Inherits GenericBacnetIPTimer

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericTimer()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2Timer)
        End Function
    End Class

    ''' <summary>
    ''' Generic PID loop block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetPidLoop"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetPidLoop
        Inherits GenericBacnetIPPidLoop

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetPidLoop()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetPidLoop)
        End Function
    End Class

    ''' <summary>
    ''' Generic analog value block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetAnalogValue"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetAnalogValue
        Inherits GenericBacnetIPAnalogValue

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetAnalogValue()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetAnalogValue)
        End Function
    End Class

    ''' <summary>
    ''' Generic binary value block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetBinaryValue"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetBinaryValue
        Inherits GenericBacnetIPBinaryValue

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetBinaryValue()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetBinaryValue)
        End Function
    End Class

    ''' <summary>
    ''' Generic multi-state value block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetMultiStateValue"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetMultiStateValue
        Inherits GenericBacnetIPMultiStateValue

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetMultiStateValue()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetMultiStateValue)
        End Function
    End Class

    ''' <summary>
    ''' Generic network value block of the IP2 platform: the IP generic block whose prime block is
    ''' <see cref="IP2BacnetNetworkValue"/>.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2GenericBacnetNetworkValue
        Inherits GenericBacnetIPNetworkValue

        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2GenericBacnetNetworkValue()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(IP2BacnetNetworkValue)
        End Function
    End Class

    ''' <summary>
    ''' The alarm limit ports that the generic hardware input, hardware output and analog value blocks take from their
    ''' prime blocks, by the names the prime blocks' CreateAlarmInputPorts give them.
    ''' </summary>
    Public Module IP2GenericAlarmPorts

        <Runtime.CompilerServices.Extension>
        Public Function AlarmHighLimitInput(block As Block) As InputPort
            Return block.InputPorts("AlarmHighLimit")
        End Function

        <Runtime.CompilerServices.Extension>
        Public Function AlarmLowLimitInput(block As Block) As InputPort
            Return block.InputPorts("AlarmLowLimit")
        End Function

        <Runtime.CompilerServices.Extension>
        Public Function AlarmDeadbandInput(block As Block) As InputPort
            Return block.InputPorts("AlarmDeadband")
        End Function

    End Module

End Namespace
