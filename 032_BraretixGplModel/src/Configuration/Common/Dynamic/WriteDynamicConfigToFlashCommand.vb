Imports Braretix.Shared.Properties

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' A device command copying Length bytes of the dynamic configuration data, from SourceOffset,
	''' to the current write position.
	''' </summary>
	<Serializable>
	Public Class WriteDynamicConfigToFlashCommand
		Inherits DynamicConfigCommand

		''' <summary>
		''' Device code of the command (guessed: no file names the device's command codes).
		''' </summary>
		Friend Const CommandCode As Byte = 2

		''' <summary>
		''' Gets the offset of the bytes to copy within the configuration data.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The offset of the bytes to copy within the configuration data.")>
		Public ReadOnly Property SourceOffset As GenericProperty(Of UShort)
			Get
				Return CType(Me.Properties("SourceOffset"), GenericProperty(Of UShort))
			End Get
		End Property

		''' <summary>
		''' Gets the number of bytes to copy.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The number of bytes to copy.")>
		Public ReadOnly Property Length As GenericProperty(Of UShort)
			Get
				Return CType(Me.Properties("Length"), GenericProperty(Of UShort))
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of <see cref="WriteDynamicConfigToFlashCommand"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="WriteDynamicConfigToFlashCommand"/>.
		''' </summary>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Initializes the members specific to this command.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New GenericProperty(Of UShort)(Me, "SourceOffset", 0US))
			Me.AddProperty(New GenericProperty(Of UShort)(Me, "Length", 0US))
			Me.Name.Value = "Write Config To Flash"
		End Sub

		''' <summary>
		''' Compiles this command: code, source offset (2 bytes), length (2 bytes).
		''' </summary>
		Public Overrides Sub Compile(output As AssemblyCompilationOutput)
			Dim endianness As [Shared].Tools.Endianness = output.MainOutput.Platform.DefaultEndianness
			output.AssemblyData.WriteByte(CommandCode)
			output.AssemblyData.Write([Shared].Tools.BinaryConverter.GetBytes(CULng(Me.SourceOffset.Value), 2, endianness), 0, 2)
			output.AssemblyData.Write([Shared].Tools.BinaryConverter.GetBytes(CULng(Me.Length.Value), 2, endianness), 0, 2)
		End Sub

	End Class

End Namespace
