Imports Braretix.Shared.Properties

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' A command representing a link to another command.
	''' </summary>
	<Serializable>
	Public Class LinkCommand
		Inherits DynamicConfigCommand

		'avoid recursion
		Private m_Output As AssemblyCompilationOutput

		'save prevalidations for built-in commands
		Private m_Commands As List(Of DynamicConfigCommand)

		''' <summary>
		''' Gets the command which is the target of the link.
		''' </summary>
		<System.ComponentModel.Category("Parameters"), System.ComponentModel.Description("The command which is the target of the link.")>
		Public ReadOnly Property Command As GenericProperty(Of DynamicConfigCommand)
			Get
				' Returns the linked command's GenericProperty, which InitializeProperties
				' registers under the key "Command".
				Return CType(Me.Properties("Command"), GenericProperty(Of DynamicConfigCommand))
			End Get
		End Property

#Region "Constructors"

		''' <summary>
		''' Creates a new instance of <see cref="LinkCommand"/>.
		''' </summary>
		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="LinkCommand"/>.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Public"

		''' <summary>
		''' Initializes the members specific to this command.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New GenericProperty(Of DynamicConfigCommand)(Me, "Command"))
			' Subscribing here keeps the target's PreCompiled subscription in step with every
			' later change of Command.
			AddHandler DirectCast(Me.Command, ObjectProperty).ValueChanged, AddressOf Me.OnCommandValueChanged
			Me.Name.Value = "Link"
		End Sub

		''' <summary>
		''' Pre-compiles this command.
		''' </summary>
		Public Overrides Sub PreCompile(output As AssemblyCompilationOutput)
			' The base PreCompile is not called, so the link itself never becomes a device
			' command; only the target's commands are injected. A missing target adds a critical
			' error and injects nothing.
			If Me.Command.Value Is Nothing Then
				output.MainOutput.Errors.Add(New DynamicConfigCompilationError("Unable to find the linked command.", Me, Compilation.ErrorSeverity.Critical))
				Return
			End If

			' The target was pre-compiled earlier in this run, so its held commands go into this
			' output now; clearing the slot injects them once.
			If Me.m_Commands IsNot Nothing Then
				output.DeviceCommandsToCompile.AddRange(Me.m_Commands)
				Me.m_Commands = Nothing
				Return
			End If

			' The target has not been pre-compiled yet; OnCommandPreCompiled appends its commands
			' to this output when it is.
			Me.m_Output = output
		End Sub

#End Region

#Region "Private"

		''' <summary>
		''' Triggered when the value of the command is changed.
		''' Sub to the <see cref="DynamicConfigCommand.PreCompiled"/> to handle the injection.
		''' </summary>
		Private Sub OnCommandValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
			' Detaching the old target stops it from injecting into this link once Command points
			' elsewhere.
			If e.OldValue IsNot Nothing Then RemoveHandler DirectCast(e.OldValue, DynamicConfigCommand).PreCompiled, AddressOf Me.OnCommandPreCompiled
			If e.NewValue IsNot Nothing Then AddHandler DirectCast(e.NewValue, DynamicConfigCommand).PreCompiled, AddressOf Me.OnCommandPreCompiled
		End Sub

		''' <summary>
		''' Triggered when the command is pre-compiled.
		''' </summary>
		Private Sub OnCommandPreCompiled(sender As Object, e As CommandPreCompiledEventArgs)
			' This link was pre-compiled first and is waiting, so the commands go straight into
			' its output.
			If Me.m_Output IsNot Nothing Then
				Me.m_Output.DeviceCommandsToCompile.AddRange(e.CommandsToCompile)
				Me.m_Output = Nothing
				Return
			End If

			' Held until this link's PreCompile runs; a later pre-compile of the target replaces
			' them.
			Me.m_Commands = e.CommandsToCompile
		End Sub

#End Region

	End Class

End Namespace
