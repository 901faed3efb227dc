Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.IP
	''' <summary>
	''' The block has seven numeric outputs and no inputs. It gives the controller's date, weekday
	''' and time.
	''' </summary>
	<Serializable, _
	ContextualHelp(941), _
	SinglePlatformRequirement("IP.Bacnet")> _
	Public Class BacnetIPRealTimeClock
		Inherits Block

		''' <summary>
		''' Returns the programmatic name for this block.
		''' </summary>                
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return "Real Time Clock"
			End Get
		End Property


		''' <summary>
		''' Returns Block Image from Resources file.
		''' </summary>               
		Protected Overrides Function InternalGetImage() As Image
			Return Shape.GetBlockImage("Rtc")
		End Function

		''' <summary>
		''' Gets the general purpose block category.
		''' </summary>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.Time
			End Get
		End Property


		''' <summary>
		''' Gets the year output port.
		''' </summary>        
		<Browsable(False)>
		Public ReadOnly Property YearOutput() As OutputPort
			Get
				' Each port name used as a key here must match a name added in CreatePorts.
				Return DirectCast(OutputPorts("Year"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Month output port.
		''' </summary>        
		<Browsable(False)>
		Public ReadOnly Property MonthOutput() As OutputPort
			Get
				Return DirectCast(OutputPorts("Month"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Day output port.
		''' </summary>        
		<Browsable(False)>
		Public ReadOnly Property DayOutput() As OutputPort
			Get
				Return DirectCast(OutputPorts("Day"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Hour output port.
		''' </summary>        
		<Browsable(False)>
		Public ReadOnly Property HourOutput() As OutputPort
			Get
				Return DirectCast(OutputPorts("Hour"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Minute output port.
		''' </summary>        
		<Browsable(False)>
		Public ReadOnly Property MinuteOutput() As OutputPort
			Get
				Return DirectCast(OutputPorts("Minute"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Second output port.
		''' </summary>        
		<Browsable(False)>
		Public ReadOnly Property SecondOutput() As OutputPort
			Get
				Return DirectCast(OutputPorts("Second"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the DayOfWeek output port.
		''' </summary>        
		<Browsable(False)>
		Public ReadOnly Property DayOfWeekOutput() As OutputPort
			Get
				Return DirectCast(OutputPorts("DayOfWeek"), OutputPort)
			End Get
		End Property

#Region "Contructors"
		''' <summary>
		''' Initializes a new instance of the <see cref="BacnetIPRealTimeClock"/> class.
		''' </summary>              
		Public Sub New()
			' Create the ports .
			CreatePorts()
			' Width is set only for new blocks. The deserializing constructor does not set it.
			Width = 120
		End Sub


		''' <summary>
		''' Initializes a new instance of the <see cref="BacnetIPRealTimeClock"/> class.
		''' </summary>
		''' <param name="info">An object containing the information required to deserialize the object.</param>
		''' <param name="context">The structure describing the source and destination for serialization.</param>               
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' The ports are added again on every construction, including deserialization, after
			' the base state is restored.
			MyBase.New(info, context)
			' Create the ports .            
			CreatePorts()
		End Sub

		''' <summary>
		''' Creates the ports.
		''' </summary>    
		Private Sub CreatePorts()
			' DayOfWeek is added after Day, which differs from the property order above. The
			' accessors look ports up by name, not by position.
			OutputPorts.Add(New OutputPort(Me, "Year", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "Month", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "Day", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "DayOfWeek", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "Hour", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "Minute", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "Second", PortType.Numeric))

		End Sub
#End Region

#Region "Methods"
		''' <summary>
		''' Creates a copy of the object.
		''' </summary>
		''' <returns>A copy of the object.</returns>
		Public Overrides Function Clone() As Shape
			' The constructor of the new instance adds its ports before the properties are copied.
			Dim clonedShape As New BacnetIPRealTimeClock()
			CopyShapeProperties(clonedShape)
			Return clonedShape
		End Function

#End Region

	End Class
End Namespace
