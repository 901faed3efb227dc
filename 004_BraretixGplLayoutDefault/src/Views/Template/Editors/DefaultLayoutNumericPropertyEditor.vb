' A numeric property editor that mirrors one layout tree node. SetupLayout links it to a template
' and a node, looks up the node's variable by name, copies the node's visibility, enablement,
' read-only state and colors onto the control, and picks the edition unit. Later node property
' changes, template display-mode and measurement-system changes, and unit-setting changes on a
' SimpleVariable come back through handlers into the same Apply and unit helpers. Loading, writing
' and bound-value changes are also forwarded to a shared common handler. A custom type descriptor
' hides everything except the Model-prefixed properties.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Properties
Imports System.ComponentModel

Namespace Views.Template.Editors

	Public Class DefaultLayoutNumericPropertyEditor
		Inherits NumericPropertyEditor
		Implements IDefaultLayoutVariableEditor, ICustomTypeDescriptor

		''' <summary>
		''' Re-entrancy guard. It is True while the Apply helpers run from SetupLayout or
		''' OnModelPropertyChanged, and OnModelPropertyChanged does nothing while it is set.
		''' </summary>
		Dim m_ManualChange As Boolean

		''' <summary>
		''' Because these are WithEvents fields, assigning one moves its Handles-clause
		''' subscriptions to the new object, and setting it to Nothing in Dispose detaches them.
		''' </summary>
		Private WithEvents m_LayoutTemplate As DefaultLayoutTemplate
		Private WithEvents m_ModelObject As DefaultLayoutEditorNode
		''' <summary>
		''' No Handles clause targets this field; the unit and IsInSyncChanged handlers are attached
		''' by hand in SetupLayout.
		''' </summary>
		Private WithEvents m_Variable As Variable

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate Implements IDefaultLayoutPropertyEditor.LayoutTemplate
			Get
				Return Me.m_LayoutTemplate
			End Get
		End Property

		''' <summary>
		''' Raised at the start of Dispose, before the references are cleared, so listeners can
		''' still read ModelObject, LayoutTemplate and Variable.
		''' </summary>
		Public Event EditorDisposing As IDefaultLayoutPropertyEditor.EditorDisposingEventHandler Implements IDefaultLayoutPropertyEditor.EditorDisposing

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public ReadOnly Property Variable As Variable Implements IDefaultLayoutVariableEditor.Variable
			Get
				Return Me.m_Variable
			End Get
		End Property

		Public Sub New()
		End Sub

		Protected Overrides Sub Dispose(disposing As Boolean)
			Try
				' Raised first so that subscribers see the editor still linked to its node and
				' template.
				RaiseEvent EditorDisposing(Me, EventArgs.Empty)
				Me.m_ModelObject = Nothing
				Me.m_LayoutTemplate = Nothing
				' Mirrors the AddHandler calls in SetupLayout, which are made only for a
				' SimpleVariable. RemoveHandler with a fresh AddressOf works because delegates
				' compare equal by target and method.
				If TypeOf Me.m_Variable Is SimpleVariable Then
					RemoveHandler DirectCast(Me.m_Variable, SimpleVariable).UseUnits.ValueChanged, AddressOf OnVariableUnitsPropertyChanged
					RemoveHandler DirectCast(Me.m_Variable, SimpleVariable).SiUnit.ValueChanged, AddressOf OnVariableUnitsPropertyChanged
					RemoveHandler DirectCast(Me.m_Variable, SimpleVariable).UsUnit.ValueChanged, AddressOf OnVariableUnitsPropertyChanged
				End If
				Me.m_Variable = Nothing
			Finally
				' The Finally runs the base disposal even if an EditorDisposing subscriber throws.
				MyBase.Dispose(disposing)
			End Try
		End Sub

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public ReadOnly Property ModelObject As DefaultLayoutEditorNode Implements IDefaultLayoutPropertyEditor.ModelObject
			Get
				Return Me.m_ModelObject
			End Get
		End Property

		''' <summary>
		''' Design mode forces visibility, enablement and read-only state, so a mode switch has to
		''' re-apply all three.
		''' </summary>
		Protected Overridable Sub OnLayoutDisplayModeChanged(send As Object, e As EventArgs) Handles m_LayoutTemplate.DisplayModeChanged
			Me.SetLayoutDisplayMode(Me.m_LayoutTemplate.DisplayMode)
		End Sub

		''' <summary>
		''' The edition unit depends on the template's measurement system, so it is recomputed here.
		''' </summary>
		Protected Overridable Sub OnLayoutMeasurementSystemChanged(send As Object, e As LayoutTemplateMeasurementSystemEventArgs) Handles m_LayoutTemplate.MeasurementSystemChanged
			Me.UpdateLayoutEditionUnit()
		End Sub

		''' <summary>
		''' Shared by UseUnits, SiUnit and UsUnit, since any of them can change the chosen unit.
		''' </summary>
		Private Sub OnVariableUnitsPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
			Me.UpdateLayoutEditionUnit()
		End Sub

		Private Sub OnVariableOutgoingBindingAreInSyncChanged(sender As Object, e As BindingSourceEventArgs)
			Me.CommonHandler.OnVariableOutgoingBindingAreInSyncChanged(sender, e)
		End Sub

		''' <summary>
		''' With a null modelObject only the fields are stored and the editor stays unbound. With a
		''' node, layoutTemplate must be non-null because its VariableManager is dereferenced.
		''' </summary>
		Public Sub SetupLayout(layoutTemplate As DefaultLayoutTemplate, modelObject As DefaultLayoutEditorNode) Implements IDefaultLayoutPropertyEditor.SetupLayout
			Me.m_LayoutTemplate = layoutTemplate
			Me.m_ModelObject = modelObject

			If Me.ModelObject Is Nothing = False Then
				' GetVariable may return Nothing. In that case the handler and SimpleVariable
				' branches below are skipped, and the edition unit ends up Nothing.
				Me.m_Variable = Me.LayoutTemplate.VariableManager.GetVariable(Me.ModelObject.VariableName.Value)
				If Me.m_Variable IsNot Nothing Then AddHandler DirectCast(Me.m_Variable, IBindingSource).IsInSyncChanged, AddressOf OnVariableOutgoingBindingAreInSyncChanged

				If TypeOf Me.m_Variable Is SimpleVariable Then
					AddHandler DirectCast(Me.m_Variable, SimpleVariable).UseUnits.ValueChanged, New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf OnVariableUnitsPropertyChanged)
					AddHandler DirectCast(Me.m_Variable, SimpleVariable).SiUnit.ValueChanged, New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf OnVariableUnitsPropertyChanged)
					AddHandler DirectCast(Me.m_Variable, SimpleVariable).UsUnit.ValueChanged, New IObjectPropertyContainer.PropertyChangedEventHandler(AddressOf OnVariableUnitsPropertyChanged)
				End If

				Try
					' Keeps OnModelPropertyChanged from dispatching if the node raises
					' PropertyChanged while the initial values are applied.
					Me.m_ManualChange = True
					Me.ApplyModelVisible(Me.ModelObject.Visible.Value)
					Me.ApplyModelEnabled(Me.ModelObject.Enabled.Value)
					Me.ApplyModelReadOnly(Me.ModelObject.ReadOnly.Value)
					Me.ApplyModelForeColor(Me.ModelObject.ForeColor.Value)
					Me.ApplyModelBackColor(Me.ModelObject.BackColor.Value)
					Me.ApplyModelEditionForeColor(Me.ModelObject.EditionForeColor.Value)
					Me.ApplyModelEditionBackColor(Me.ModelObject.EditionBackColor.Value)
				Finally
					Me.m_ManualChange = False
				End Try

				' Runs last, after m_Variable is resolved, because the unit choice reads the
				' variable's unit settings.
				Me.UpdateLayoutEditionUnit()
			End If
		End Sub

		Protected Overrides Sub LoadPropertyValue()
			' The base load runs first, so the common handler is notified only after the value is
			' in the control.
			MyBase.LoadPropertyValue()
			Me.CommonHandler.OnBoundPropertyLoaded()
		End Sub

		Protected Overrides Sub OnBoundPropertyValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
			MyBase.OnBoundPropertyValueChanged(sender, e)

			' The common handler is told about the change only when this call is already on the
			' control's thread; from another thread only the base handling runs.
			If Me.InvokeRequired = False Then
				Me.CommonHandler.OnBoundPropertyChanged(sender, e)
			End If
		End Sub

		Protected Overrides Sub WritePropertyValue()
			' Brackets the base write. The Finally pairs OnBoundPropertyWritten with
			' OnWritingBoundProperty even if the write throws.
			Me.CommonHandler.OnWritingBoundProperty()
			Try
				MyBase.WritePropertyValue()
			Finally
				Me.CommonHandler.OnBoundPropertyWritten()
			End Try
		End Sub

		Private Sub OnModelPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs) Handles m_ModelObject.PropertyChanged
			If Me.InvokeRequired = True Then
				' Marshals to the control's thread by queueing a call back into this method with
				' the same sender and arguments.
				Me.BeginInvoke(Sub(s, e1) Me.OnModelPropertyChanged(s, e1), sender, e)
			Else
				If Me.m_ManualChange = False Then
					Try
						Me.m_ManualChange = True
						' Select Case True matches by reference identity against each node
						' property, and the first match wins. Properties not listed here, such as
						' OnChange or VariableName, are ignored.
						Select Case True
							Case e.RootEvent.Property Is Me.ModelObject.Visible : Me.ApplyModelVisible(e.RootEvent.NewValue)
							Case e.RootEvent.Property Is Me.ModelObject.Enabled : Me.ApplyModelEnabled(e.RootEvent.NewValue)
							Case e.RootEvent.Property Is Me.ModelObject.[ReadOnly] : Me.ApplyModelReadOnly(e.RootEvent.NewValue)
							Case e.RootEvent.Property Is Me.ModelObject.ForeColor : Me.ApplyModelForeColor(e.RootEvent.NewValue)
							Case e.RootEvent.Property Is Me.ModelObject.BackColor : Me.ApplyModelBackColor(e.RootEvent.NewValue)
							Case e.RootEvent.Property Is Me.ModelObject.EditionForeColor : Me.ApplyModelEditionForeColor(e.RootEvent.NewValue)
							Case e.RootEvent.Property Is Me.ModelObject.EditionBackColor : Me.ApplyModelEditionBackColor(e.RootEvent.NewValue)
						End Select
					Finally
						Me.m_ManualChange = False
					End Try
				End If
			End If
		End Sub

		''' <summary>
		''' In Design mode the control stays visible whatever the node says. For example,
		''' Visible=False becomes ProgrammerVisible=True.
		''' </summary>
		Private Sub ApplyModelVisible(visible As Boolean)
			If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then visible = True
			Me.ProgrammerVisible = visible
		End Sub

		Private Sub ApplyModelEnabled(enabled As Boolean)
			If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then enabled = True
			MyBase.Enabled = enabled
		End Sub

		''' <summary>
		''' In Design mode the editor always shows as a label. Otherwise ReadOnly=True gives the
		''' Label display mode and False gives Standard.
		''' </summary>
		Private Sub ApplyModelReadOnly([readOnly] As Boolean)
			If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then [readOnly] = True
			If [readOnly] = True Then
				Me.DisplayMode = PropertyEditorDisplayMode.Label
			Else
				Me.DisplayMode = PropertyEditorDisplayMode.Standard
			End If
		End Sub

		Private Sub ApplyModelForeColor(color As Color)
			Me.ForeColor = color
		End Sub

		Private Sub ApplyModelBackColor(color As Color)
			Me.BackColor = color
		End Sub

		Private Sub ApplyModelEditionForeColor(color As Color)
			Me.EditionForeColor = color
		End Sub

		Private Sub ApplyModelEditionBackColor(color As Color)
			Me.EditionBackColor = color
		End Sub

		''' <summary>
		''' Re-reads the node's current values; the Apply helpers check the template's current mode
		''' themselves. Colors do not depend on the mode, so they are not re-applied. Returns early
		''' when no node is linked.
		''' </summary>
		Private Sub SetLayoutDisplayMode(displayMode As DefaultLayoutDisplayMode)
			If Me.ModelObject Is Nothing Then Return
			Me.ApplyModelVisible(Me.ModelObject.Visible.Value)
			Me.ApplyModelEnabled(Me.ModelObject.Enabled.Value)
			Me.ApplyModelReadOnly(Me.ModelObject.ReadOnly.Value)
		End Sub

		''' <summary>
		''' The result stays Nothing unless there is a template, it has a measurement system, the
		''' variable is a SimpleVariable, and UseUnits is True. For example, SI with SiUnit holding
		''' a unit key sets EditionUnit to UnitsManager.GetUnit of that key. A measurement value
		''' other than SI or US leaves the unit Nothing.
		''' </summary>
		Private Sub UpdateLayoutEditionUnit()
			Dim newUnit As Unit = Nothing

			If Me.LayoutTemplate Is Nothing = False Then
				If Me.LayoutTemplate.MeasurementSystem Is Nothing = False AndAlso TypeOf Me.m_Variable Is SimpleVariable AndAlso DirectCast(Me.m_Variable, SimpleVariable).UseUnits.Value = True Then
					Select Case Me.LayoutTemplate.MeasurementSystem.Value
						Case MeasurementSystem.SI : newUnit = UnitsManager.GetUnit(DirectCast(Me.m_Variable, SimpleVariable).SiUnit.Value)
						Case MeasurementSystem.US : newUnit = UnitsManager.GetUnit(DirectCast(Me.m_Variable, SimpleVariable).UsUnit.Value)
					End Select
				End If
			End If

			' Assigned in every case, so a disabled or unresolved unit clears any earlier
			' EditionUnit.
			Me.EditionUnit = newUnit
		End Sub

#Region "All the browsable properties for the micro-editor"

		''' <summary>
		''' These getters dereference ModelObject without a null check, so SetupLayout must have
		''' linked a node before a property grid reads them.
		''' </summary>
		<Category("Design")>
		<DisplayName("VariableName")>
		Public ReadOnly Property ModelVariableName As String
			Get
				Return ModelObject.VariableName.Value
			End Get
		End Property

		<Category("Layout")>
		<DisplayName("Visible")>
		Public Property ModelVisible As ExpressionFormulaProperty(Of Boolean)
			Get
				Return Me.ModelObject.Visible
			End Get
			Set(value As ExpressionFormulaProperty(Of Boolean))

			End Set
		End Property

		<Category("Layout")>
		<DisplayName("Enabled")>
		Public Property ModelEnabled As ExpressionFormulaProperty(Of Boolean)
			Get
				Return Me.ModelObject.Enabled
			End Get
			Set(value As ExpressionFormulaProperty(Of Boolean))

			End Set
		End Property

		<Category("Layout")>
		<DisplayName("ReadOnly")>
		Public Property ModelReadOnly As ExpressionFormulaProperty(Of Boolean)
			Get
				Return Me.ModelObject.ReadOnly
			End Get
			Set(value As ExpressionFormulaProperty(Of Boolean))

			End Set
		End Property

		<Category("Appearance")>
		<DisplayName("ForeColor")>
		Public Property ModelForeColor As ExpressionFormulaProperty(Of Color)
			Get
				Return Me.ModelObject.ForeColor
			End Get
			Set(value As ExpressionFormulaProperty(Of Color))

			End Set
		End Property

		<Category("Appearance")>
		<DisplayName("BackColor")>
		Public Property ModelBackColor As ExpressionFormulaProperty(Of Color)
			Get
				Return Me.ModelObject.BackColor
			End Get
			Set(value As ExpressionFormulaProperty(Of Color))

			End Set
		End Property

		<Category("Appearance")>
		<DisplayName("EditionForeColor")>
		Public Property ModelEditionForeColor As ExpressionFormulaProperty(Of Color)
			Get
				Return Me.ModelObject.EditionForeColor
			End Get
			Set(value As ExpressionFormulaProperty(Of Color))

			End Set
		End Property

		<Category("Appearance")>
		<DisplayName("EditionBackColor")>
		Public Property ModelEditionBackColor As ExpressionFormulaProperty(Of Color)
			Get
				Return Me.ModelObject.EditionBackColor
			End Get
			Set(value As ExpressionFormulaProperty(Of Color))

			End Set
		End Property

		''' <summary>
		''' Only exposed for editing; nothing in this editor applies OnChange to the control.
		''' </summary>
		<Category("Events")>
		<DisplayName("OnChange")>
		Public Property ModelOnChange As ExpressionFunctionProperty
			Get
				Return Me.ModelObject.OnChange
			End Get
			Set(value As ExpressionFunctionProperty)

			End Set
		End Property

