Imports Braretix.Shared.Properties

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' A device command moving the write position in the configuration memory to
	''' BaseDestinationOffset + DestinationOffsetMultiplier * (dynamic parameter DynamicParameterIndex).
	''' </summary>
	<Serializable>
	Public Class GoToConfigOffsetCommand
		Inherits DynamicConfigCommand

		''' <summary>
		''' Device code of the command (guessed: no file names the device's command codes).
		''' </summary>
		Friend Const CommandCode As Byte = 1

		''' <summary>
		''' Gets the offset where the writing starts.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The offset where the writing starts.")>
		Public ReadOnly Property BaseDestinationOffset As GenericProperty(Of UInteger)
			Get
				Return CType(Me.Properties("BaseDestinationOffset"), GenericProperty(Of UInteger))
			End Get
		End Property

		''' <summary>
		''' Gets the multiplier applied to the dynamic parameter.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The multiplier applied to the dynamic parameter, added to the base offset.")>
		Public ReadOnly Property DestinationOffsetMultiplier As GenericProperty(Of UShort)
			Get
				Return CType(Me.Properties("DestinationOffsetMultiplier"), GenericProperty(Of UShort))
			End Get
		End Property

		''' <summary>
		''' Gets the index of the dynamic parameter to multiply.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The index of the dynamic parameter to multiply.")>
		Public ReadOnly Property DynamicParameterIndex As GenericProperty(Of Byte)
			Get
				Return CType(Me.Properties("DynamicParameterIndex"), GenericProperty(Of Byte))
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of <see cref="GoToConfigOffsetCommand"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="GoToConfigOffsetCommand"/>.
		''' </summary>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Initializes the members specific to this command.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New GenericProperty(Of UInteger)(Me, "BaseDestinationOffset", 0UI))
			Me.AddProperty(New GenericProperty(Of UShort)(Me, "DestinationOffsetMultiplier", 0US))
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "DynamicParameterIndex", 0))
			Me.Name.Value = "Go To Offset"
		End Sub

		''' <summary>
		''' Compiles this command: code, base offset (4 bytes), multiplier (2 bytes), parameter index (1 byte).
		''' </summary>
		Public Overrides Sub Compile(output As AssemblyCompilationOutput)
			Dim endianness As [Shared].Tools.Endianness = output.MainOutput.Platform.DefaultEndianness
			output.AssemblyData.WriteByte(CommandCode)
			output.AssemblyData.Write([Shared].Tools.BinaryConverter.GetBytes(CULng(Me.BaseDestinationOffset.Value), 4, endianness), 0, 4)
			output.AssemblyData.Write([Shared].Tools.BinaryConverter.GetBytes(CULng(Me.DestinationOffsetMultiplier.Value), 2, endianness), 0, 2)
			output.AssemblyData.WriteByte(Me.DynamicParameterIndex.Value)
		End Sub

	End Class

End Namespace
