' Declares five serializable block shapes, each a thin subclass of a BACnet IP block and tagged
' with IP2 platform requirement attributes. Four of them override ResourceType to name an IP2
' resource class. The real time clock keeps the resource type its base reports. Every class has a
' parameterless constructor, a serialization constructor that forwards to its base, and a Clone
' that builds its own concrete type before handing it to the inherited CopyShapeProperties. The
' classes share no state.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Namespace Shapes.Blocks.IP2
    ''' <summary>
    ''' Represents a Bacnet Pid loop block.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2BacnetPidLoop
        Inherits BacnetIPPidLoop

        ''' <summary>
        ''' Overriding this ties the block to its IP2 resource class instead of the base's, and the
        ''' later classes repeat the pattern with their own resource types.
        ''' </summary>
        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2BacnetPidResource)
            End Get
        End Property

        ''' <summary>
        ''' Needed explicitly because the class also declares a constructor, which removes the
        ''' implicit default one; Clone relies on it to create the empty copy.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Visual Basic does not inherit constructors, so this overload must be redeclared here for
        ''' deserialization to build the subtype and pass the stored state up to the base.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Constructing IP2BacnetPidLoop here keeps the clone's concrete type, so its ResourceType
        ''' stays the IP2 one; the inherited copy step then fills the new object from this one.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim result As New IP2BacnetPidLoop()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Represents a Bacnet Calendar that can be used in embedded apps
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2BacnetCalendar
        Inherits BacnetIPCalendar

        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2BacnetCalendarResource)
            End Get
        End Property
        Public Sub New()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2BacnetCalendar()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Represents a Bacnet Real Time Clock that can be used in embedded apps
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
     SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2BacnetRealTimeClock
        Inherits BacnetIPRealTimeClock

        ''' <summary>
        ''' No ResourceType override appears in this class, so the clock reports whatever resource
        ''' type BacnetIPRealTimeClock returns.
        ''' </summary>
        Public Sub New()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2BacnetRealTimeClock()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Represents a Bacnet Schedule that can be used in embedded apps
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2BacnetSchedule
        Inherits BacnetIPSchedule

        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2BacnetScheduleResource)
            End Get
        End Property


        Public Sub New()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2BacnetSchedule()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Represents a block used to implement a BACnet Timer or a DCS Timer
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
SinglePlatformRequirement("IP2")>
    Public Class IP2Timer
        Inherits BacnetIPTimer

        ''' <summary>
        ''' The timer's platform requirement is IP2 rather than IP2.Bacnet, yet it follows the same
        ''' resource-override pattern as the classes above.
        ''' </summary>
        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2TimerResource)
            End Get
        End Property

        Public Sub New()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2Timer()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class
End Namespace
