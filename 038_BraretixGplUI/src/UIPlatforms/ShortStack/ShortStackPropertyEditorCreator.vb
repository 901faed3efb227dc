' Builds property editors for the tree-node properties of a ShortStack resource, using the
' output-port format of the block that uses that resource. CreatePropertyEditor picks value bounds
' and hands the port format from GetPortFormat to EditorGenerator. It then raises EditorCreating
' so handlers can replace or cancel the editor, and raises EditorCreated for the editor that is
' kept. GetPortFormat reads the resource's users and the block's ports on every call, so each
' result reflects the current model.
Imports Braretix.Network.Win
Imports Braretix.Shared.Collections

Namespace UIPlatforms.ShortStack
	Public Class ShortStackPropertyEditorCreator : Implements IProperyEditorCreator
		Private m_Project As Model.Project
		Private m_Resource As Model.Configuration.ShortStack.ShortStackResource

		Public ReadOnly Property Project As Model.Project
			Get
				Return m_Project
			End Get
		End Property

		Public ReadOnly Property Resource As Model.Configuration.ShortStack.ShortStackResource
			Get
				Return Me.m_Resource
			End Get
		End Property

		Public Sub New(project As Model.Project, resource As Model.Configuration.ShortStack.ShortStackResource)
			If project Is Nothing Then
				Throw New ArgumentNullException(NameOf(project))
			End If

			If project Is Nothing Then
				Throw New ArgumentNullException(NameOf(resource))
			End If

			m_Project = project
			Me.m_Resource = resource
		End Sub

		Public Function CreatePropertyEditor(prop As [Shared].Properties.ObjectProperty) As PropertyEditor Implements IProperyEditorCreator.CreatePropertyEditor
			Dim editor As PropertyEditor

			' Only Drf tree nodes get an editor; any other property returns Nothing without
			' raising either event.
			If TypeOf prop Is Network.Data.Lon.Drf.TreeNodeBase Then
				Dim range As [Shared].Properties.ILimitedValue = TryCast(prop, [Shared].Properties.ILimitedValue)

				' When the property supplies limits, they become the editor's bounds.
				If range IsNot Nothing Then
					Dim minVal As Double = range.MinimumValue
					Dim maxVal As Double = range.MaximumValue

					editor = EditorGenerator.GenerateEditorFromFormat(m_Project, GetPortFormat(CType(prop, Network.Data.Lon.Drf.TreeNodeBase)), minVal, maxVal)
				Else
					Dim format As Model.Shapes.Blocks.PortFormat = GetPortFormat(CType(prop, Network.Data.Lon.Drf.TreeNodeBase))

					If format Is Nothing Then
						editor = Nothing
					Else
						' Without limits, the bounds fall back to the full Single range, widened
						' to Double.
						editor = EditorGenerator.GenerateEditorFromFormat(m_Project, format, Single.MinValue, Single.MaxValue)
					End If
				End If
			Else
				editor = Nothing
			End If

			If editor IsNot Nothing Then
				Dim editorArgs As EditorCreatingEventArgs = New EditorCreatingEventArgs(prop, editor)

				RaiseEvent EditorCreating(Me, editorArgs)

				' If a handler sets Cancel or clears Editor, the result is Nothing and
				' EditorCreated is not raised; an editor a handler swapped in is the one returned.
				If Not editorArgs.Cancel AndAlso editorArgs.Editor IsNot Nothing Then
					RaiseEvent EditorCreated(Me, New EditorCreatedEventArgs(prop, editorArgs.Editor))
					editor = editorArgs.Editor
				Else
					editor = Nothing
				End If
			Else
				editor = Nothing
			End If


			Return editor
		End Function

		Private Function GetPortFormat(node As Network.Data.Lon.Drf.TreeNodeBase) As Model.Shapes.Blocks.PortFormat
			Dim format As Model.Shapes.Blocks.PortFormat = Nothing

			' Only the first resource user is consulted, and only when it is a Block; otherwise
			' the format stays Nothing.
			If m_Resource.ResourceUsers.Count > 0 AndAlso TypeOf m_Resource.ResourceUsers(0).User Is Model.Shapes.Blocks.Block Then
				Dim block As Model.Shapes.Blocks.Block = CType(m_Resource.ResourceUsers(0).User, Model.Shapes.Blocks.Block)
				Dim portKey As String

				' A node with a parent is looked up by its FullName, while a root node maps to the
				' port named "Output".
				If node.Parent IsNot Nothing Then
					portKey = node.FullName
				Else
					portKey = "Output"
				End If

				' If the lookup gives Nothing, the format stays Nothing.
				If block.OutputPorts(portKey) IsNot Nothing Then
					format = block.OutputPorts(portKey).Format
				End If
			End If

			Return format
		End Function

		Public Event EditorCreating(sender As Object, e As EditorCreatingEventArgs) Implements IProperyEditorCreator.EditorCreating
		Public Event EditorCreated(sender As Object, e As EditorCreatedEventArgs) Implements IProperyEditorCreator.EditorCreated
	End Class
End Namespace
