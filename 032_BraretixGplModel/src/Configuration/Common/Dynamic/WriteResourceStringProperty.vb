Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common.Dynamic
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Represents a command for set a string value.
	''' </summary>
	<Serializable>
	Public Class WriteResourceStringProperty
		Inherits DynamicConfigCommand
		Implements ISpecifyResourcePropertyPath

		''' <summary>
		''' Gets the index of the dynamic parameter to use for the Resource number.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The index of the dynamic parameter to use for the resource number.")>
		Public ReadOnly Property ResourceParameterIndex As GenericProperty(Of Byte)
			Get
				Return CType(Me.Properties("ResourceParameterIndex"), GenericProperty(Of Byte))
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
		''' Gets the value to write in the Resource
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The string value to write in the resource.")>
		Public ReadOnly Property Value As GenericProperty(Of String)
			Get
				Return CType(Me.Properties("Value"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of <see cref="WriteResourceStringProperty"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="WriteResourceStringProperty"/>.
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
			Me.AddProperty(New GenericProperty(Of String)(Me, "Value", String.Empty))
			Me.AddProperty(New GenericProperty(Of Byte)(Me, "ResourceParameterIndex", 0))

			'update the name of the command
			Me.Name.Value = "Write String Property"
		End Sub

		''' <summary>
		''' Pre-compiles this command.
		'''</summary>
		Public Overrides Sub PreCompile(output As AssemblyCompilationOutput)
			' The platform must implement ISupportsDeviceTemplate, otherwise DirectCast throws
			' InvalidCastException.
			Dim template As DeviceTemplate = DirectCast(output.MainOutput.Platform, ISupportsDeviceTemplate).DeviceTemplate

			'pre-compile event arguments
			Dim args As New CommandPreCompiledEventArgs()

			'extract the name of the property to use
			Dim propertyNameParts As String() = Me.PropertyName.Value.Split(New Char() {"."c}, 2)
			Dim entry As MemoryMapEntry = CType(template.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry(propertyNameParts(0))

			' An unknown resource type adds a critical error and returns before anything is
			' emitted or PreCompiled is raised, so links to this command receive nothing.
			If entry Is Nothing Then
				output.MainOutput.Errors.Add(New DynamicConfigCompilationError(String.Format("Unable to find the resource type '{0}'.", propertyNameParts(0)), Me, Compilation.ErrorSeverity.Critical))
				Return
			End If

			If propertyNameParts.Length < 2 Then
				output.MainOutput.Errors.Add(New DynamicConfigCompilationError(String.Format("Unable to find the property '{0}'.", Me.PropertyName.Value), Me, Compilation.ErrorSeverity.Critical))
				Return
			End If

			Dim resource As BinaryConfigurableResource = DirectCast(entry.CreateResource(output.MainOutput.Platform), BinaryConfigurableResource)

			'create and add a command to go to the offset where we need to write
			Dim gotoOffsetCommand As New GoToConfigOffsetCommand()
			' The base is the entry's file offset plus the property's offset inside one resource,
			' e.g. 256 + 12 = 268; the multiplier is one resource's binary size for this platform.
			' CUShort throws OverflowException for a size above 65535.
			gotoOffsetCommand.BaseDestinationOffset.Value = CUInt(entry.FileOffset + Me.GetPropertyOffset(output, resource, propertyNameParts(1)))
			gotoOffsetCommand.DestinationOffsetMultiplier.Value = CUShort(resource.GetConfigurationBinarySizeForPlatform(output.MainOutput.Platform))
			gotoOffsetCommand.DynamicParameterIndex.Value = Me.ResourceParameterIndex.Value
			output.DeviceCommandsToCompile.Add(gotoOffsetCommand)
			' Every emitted command also goes into the event arguments, so a linked command
			' injects the same sequence in the same order.
			args.CommandsToCompile.Add(gotoOffsetCommand)

			Dim valueInBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(Me.Value.Value)

			' Values over 32 UTF-8 bytes are cut to exactly 32 with no zero in the array; shorter
			' ones gain one zero byte, so "abc" becomes 4 bytes. Exactly 32 bytes stay as they
			' are.
			If valueInBytes.Length > 32 Then
				'resize the array to 32 bytes
				ReDim Preserve valueInBytes(31)
			ElseIf valueInBytes.Length < 32 Then
				'add the null terminating byte
				ReDim Preserve valueInBytes(valueInBytes.Length)
			End If

			'add the command to write to FLASH
			Dim writeCommand As New WriteDynamicConfigToFlashCommand()
			' Length is the array size, so it counts the appended zero for short values but not
			' the extra zero written after the data: "abc" gives Length 4 while Data grows by 5.
			writeCommand.Length.Value = CUShort(valueInBytes.Length)
			' Taken before writing, so it marks the start of this value in the main output's
			' shared stream; CUShort throws OverflowException once that stream passes 65535 bytes.
			writeCommand.SourceOffset.Value = CUShort(output.Data.Length)
			output.DeviceCommandsToCompile.Add(writeCommand)
			args.CommandsToCompile.Add(writeCommand)

			'write the command to the stream
			output.Data.Write(valueInBytes, 0, valueInBytes.Length)

			'write a null terminating byte
			output.Data.WriteByte(0)
			' Raised only after every command and byte has been emitted, so subscribers see the
			' full sequence.
			Me.OnPreCompiled(args)
		End Sub

		''' <summary>
		''' Gets the offset of the property to write.
		''' </summary>
		Private Function GetPropertyOffset(output As AssemblyCompilationOutput, resource As AdvancedConfigurableResource, propertyPath As String) As Integer
			Dim prop As ObjectProperty = DirectCast(resource, IObjectPropertyContainer).GetPropertyFromPath(propertyPath)

            ' Only a ResourceProperty has a memory offset; any other match, or no match, adds a
            ' critical error and returns -1.
            If TypeOf prop Is ResourceProperty Then
                Return DirectCast(prop, ResourceProperty).GetMemoryOffset()
            Else
                output.MainOutput.Errors.Add(New DynamicConfigCompilationError(String.Format("Unable to find the property '{0}'.", propertyPath), Me, Compilation.ErrorSeverity.Critical))
                Return -1
            End If
		End Function

        Public Function IsPropertySupported(prop As ObjectProperty) As Boolean Implements ISpecifyResourcePropertyPath.IsPropertySupported
            ' Limits selectable properties to string-valued ones, matching the text value this
            ' command writes.
            Return prop.ValueType Is GetType(String)
        End Function

        Public ReadOnly Property PropertyPathProperty As ObjectProperty Implements ISpecifyResourcePropertyPath.PropertyPathProperty
            Get
                ' Reports PropertyName as the path property of ISpecifyResourcePropertyPath.
                Return Me.PropertyName
            End Get
        End Property
    End Class
End Namespace
