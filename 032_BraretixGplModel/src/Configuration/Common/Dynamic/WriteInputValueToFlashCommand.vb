Imports Braretix.Shared.Properties

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' A device command writing a dynamic input value, converted to InputType and masked with
	''' BitMask, at the current write position.
	''' </summary>
	<Serializable>
	Public Class WriteInputValueToFlashCommand
		Inherits DynamicConfigCommand

		''' <summary>
		''' Device code of the command (guessed: no file names the device's command codes).
		''' </summary>
		Friend Const CommandCode As Byte = 3

		''' <summary>
		''' Gets the index of the dynamic input to write.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The index of the dynamic input to write.")>
		Public ReadOnly Property InputParameterIndex As GenericProperty(Of Byte)
			Get
				Return CType(Me.Properties("InputParameterIndex"), GenericProperty(Of Byte))
			End Get
		End Property

		''' <summary>
		''' Gets the type the input value is written as.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The type the input value is written as.")>
		Public ReadOnly Property InputType As GenericProperty(Of DynamicDataInputType)
			Get
				Return CType(Me.Properties("InputType"), GenericProperty(Of DynamicDataInputType))
			End Get
		End Property

		''' <summary>
		''' Gets the mask of the bits to write.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The mask of the bits to write.")>
		Public ReadOnly Property BitMask As GenericProperty(Of Byte)
			Get
				Return CType(Me.Properties("BitMask"), GenericProperty(Of Byte))
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of <see cref="WriteInputValueToFlashCommand"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="WriteInputValueToFlashCommand"/>.
		''' </summary>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Initializes the members specific to this command.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "InputParameterIndex", 0))
			Me.AddProperty(New GenericProperty(Of DynamicDataInputType)(Me, "InputType", DynamicDataInputType.UnsignedInteger8Bits))
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "BitMask", &HFF))
			Me.Name.Value = "Write Input To Flash"
		End Sub

		''' <summary>
		''' Compiles this command: code, input index, input type, bit mask (1 byte each).
		''' </summary>
		Public Overrides Sub Compile(output As AssemblyCompilationOutput)
			output.AssemblyData.WriteByte(CommandCode)
			output.AssemblyData.WriteByte(Me.InputParameterIndex.Value)
			output.AssemblyData.WriteByte(CByte(Me.InputType.Value))
			output.AssemblyData.WriteByte(Me.BitMask.Value)
		End Sub

	End Class

End Namespace
