Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.IP2
	''' <summary>
	''' IP2 Modbus point definition
	''' </summary>
	<Serializable()> _
	<DefaultName("Modbus Point")> _
	<Braretix.Gpl.Model.Platforms.PlatformInheritedSurrogateAttribute()> _
	<ObjectJsonWriter(GetType(IP2ModbusPointJsonWriter))> _
	<ObjectJsonReader(GetType(IP2ModbusPointJsonReader))> _
	Public Class IP2ModbusPoint
		Inherits IPModbusPoint

#Region "Fields"

		''' <summary>
		''' Register category for PropertyGrid
		''' </summary>
		Private Const RegisterCategory As String = "Register"

		''' <summary>
		''' System value category for PropertyGrid
		''' </summary>
		Private Const SystemValueCategory As String = "System Value"

#End Region

#Region "Properties"

		''' <summary>
		''' Type of modbus register (Input/Holding)
		''' </summary>
		<Category(RegisterCategory)> _
		Public Overrides ReadOnly Property RegisterType() As GenericProperty(Of ModbusRegisterType)
			Get
				Return MyBase.RegisterType
			End Get
		End Property

		''' <summary>
		''' Type of data in the Modbus register
		''' </summary>
		<Category(RegisterCategory)> _
		Public Overrides ReadOnly Property DataType() As GenericProperty(Of ModbusPointDataType)
			Get
				Return MyBase.DataType
			End Get
		End Property

		''' <summary>
		''' Modbus access type (read-only or read/write)
		''' </summary>
		<Category(RegisterCategory)> _
		Public Overrides ReadOnly Property AccessType() As GenericProperty(Of ModbusPointAccessType)
			Get
				Return MyBase.AccessType
			End Get
		End Property

		''' <summary>
		''' Default value in slave
		''' </summary>
		<Category(SystemValueCategory)> _
		Public Overrides ReadOnly Property DefaultValue() As GenericProperty(Of System.Single)
			Get
				Return MyBase.DefaultValue
			End Get
		End Property

		''' <summary>
		''' Data modbus units
		''' </summary>
		<Category(RegisterCategory)> _
		Public Overrides ReadOnly Property DataUnits() As GenericProperty(Of EngineeringUnits)
			Get
				Return MyBase.DataUnits
			End Get
		End Property

		''' <summary>
		''' Possible scale between modbus and system value
		''' </summary>
		<Category(SystemValueCategory)> _
		Public Overrides ReadOnly Property Scale() As GenericProperty(Of Single)
			Get
				Return MyBase.Scale
			End Get
		End Property

		''' <summary>
		''' Possible offset between modbus and system value
		''' </summary>
		<Category(SystemValueCategory)> _
		Public Overrides ReadOnly Property Offset() As GenericProperty(Of Single)
			Get
				Return MyBase.Offset
			End Get
		End Property

		''' <summary>
		''' The system value units
		''' </summary>
		<Category(SystemValueCategory)> _
		Public Overrides ReadOnly Property ValueUnits() As GenericProperty(Of EngineeringUnits)
			Get
				Return MyBase.ValueUnits
			End Get
		End Property

		''' <inheritdoc/>
		Public Overrides ReadOnly Property IsScalingAvailable() As Boolean
			Get
				' Scaling applies only to holding and input registers; every other register type
				' reports scaling as unavailable.
				Return ((RegisterType.Value = ModbusRegisterType.HoldingRegister) OrElse (RegisterType.Value = ModbusRegisterType.InputRegister))
			End Get
		End Property

#End Region

#Region "Public methods"

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Constructor. Creates a new modbus point based on source point
		''' </summary>
		Public Sub New(point As IPModbusPoint)
			' The caller's validator state is saved so the Finally block can restore it even if
			' CopyTo throws.
			Dim validatorsEnabled As Boolean = PropertyValidatorsEnabled

			' Validators are off during the copy, so each source value is assigned without the
			' per-property checks of this point.
			PropertyValidatorsEnabled = False

			Try
				point.CopyTo(Me)
			Finally
				' The properties validators must be restored
				PropertyValidatorsEnabled = validatorsEnabled
			End Try

			' The source default is converted to a system value: default * Scale + Offset. For
			' example, a default of 100 with scale 0.1 and offset 5 gives 15. Scale 1 with offset
			' 0 would not change it, so it is skipped. This runs after the validator state is
			' restored.
			If Scale.Value <> 1.0 OrElse Offset.Value <> 0.0F Then
				DefaultValue.Value = DefaultValue.Value * Scale.Value + Offset.Value
			End If
		End Sub

		''' <summary>
		''' Constructor for deserialization
		''' </summary>
		''' <param name="info">serialized object info</param>
		''' <param name="context">context</param>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Protected Methods"

		''' <inheritdoc/>
		Protected Overrides Sub UpdateDefaultValueRange()
			' Bit points limit the default value to 0..1. Any other data type removes the range,
			' so a bit limit does not remain after the data type changes.
			Select Case DataType.Value
				Case ModbusPointDataType.Bit
					DefaultValue.AddAttribute(New RangeAttribute(0, 1))

				Case Else
					DefaultValue.RemoveAttribute(Of RangeAttribute)()
			End Select
		End Sub

#End Region

	End Class

End Namespace