#End Region

#Region "Hook to the default properties shown to display only our properties"

		''' <summary>
		''' Passing True as noCustomTypeDesc makes TypeDescriptor skip this ICustomTypeDescriptor
		''' implementation, which avoids infinite recursion. The same applies to each delegating
		''' member below.
		''' </summary>
		Private Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
			Return TypeDescriptor.GetAttributes(Me, True)
		End Function

		Private Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
			Return TypeDescriptor.GetClassName(Me, True)
		End Function

		Private Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
			Return TypeDescriptor.GetComponentName(Me, True)
		End Function

		Private Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
			Return TypeDescriptor.GetConverter(Me, True)
		End Function

		Private Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
			Return TypeDescriptor.GetDefaultEvent(Me, True)
		End Function

		Private Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
			Return TypeDescriptor.GetDefaultProperty(Me, True)
		End Function

		Private Function GetEditor(editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
			Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
		End Function

		Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
			Return TypeDescriptor.GetEvents(Me, True)
		End Function

		Private Function GetEvents(attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
			Return TypeDescriptor.GetEvents(Me, attributes, True)
		End Function

		Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
			' An empty attribute array means no attribute filtering, so the result is the whole
			' Model-prefixed set.
			Return Me.GetProperties(New Attribute() {})
		End Function

		Public Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
			' The unfiltered descriptors come from the standard reflection view. They are then
			' narrowed by name.
			Dim pdcColl As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
			Dim pdcNewColl As PropertyDescriptorCollection = New PropertyDescriptorCollection(New PropertyDescriptor() {})

			For Each pdc As PropertyDescriptor In pdcColl
				' Keeps a property only if its name begins with "Model". For example, ModelVisible
				' is kept while Variable and the inherited control properties are dropped.
				' ModelObject also matches this pattern and is removed only if the caller's
				' attribute filter excludes it.
				If pdc.Name Like "Model*" Then
					pdcNewColl.Add(pdc)
				End If
			Next

			Return pdcNewColl
		End Function

		Private Function GetPropertyOwner(pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
			' Every descriptor resolves against this editor instance, whose Model properties
			' forward to the node.
			Return Me
		End Function

#End Region

		''' <summary>
		''' Field initializers run as the constructor starts, so the handler exists before
		''' SetupLayout or any load or write reaches it.
		''' </summary>
		Private m_CommonHandler As New DefaultLayoutVariableEditorCommonHandler(Me)

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Private ReadOnly Property CommonHandler As DefaultLayoutVariableEditorCommonHandler
			Get
				Return Me.m_CommonHandler
			End Get
		End Property

	End Class

End Namespace
