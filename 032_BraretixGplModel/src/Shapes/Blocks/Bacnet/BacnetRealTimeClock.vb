' Defines a time-category block with no inputs and seven numeric output ports for the calendar
' date, the day of week and the time of day. CreatePorts builds the ports by name, and the
' read-only accessors fetch them back from OutputPorts by that same name. Both constructors call
' CreatePorts, so that lookup works on new blocks and on deserialized ones. Clone builds a fresh
' instance, which gets its own ports, and then copies this shape's properties onto it.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks.Basic
Imports Braretix.Gpl.Model.Shapes.Ports

Namespace Shapes.Blocks.Bacnet
  <Serializable>
  <SinglePlatformRequirement("RTC")>
  <SinglePlatformRequirement("Bacnet")>
  <ContextualHelp(941)>
  Public Class BacnetRealTimeClock
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' The display name is not a literal; it comes from the resource manager, keyed on the
        ' resource type, so it follows that type's resource entry.
        Return Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetRealTimeClockResource))
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return GetBlockImage("Rtc")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Time
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property YearOutput() As OutputPort
      Get
        ' Each accessor indexes OutputPorts by a name given in CreatePorts and casts it to
        ' OutputPort; renaming a port in one place and not the other breaks the lookup.
        Return CType(OutputPorts("Year"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MonthOutput() As OutputPort
      Get
        Return CType(OutputPorts("Month"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property DayOutput() As OutputPort
      Get
        Return CType(OutputPorts("Day"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property HourOutput() As OutputPort
      Get
        Return CType(OutputPorts("Hour"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MinuteOutput() As OutputPort
      Get
        Return CType(OutputPorts("Minute"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property SecondOutput() As OutputPort
      Get
        Return CType(OutputPorts("Second"), OutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property DayOfWeekOutput() As OutputPort
      Get
        Return CType(OutputPorts("DayOfWeek"), OutputPort)
      End Get
    End Property

    Public Sub New()
      CreatePorts()
      ' Width is set only for a newly built block; the deserialization constructor does not set
      ' it.
      Me.Width = 120
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      ' Add order fixes the collection order, so DayOfWeek sits between Day and Hour here, unlike
      ' the order of the accessors above.
      OutputPorts.Add(New OutputPort(Me, "Year", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Month", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Day", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DayOfWeek", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Hour", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Minute", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Second", PortType.Numeric))
    End Sub

    Public Overrides Function Clone() As Shape
      Dim shape = New BacnetRealTimeClock()
      CopyShapeProperties(shape)
      Return shape
    End Function

  End Class
End Namespace
