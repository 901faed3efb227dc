Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Represents a command loading a resource of a dynamic objects file into the device, at the
	''' resource number given by a dynamic parameter.
	''' </summary>
	<Serializable>
	Public Class LoadDynamicResourceCommand
		Inherits DynamicConfigCommand

		''' <summary>
		''' Gets the name of the dynamic objects file holding the resource.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The name of the dynamic objects file holding the resource.")>
		Public ReadOnly Property Filename As GenericProperty(Of String)
			Get
				Return CType(Me.Properties("Filename"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' Gets the type of the resource to load.
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property ResourceType As GenericProperty(Of Type)
			Get
				Return CType(Me.Properties("ResourceType"), GenericProperty(Of Type))
			End Get
		End Property

		''' <summary>
		''' Gets the index of the resource to load within the file.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The index of the resource to load within the file.")>
		Public ReadOnly Property ResourceIndex As GenericProperty(Of Integer)
			Get
				Return CType(Me.Properties("ResourceIndex"), GenericProperty(Of Integer))
			End Get
		End Property

		''' <summary>
		''' Gets the index of the dynamic parameter to use for the resource number.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The index of the dynamic parameter to use for the resource number.")>
		Public ReadOnly Property ResourceParameterIndex As GenericProperty(Of Byte)
			Get
				Return CType(Me.Properties("ResourceParameterIndex"), GenericProperty(Of Byte))
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of <see cref="LoadDynamicResourceCommand"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="LoadDynamicResourceCommand"/>.
		''' </summary>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Initializes the members specific to this command.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New GenericProperty(Of String)(Me, "Filename", String.Empty))
			Me.AddProperty(New GenericProperty(Of Type)(Me, "ResourceType"))
			Me.AddProperty(New GenericProperty(Of Integer)(Me, "ResourceIndex", 0))
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "ResourceParameterIndex", 0))
			Me.Name.Value = "Load Resource"
		End Sub

		''' <summary>
		''' Pre-compiles this command into a go-to and a copy of the resource's bytes.
		''' </summary>
		Public Overrides Sub PreCompile(output As AssemblyCompilationOutput)
			Dim file As DynamicObjectsFile = Me.Holder.GetFile(Me.Filename.Value)
			If file Is Nothing Then
				output.MainOutput.Errors.Add(New DynamicConfigCompilationError(String.Format("Unable to find the file '{0}'.", Me.Filename.Value), Me, Compilation.ErrorSeverity.Critical))
				Return
			End If

			Dim resource As BinaryConfigurableResource = TryCast(file.GetResource(Me.ResourceType.Value, Me.ResourceIndex.Value), BinaryConfigurableResource)
			Dim entry As MemoryMapEntry = Nothing
			If resource IsNot Nothing AndAlso resource.GetType().IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
				Dim template As DeviceTemplate = DirectCast(output.MainOutput.Platform, ISupportsDeviceTemplate).DeviceTemplate
				Dim info As ResourceConfigurationInfoAttribute = CType(resource.GetType().GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
				entry = CType(template.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry(info.ComponentName)
			End If

			If entry Is Nothing Then
				output.MainOutput.Errors.Add(New DynamicConfigCompilationError(String.Format("Unable to find the resource #{0} in the file '{1}'.", Me.ResourceIndex.Value + 1, Me.Filename.Value), Me, Compilation.ErrorSeverity.Critical))
				Return
			End If

			Dim args As New CommandPreCompiledEventArgs()
			Dim valueInBytes As Byte() = DirectCast(resource.GetConfigurationData(), BinaryResourceConfigurationData).BinaryData

			'go to the resource given by the dynamic parameter
			Dim gotoOffsetCommand As New GoToConfigOffsetCommand()
			gotoOffsetCommand.BaseDestinationOffset.Value = CUInt(entry.FileOffset)
			gotoOffsetCommand.DestinationOffsetMultiplier.Value = CUShort(resource.GetConfigurationBinarySizeForPlatform(output.MainOutput.Platform))
			gotoOffsetCommand.DynamicParameterIndex.Value = Me.ResourceParameterIndex.Value
			output.DeviceCommandsToCompile.Add(gotoOffsetCommand)
			args.CommandsToCompile.Add(gotoOffsetCommand)

			'copy the resource's bytes there
			Dim writeCommand As New WriteDynamicConfigToFlashCommand()
			writeCommand.Length.Value = CUShort(valueInBytes.Length)
			writeCommand.SourceOffset.Value = CUShort(output.Data.Length)
			output.DeviceCommandsToCompile.Add(writeCommand)
			args.CommandsToCompile.Add(writeCommand)

			output.Data.Write(valueInBytes, 0, valueInBytes.Length)
			Me.OnPreCompiled(args)
		End Sub

	End Class

End Namespace
