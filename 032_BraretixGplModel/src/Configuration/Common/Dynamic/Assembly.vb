Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Represents an assembly.
	''' </summary>
	<Serializable>
	Public Class Assembly
		Inherits DynamicConfigObject

#Region "Private Attributes"

		''' <summary>
		''' Skipped by the formatter; GetObjectData and SetObjectData store it by hand under
		''' "Commands".
		''' </summary>
		<NonSerialized()>
		Private WithEvents m_Commands As PowerList(Of DynamicConfigCommand)

#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets the list of commands for this function.
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property Commands As PowerList(Of DynamicConfigCommand)
			Get
				' Created on first access, which also covers a list restored as Nothing.
				If Me.m_Commands Is Nothing Then Me.m_Commands = New PowerList(Of DynamicConfigCommand)
				Return Me.m_Commands
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Creates a new instance of <see cref="Assembly"/>.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="Assembly"/>.
		''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Public Methods"

		''' <summary>
		''' Initializes the members specific to this function.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
		End Sub

		''' <summary>
		''' Pre-compiles this function.
		''' </summary>
		Public Function PreCompile(mainOutput As DynamicConfigCompilationOutput) As AssemblyCompilationOutput
			Dim output As New AssemblyCompilationOutput(mainOutput)

			'notify the commands to compile
			For Each command As DynamicConfigCommand In Me.Commands
				' List order decides device command order; links do not depend on it, since the
				' PreCompiled handshake works whichever of link and target runs first.
				command.PreCompile(output)
			Next

			'add to the main collection
			mainOutput.AssemblyOutputs.Add(output)
			Return output
		End Function

		''' <summary>
		''' Compiles this function.
		''' </summary>
		Public Sub Compile(assemblyOutput As AssemblyCompilationOutput)
			'write the number of commands to compile
			assemblyOutput.AssemblyData.WriteByte(CByte(assemblyOutput.DeviceCommandsToCompile.Count))

			'process the instructions
			For Each instruction In assemblyOutput.DeviceCommandsToCompile
				' The count written before this loop is one byte, so CByte throws
				' OverflowException past 255 device commands; each command then writes its own
				' bytes in list order.
				instruction.Compile(assemblyOutput)
			Next
		End Sub

#End Region

#Region "Base Class Overrides - DynamicConfigObject"

		''' <summary>
		''' Serializes the component's properties.
		''' </summary>
        Protected Overloads Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.GetObjectData(info, context)
			' Writes the field, not the property, so an assembly whose list was never touched
			' serializes Nothing.
			info.AddValue("Commands", Me.m_Commands)
		End Sub

		''' <summary>
		''' Deserializes the component's properties.
		''' </summary>
        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
			MyBase.SetObjectData(info)
            ' Assigning the field directly raises no Inserted events, so the restored commands are
            ' attached to this assembly here.
            Me.m_Commands = DirectCast(info.GetValue("Commands", GetType(PowerList(Of DynamicConfigCommand))), PowerList(Of DynamicConfigCommand))
            If Me.m_Commands IsNot Nothing Then
                For Each cmd In Me.m_Commands
                    cmd.SetAssembly(Me)
                Next
            End If
		End Sub

		''' <summary>
		''' Triggered when a command is added.
		''' </summary>
		Private Sub OnCommandInserted(sender As Object, e As PowerListEventArgs(Of DynamicConfigCommand)) Handles m_Commands.Inserted
			' An assembly owns its commands: insertion attaches each one to this assembly and its
			' holder.
			e.Element.SetAssembly(Me)
		End Sub

		''' <summary>
		''' Triggered when a command is removed.
		''' </summary>
		Private Sub OnCommandRemoved(sender As Object, e As PowerListEventArgs(Of DynamicConfigCommand)) Handles m_Commands.Removed
			' Removal detaches the command and clears its holder.
			e.Element.SetAssembly(Nothing)
		End Sub

		''' <summary>
		''' Raises the HolderChanged event.
		''' </summary>
		Protected Overrides Sub OnHolderChanged(e As EventArgs)
			' Keeps every command's holder equal to the assembly's when the assembly's holder
			' changes.
			For Each cmd In Me.Commands
				cmd.SetHolder(Me.Holder)
			Next
		End Sub

		''' <summary>
		''' Clones this object.
		''' </summary>
		Public Overrides Function Clone() As Component
			Dim copy As Assembly = DirectCast(MyBase.Clone(), Assembly)

			' Each command is cloned, so the copy holds no command instance of this assembly.
			For Each cmd In Me.Commands
				copy.Commands.Add(DirectCast(cmd.Clone(), DynamicConfigCommand))
			Next

			Return copy
		End Function

#End Region

	End Class

End Namespace
