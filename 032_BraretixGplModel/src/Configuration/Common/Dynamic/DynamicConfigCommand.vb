Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Represents a dynamic device command.
	''' </summary>
	<Serializable>
	Public MustInherit Class DynamicConfigCommand
		Inherits DynamicConfigObject

		''' <summary>
		''' Not serialized: after deserialization it stays Nothing until SetAssembly runs again.
		''' </summary>
		<NonSerialized()>
		Private m_Assembly As Assembly

        ''' <summary>
        ''' Gets the assembly of the command.
        ''' </summary>
        Public ReadOnly Property Assembly As Assembly
			Get
				Return Me.m_Assembly
			End Get
		End Property

		''' <summary>
		''' Triggered when this command is pre-compiled.
		''' </summary>
		Public Event PreCompiled(sender As Object, e As CommandPreCompiledEventArgs)

#Region "Constructors"

		''' <summary>
		''' Creates a new instance of <see cref="DynamicConfigCommand"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="DynamicConfigCommand"/>.
		''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Public"

		''' <summary>
		''' Initializes the members specific to this command.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
		End Sub

		''' <summary>
		''' Pre-compiles this command.
		''' </summary>
		Public Overridable Sub PreCompile(output As AssemblyCompilationOutput)
			' Default behaviour: the command itself is its only device command, and the event
			' carries just itself.
			output.DeviceCommandsToCompile.Add(Me)
			Me.OnPreCompiled(New CommandPreCompiledEventArgs(Me))
		End Sub

		''' <summary>
		''' Compiles this command.
		''' </summary>
		Public Overridable Sub Compile(output As AssemblyCompilationOutput)
		End Sub

		''' <summary>
		''' Gets the name of the command.
		''' </summary>
		Public Overrides Function ToString() As String
			Return Me.Name.Value
		End Function

#End Region

		''' <summary>
		''' Raises the <see cref="PreCompiled"/> event.
		''' </summary>
		Protected Sub OnPreCompiled(e As CommandPreCompiledEventArgs)
			' With no subscribers, such as a command that no link targets, this does nothing.
			RaiseEvent PreCompiled(Me, e)
		End Sub

		''' <summary>
		''' Sets the assembly.
		''' </summary>
		Friend Sub SetAssembly(asm As Assembly)
			Me.m_Assembly = asm
			' The holder follows the assembly: detaching clears it, attaching takes the assembly's
			' holder.
			If asm Is Nothing Then
				Me.SetHolder(Nothing)
			Else
				Me.SetHolder(asm.Holder)
			End If
		End Sub

    End Class
End Namespace
