' Models a real-time-clock block that needs both the RTC and ShortStack platform features and
' exposes seven numeric outputs for year, month, day, day of week, hour, minute and second. It
' declares no properties of its own; both constructors call CreatePorts, and each output accessor
' fetches its port by the name given there.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports System.Runtime.Serialization
Imports System.Drawing
Imports System.ComponentModel

Namespace Shapes.Blocks.ShortStack

    <Serializable()>
    <SinglePlatformRequirement("RTC")>
    <SinglePlatformRequirement("ShortStack")>
    <ContextualHelp(605)>
    Public Class ShortStackRealTimeClock
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Returns the generic display name of the clock resource type, since this block
                ' has no index that could pick a specific resource.
                Return ResourceManager.GetResourceDisplayName(GetType(ShortStackRealTimeClockResource))
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return (Shape.GetBlockImage("Rtc"))
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property YearOutput() As OutputPort
            Get
                ' Looks the port up by name; the string must match the one passed in CreatePorts.
                Return CType(Me.OutputPorts("Year"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MonthOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Month"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DayOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Day"), OutputPort)
            End Get
        End Property


        <Browsable(False)>
        Public ReadOnly Property HourOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Hour"), OutputPort)
            End Get
        End Property


        <Browsable(False)>
        Public ReadOnly Property MinuteOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Minute"), OutputPort)
            End Get
        End Property


        <Browsable(False)>
        Public ReadOnly Property SecondOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Second"), OutputPort)
            End Get
        End Property


        <Browsable(False)>
        Public ReadOnly Property DayOfWeekOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("DayOfWeek"), OutputPort)
            End Get
        End Property


        Public Sub New()
            MyBase.New()
            CreatePorts()

            ' Narrower than the calendar and schedule blocks, which use a width of 156.
            MyBase.Width = 120
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Ports are recreated here after the base constructor has restored the serialized
            ' data.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' DayOfWeek is added before Hour, so the port order differs from the order of the
            ' accessor properties above; the accessors are unaffected because they look ports up
            ' by name.
            Me.OutputPorts.Add(New OutputPort(Me, "Year", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Month", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Day", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "DayOfWeek", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Hour", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Minute", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Second", PortType.Numeric))
        End Sub

        Public Overrides Function Clone() As Shape
            ' The new instance creates its ports in its constructor; CopyShapeProperties then
            ' transfers the base shape properties onto it.
            Dim block As ShortStackRealTimeClock = New ShortStackRealTimeClock()
            MyBase.CopyShapeProperties(block)
            Return block
        End Function

    End Class

End Namespace
