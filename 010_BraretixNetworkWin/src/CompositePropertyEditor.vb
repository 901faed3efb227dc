' Edits an object-valued property by building one child editor for each browsable sub-property and
' laying them out left to right in a flow panel inside the control container. Binding to a new
' property disposes the old panel. The panel and child editors are then built lazily on the first
' value load, using the assigned editor creator or a default one. This editor's extra controls and
' the child editors share that panel, and each child is resized whenever its own extra controls
' change.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Imports Braretix.Network.Win.UIGeneration

' Editor that can control other editors.
Public Class CompositePropertyEditor
	Inherits PropertyEditor

	Private m_FlowLayout As FlowLayoutPanel
	Private m_PropertyEditorCreator As IProperyEditorCreator

	<System.ComponentModel.Browsable(False)> _
	Public Overrides ReadOnly Property IsInError() As Boolean
		Get
			' While hidden from the programmer the editor never reports an error; otherwise the
			' state comes from the controls in the container.
			If Not ProgrammerVisible Then
				Return False

			Else
				Return ObjectBindingHelper.IsChildInError(MyBase.ControlContainer)
			End If
		End Get
	End Property

	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> _
	Public Property PropertyEditorCreator() As IProperyEditorCreator
		Get
			Return m_PropertyEditorCreator
		End Get
		Set(ByVal value As IProperyEditorCreator)
			m_PropertyEditorCreator = value
		End Set
	End Property

	<System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Overrides ReadOnly Property ExtraControlsLeftOffset() As Integer
		Get
			' Extra controls go into the flow panel next to the child editors, so no left offset
			' is applied.
			Return 0
		End Get
	End Property

	Protected Overrides Sub BindToProperty(ByVal prop As ObjectProperty)
		' Nothing is accepted so the editor can be unbound; any other value must be a property
		' container.
		If prop IsNot Nothing AndAlso Not TypeOf prop.Value Is IObjectPropertyContainer Then
			Throw New ArgumentException("The CompositePropertyEditor can only be bound to objects that implement IObjectPropertyContainer.")
		End If

		' Disposing the panel first makes LoadPropertyValue rebuild child editors for the new
		' value, since it only builds when the panel is Nothing.
		DisposeFlowLayoutControl()
		MyBase.BindToProperty(prop)
	End Sub

	Protected Overrides Sub LoadPropertyValue()
		If BoundProperty Is Nothing Then Return

		' Built once per binding; later loads leave the existing child editors as they are.
		If m_FlowLayout Is Nothing Then
			Me.CreateFlowLayoutControl()

			Dim creator As IProperyEditorCreator = Me.PropertyEditorCreator
			If creator Is Nothing Then creator = New GeneralPropertyEditorCreator

			' Create editors for each property.
			For Each prop As ObjectProperty In DirectCast(BoundProperty.Value, IObjectPropertyContainer).Properties
				' Check for browsability.
				Dim attrib As System.ComponentModel.BrowsableAttribute = prop.GetAttribute(GetType(System.ComponentModel.BrowsableAttribute), True)
				' A missing attribute counts as browsable; only an explicit false hides the
				' property.
				If (attrib IsNot Nothing) AndAlso (Not attrib.Browsable) Then Continue For

				Me.CreateEditor(prop, creator)
			Next

			' Added after the child editors, so left-to-right flow places them after the editors.
			Me.AddExtraControlsToLayout()
		End If
	End Sub

	Private Sub CreateEditor(ByVal prop As ObjectProperty, ByVal creator As IProperyEditorCreator)
		Dim editor As PropertyEditor = creator.CreatePropertyEditor(prop)
		' A creator may return Nothing, in which case that property simply gets no editor.
		If editor Is Nothing Then Return

		editor.BoundProperty = prop
		editor.AutoResizePropertyNameInContainer = False
		editor.Top = 0
		' Editing controls start just past the label's preferred width; a label preferring 60
		' pixels puts them at 61.
		editor.RuntimeEditingControlsLeftOffset = editor.lblPropertyName.PreferredWidth + 1
		editor.Height = m_FlowLayout.Height
		editor.Margin = New Padding(0, 0, 0, 0)

		' Re-measuring on each insert or removal keeps the child at its new preferred width in the
		' flow panel.
		AddHandler editor.ExtraControls.Inserted, _
			Sub(s As Object, e As PowerListEventArgs(Of Control))
				Me.AdjustControlWidth(editor)
			End Sub

		AddHandler editor.ExtraControls.Removed, _
			Sub(s As Object, e As PowerListEventArgs(Of Control))
				Me.AdjustControlWidth(editor)
			End Sub

		Me.AddToFlowLayoutControl(editor)
	End Sub

	Private Sub CreateFlowLayoutControl()
		Me.DisposeFlowLayoutControl()

		m_FlowLayout = New FlowLayoutPanel
		m_FlowLayout.FlowDirection = FlowDirection.LeftToRight
		m_FlowLayout.Padding = New Padding(0)
		m_FlowLayout.Dock = DockStyle.Fill

		' Zero padding lets the docked panel fill the whole container.
		ControlContainer.Padding = New Padding(0)
		ControlContainer.Controls.Add(m_FlowLayout)
	End Sub

	Private Sub DisposeFlowLayoutControl()
		If m_FlowLayout Is Nothing Then Return

		Me.DisposeContainerControls(m_FlowLayout)

		m_FlowLayout.Dispose()
		m_FlowLayout = Nothing

		ControlContainer.Controls.Clear()
	End Sub

	Private Sub AddToFlowLayoutControl(ByVal control As Control)
		If m_FlowLayout Is Nothing Then Return
		' Repeated adds are ignored, so a control is neither duplicated nor resized again.
		If m_FlowLayout.Controls.Contains(control) Then Return

		m_FlowLayout.Controls.Add(control)
		Me.AdjustControlWidth(control)
	End Sub

	Private Sub RemoveFromFlowLayoutControl(ByVal control As Control)
		If m_FlowLayout Is Nothing Then Return
		If Not m_FlowLayout.Controls.Contains(control) Then Return

		m_FlowLayout.Controls.Remove(control)
	End Sub

	''' <summary>
	''' Width is the preferred width plus 8, so a control preferring 120 pixels becomes 128 wide.
	''' </summary>
	Private Sub AdjustControlWidth(ByVal control As Control)
		' Insert a little margin space to seperate the controls.
		control.Width = control.PreferredSize.Width + 8
	End Sub


	Public Overrides Function GetActiveControl() As System.Windows.Forms.Control
		' The whole container, not a single child editor, serves as the active control.
		Return MyBase.ControlContainer
	End Function

	Protected Overrides Sub AddExtraControlToLayout(ByVal control As System.Windows.Forms.Control)
		Me.AddToFlowLayoutControl(control)
	End Sub

	Protected Overrides Sub RemoveExtraControlFromLayout(ByVal control As System.Windows.Forms.Control)
		Me.RemoveFromFlowLayoutControl(control)
	End Sub
	
End Class
