Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Represents a command writing a dynamic input value into a resource property.
	''' </summary>
	<Serializable>
	Public Class WriteResourcePropertyCommand
		Inherits DynamicConfigCommand
		Implements ISpecifyResourcePropertyPath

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
		''' Gets the index of the dynamic input holding the value to write.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The index of the dynamic input holding the value to write.")>
		Public ReadOnly Property InputParameterIndex As GenericProperty(Of Byte)
			Get
				Return CType(Me.Properties("InputParameterIndex"), GenericProperty(Of Byte))
			End Get
		End Property

		''' <summary>
		''' Gets the name of the Property to write (ResourceName.PropertyName).
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The name of the resource property to write (ResourceName.PropertyName)."), System.ComponentModel.Editor(GetType(ResourcePropertyNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
		Public ReadOnly Property PropertyName As GenericProperty(Of String)
			Get
				Return CType(Me.Properties("PropertyName"), GenericProperty(Of String))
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
		''' Creates a new instance of <see cref="WriteResourcePropertyCommand"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="WriteResourcePropertyCommand"/>.
		''' </summary>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Initializes or reinitializes the properties of the component.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New GenericProperty(Of String)(Me, "PropertyName", String.Empty))
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "ResourceParameterIndex", 0))
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "InputParameterIndex", 1))
			Me.AddProperty(New GenericProperty(Of DynamicDataInputType)(Me, "InputType", DynamicDataInputType.UnsignedInteger8Bits))
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "BitMask", &HFF))

			'update the name of the command
			Me.Name.Value = "Write Property"
		End Sub

		''' <summary>
		''' Pre-compiles this command into a go-to and a write of the input value.
		'''</summary>
		Public Overrides Sub PreCompile(output As AssemblyCompilationOutput)
			Dim template As DeviceTemplate = DirectCast(output.MainOutput.Platform, ISupportsDeviceTemplate).DeviceTemplate
			Dim args As New CommandPreCompiledEventArgs()

			'extract the name of the property to use
			Dim propertyNameParts As String() = Me.PropertyName.Value.Split(New Char() {"."c}, 2)
			Dim entry As MemoryMapEntry = CType(template.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry(propertyNameParts(0))

			If entry Is Nothing OrElse propertyNameParts.Length < 2 Then
				output.MainOutput.Errors.Add(New DynamicConfigCompilationError(String.Format("Unable to find the resource type '{0}'.", propertyNameParts(0)), Me, Compilation.ErrorSeverity.Critical))
				Return
			End If

			Dim resource As BinaryConfigurableResource = DirectCast(entry.CreateResource(output.MainOutput.Platform), BinaryConfigurableResource)
			Dim prop As ResourceProperty = TryCast(DirectCast(resource, IObjectPropertyContainer).GetPropertyFromPath(propertyNameParts(1)), ResourceProperty)

			If prop Is Nothing Then
				output.MainOutput.Errors.Add(New DynamicConfigCompilationError(String.Format("Unable to find the property '{0}'.", propertyNameParts(1)), Me, Compilation.ErrorSeverity.Critical))
				Return
			End If

			'go to the offset of the property in the resource given by the dynamic parameter
			Dim gotoOffsetCommand As New GoToConfigOffsetCommand()
			gotoOffsetCommand.BaseDestinationOffset.Value = CUInt(entry.FileOffset + prop.GetMemoryOffset())
			gotoOffsetCommand.DestinationOffsetMultiplier.Value = CUShort(resource.GetConfigurationBinarySizeForPlatform(output.MainOutput.Platform))
			gotoOffsetCommand.DynamicParameterIndex.Value = Me.ResourceParameterIndex.Value
			output.DeviceCommandsToCompile.Add(gotoOffsetCommand)
			args.CommandsToCompile.Add(gotoOffsetCommand)

			'write the input value there
			Dim writeCommand As New WriteInputValueToFlashCommand()
			writeCommand.InputParameterIndex.Value = Me.InputParameterIndex.Value
			writeCommand.InputType.Value = Me.InputType.Value
			writeCommand.BitMask.Value = Me.BitMask.Value
			output.DeviceCommandsToCompile.Add(writeCommand)
			args.CommandsToCompile.Add(writeCommand)

			Me.OnPreCompiled(args)
		End Sub

		Public Function IsPropertySupported(prop As ObjectProperty) As Boolean Implements ISpecifyResourcePropertyPath.IsPropertySupported
			' The properties whose value the editor maps to an input type.
			Return TypeOf prop Is ScalarProperty OrElse TypeOf prop Is BooleanProperty OrElse (prop.GetType().IsGenericType AndAlso prop.GetType().GetGenericTypeDefinition() Is GetType(EnumerationProperty(Of )))
		End Function

		Public ReadOnly Property PropertyPathProperty As ObjectProperty Implements ISpecifyResourcePropertyPath.PropertyPathProperty
			Get
				Return Me.PropertyName
			End Get
		End Property
	End Class
End Namespace
