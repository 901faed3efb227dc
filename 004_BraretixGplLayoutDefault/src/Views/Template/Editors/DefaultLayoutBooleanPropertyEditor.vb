Imports System.ComponentModel
Imports Braretix.Shared.Bindings
Imports System.Windows.Forms
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Gpl.Layout.[Default].Documents
Imports Braretix.Gpl.Layout.[Default].Documents.LayoutTree
Imports Braretix.Gpl.Model.Configuration.Variables
Imports System.Drawing

Namespace Views.Template.Editors
    ''' <summary>
    ''' Standard checkbox property editor for the Default Layout model.
    ''' Provides a basic property editor and integration of the
    ''' property editor in the Default Layout patterns.
    ''' </summary>
    Public Class DefaultLayoutBooleanPropertyEditor
        Inherits BooleanPropertyEditor
        Implements IDefaultLayoutVariableEditor, ICustomTypeDescriptor

        ''' <summary>
        ''' Set while model values are being pushed into the control. OnModelPropertyChanged returns
        ''' early while it is True, so changes raised during an apply are not applied a second time.
        ''' </summary>
        Private m_ManualChange As Boolean
        Private WithEvents m_LayoutTemplate As DefaultLayoutTemplate
        Private WithEvents m_ModelObject As DefaultLayoutEditorNode
        Private WithEvents m_Variable As Variable
        Private m_CommonHandler As DefaultLayoutVariableEditorCommonHandler

        Public Sub New()
            MyBase.New

            ' The handler gets this editor, so it can act on it for the whole of its life.
            m_CommonHandler = New DefaultLayoutVariableEditorCommonHandler(Me)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            Try
                ' Raised before the fields are cleared, so listeners can still read ModelObject,
                ' LayoutTemplate and Variable.
                RaiseEvent EditorDisposing(Me, EventArgs.Empty)

                ' Assigning Nothing to a WithEvents field detaches its Handles methods, so the
                ' model, template and variable stop calling into a disposed control.
                m_ModelObject = Nothing
                m_LayoutTemplate = Nothing
                m_Variable = Nothing
            Finally
                ' In Finally so the base control is disposed even if an EditorDisposing listener
                ' throws.
                MyBase.Dispose(disposing)
            End Try
        End Sub

#Region "Properties"

        ''' <summary>
        ''' This the common handler object.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private ReadOnly Property CommonHandler As DefaultLayoutVariableEditorCommonHandler
            Get
                Return m_CommonHandler
            End Get
        End Property

        ''' <summary>
        ''' This is the layout template currently handling the property
        ''' editor.
        ''' </summary>
        ''' <value>The layout template providing the property editor</value>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate Implements IDefaultLayoutPropertyEditor.LayoutTemplate
            Get
                Return m_LayoutTemplate
            End Get
        End Property

        ''' <summary>
        ''' Gets the associated model object.
        ''' </summary>
        ''' <value>Model object associated with the editor.</value>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ModelObject As DefaultLayoutEditorNode Implements IDefaultLayoutPropertyEditor.ModelObject
            Get
                Return m_ModelObject
            End Get
        End Property

        ''' <summary>
        ''' Gets the bound variable.
        ''' </summary>
        ''' <value>The bound variable or nothing if not bound.</value>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property Variable As Variable Implements IDefaultLayoutVariableEditor.Variable
            Get
                Return m_Variable
            End Get
        End Property

#End Region

        Public Event EditorDisposing(sender As Object, e As EventArgs) Implements IDefaultLayoutPropertyEditor.EditorDisposing

#Region "Variable editor specific handles"

        ''' <summary>
        ''' Setups the property editor
        ''' </summary>
        ''' <param name="layoutTemplate">The layout template.</param>
        ''' <param name="modelObject">The model object to bind to</param>
        Public Sub SetupLayout(layoutTemplate As DefaultLayoutTemplate, modelObject As DefaultLayoutEditorNode) Implements IDefaultLayoutPropertyEditor.SetupLayout
            ' Stored before the model object is checked, so the template's DisplayModeChanged is
            ' handled even when no model object is given.
            m_LayoutTemplate = layoutTemplate
            m_ModelObject = modelObject

            ' With no model object, no variable is looked up and no model value is applied.
            If (Not Me.ModelObject Is Nothing) Then
                ' Assigning the WithEvents field subscribes
                ' OnVariableOutgoingBindingAreInSyncChanged to this variable. Variable may be
                ' Nothing when the editor is not bound.
                m_Variable = Me.LayoutTemplate.VariableManager.GetVariable(Me.ModelObject.VariableName.Value)
                If m_Variable IsNot Nothing Then AddHandler DirectCast(m_Variable, IBindingSource).IsInSyncChanged, AddressOf OnVariableOutgoingBindingAreInSyncChanged

                ' Applies the current value
                Try
                    ' Guards the applies below against re-entry through OnModelPropertyChanged.
                    m_ManualChange = True

                    ApplyModelVisible(Me.ModelObject.Visible.Value)
                    ApplyModelEnabled(Me.ModelObject.Enabled.Value)
                    ApplyModelReadOnly(Me.ModelObject.[ReadOnly].Value)

                    ApplyModelForeColor(Me.ModelObject.ForeColor.Value)
                    ApplyModelBackColor(Me.ModelObject.BackColor.Value)
                    ApplyModelEditionForeColor(Me.ModelObject.EditionForeColor.Value)
                    ApplyModelEditionBackColor(Me.ModelObject.EditionBackColor.Value)
                Finally
                    m_ManualChange = False
                End Try
            End If
        End Sub

#End Region

        Protected Overrides Sub LoadPropertyValue()
            MyBase.LoadPropertyValue()

            ' Notifies the common handler that the property value was 
            ' loaded so that it can set or not a specific behavior
            m_CommonHandler.OnBoundPropertyLoaded()
        End Sub

        Protected Overrides Sub OnBoundPropertyValueChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            MyBase.OnBoundPropertyValueChanged(sender, e)

            ' Off the UI thread the handler is not notified; this change is dropped, not
            ' marshalled.
            If (InvokeRequired) Then Return

            ' Just forwards the event notification to the handler
            ' This is mainly used by handler behaviors that needs to
            ' track the property value change (Value expression, data
            ' type detection, ...)
            m_CommonHandler.OnBoundPropertyChanged(sender, e)
        End Sub

        Protected Overrides Sub WritePropertyValue()
            ' Paired with OnBoundPropertyWritten, which runs even if the base write throws.
            m_CommonHandler.OnWritingBoundProperty()
            Try
                MyBase.WritePropertyValue()
            Finally
                m_CommonHandler.OnBoundPropertyWritten()
            End Try
        End Sub

#Region "LayoutTemplate event handles"

        ''' <summary>
        ''' Does nothing when SetupLayout was called without a model object. Only the three mode-dependent states
        ''' are reapplied; the colours do not depend on the display mode.
        ''' </summary>
        Protected Overridable Sub OnLayoutDisplayModeChanged(send As Object, e As EventArgs) Handles m_LayoutTemplate.DisplayModeChanged
            If (ModelObject Is Nothing) Then Return

            ApplyModelVisible(ModelObject.Visible.Value)
            ApplyModelEnabled(ModelObject.[Enabled].Value)
            ApplyModelReadOnly(ModelObject.[ReadOnly].Value)
        End Sub

        Private Sub OnVariableOutgoingBindingAreInSyncChanged(sender As Object, e As BindingSourceEventArgs)
            m_CommonHandler.OnVariableOutgoingBindingAreInSyncChanged(sender, e)
        End Sub

#End Region

        Private Sub OnModelPropertyChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs) Handles m_ModelObject.PropertyChanged
            If (InvokeRequired) Then
                ' Re-posts the same call to the UI thread and returns at once. The apply then
                ' happens later, asynchronously.
                BeginInvoke(New Action(Of Object, Object)(AddressOf OnModelPropertyChanged), sender, e)
                Return
            End If

            ' Skips changes raised while this editor is itself applying model values.
            If (m_ManualChange) Then Return

            Try
                m_ManualChange = True

                ' The first matching case wins. Properties are compared by reference to the model
                ' object's own instances, and any other property is ignored.
                Select Case True
                    Case e.RootEvent.Property Is ModelObject.Visible
                        ' CBool(Nothing) gives False, so a cleared value hides the control except
                        ' in design mode.
                        ApplyModelVisible(CBool(e.RootEvent.NewValue))

                    Case e.RootEvent.Property Is ModelObject.Enabled
                        ApplyModelEnabled(CBool(e.RootEvent.NewValue))

                    Case e.RootEvent.Property Is ModelObject.ReadOnly
                        ApplyModelReadOnly(CBool(e.RootEvent.NewValue))

                    Case e.RootEvent.Property Is ModelObject.ForeColor
                        ' CType(Nothing, Color) gives the default Color structure.
                        ApplyModelForeColor(CType(e.RootEvent.NewValue, Color))

                    Case e.RootEvent.Property Is ModelObject.BackColor
                        ApplyModelBackColor(CType(e.RootEvent.NewValue, Color))

                    Case e.RootEvent.Property Is ModelObject.EditionForeColor
                        ApplyModelEditionForeColor(CType(e.RootEvent.NewValue, Color))

                    Case e.RootEvent.Property Is ModelObject.EditionBackColor
                        ApplyModelEditionBackColor(CType(e.RootEvent.NewValue, Color))
                End Select

            Finally
                m_ManualChange = False
            End Try
        End Sub

#Region "Model properties applications (model -> control)"

        ''' <summary>
        ''' Applies the model visible value to the control.
        ''' </summary>
        ''' <param name="visible">The model visible or not</param>
        Private Sub ApplyModelVisible(visible As Boolean)
            ' In design mode, all properties are always visible.
            If (LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design) Then
                ' Have to make the control visible so we can dbl click on them to see the configuration
                visible = True
            End If

            ' In design mode this is True whatever the model says.
            ProgrammerVisible = visible
        End Sub

        ''' <summary>
        ''' Applies the model enabled value to the control.
        ''' </summary>
        ''' <param name="enabled">Model enabled or not.</param>
        Private Sub ApplyModelEnabled(enabled As Boolean)
            ' In design mode, all properties are always enabled.
            If (LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design) Then
                enabled = True
            End If

            MyBase.Enabled = enabled
        End Sub

        ''' <summary>
        ''' Applies the model readOnly value to the control.
        ''' </summary>
        ''' <param name="readOnly">Model readOnly state.</param>
        Private Sub ApplyModelReadOnly([readOnly] As Boolean)
            ' In design mode, all properties are always enabled even if it's readonly.
            If (LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design) Then
                ' Design mode keeps the control enabled, so it can be selected, but read-only, so
                ' its value cannot be changed.
                [readOnly] = True
            End If

            MyBase.ForceReadOnly = [readOnly]
        End Sub

        ''' <summary>
        ''' Sets the editor's caption foreground color
        ''' </summary>
        ''' <param name="color">The field foreground color.</param>
        Private Sub ApplyModelForeColor(color As Color)
            Me.ForeColor = color
        End Sub

        ''' <summary>
        ''' Sets the editor's caption background color
        ''' </summary>
        ''' <param name="color">The field background color.</param>
        Private Sub ApplyModelBackColor(color As Color)
            Me.BackColor = color
        End Sub

        ''' <summary>
        ''' Sets the editor's data editor's foreground color
        ''' </summary>
        ''' <param name="color">The field foreground color.</param>
        Private Sub ApplyModelEditionForeColor(color As Color)
            Me.EditionForeColor = color
        End Sub

        ''' <summary>
        ''' Sets the editor's data editor's background color
        ''' </summary>
        ''' <param name="color">The field background color.</param>
        Private Sub ApplyModelEditionBackColor(color As Color)
            Me.EditionBackColor = color
        End Sub

#End Region

#Region "Model properties accessors (property grid integration)"

        ''' <summary>
        ''' Gets the bound variable name.
        ''' </summary>
        ''' <value>The bound variable's name (may be nothing).</value>
        <Category("Design"), DisplayName("VariableName")>
        Public ReadOnly Property ModelVariableName As String
            Get
                ' Requires SetupLayout to have been called with a model object.
                Return ModelObject.VariableName.Value
            End Get
        End Property

#Region "Visible / Enabled / ReadOnly / ForeColor / BackColor / Editor*Color"

        ''' <summary>
        ''' Gets or sets the visible flag.
        ''' </summary>
        <Category("Layout"), DisplayName("Visible")>
        Public Property ModelVisible As ExpressionFormulaProperty(Of Boolean)
            Get
                ' The grid receives the model's own ExpressionFormulaProperty object. The setter
                ' ignores any replacement object.
                Return ModelObject.Visible
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the enabled state.
        ''' </summary>
        <Category("Layout"), DisplayName("Enabled")>
        Public Property ModelEnabled As ExpressionFormulaProperty(Of Boolean)
            Get
                Return ModelObject.Enabled
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the readonly state.
        ''' </summary>
        <Category("Layout"), DisplayName("ReadOnly")>
        Public Property ModelReadOnly As ExpressionFormulaProperty(Of Boolean)
            Get
                Return ModelObject.ReadOnly
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))
            End Set
        End Property

        <Category("Appearance"), DisplayName("ForeColor")>
        Public Property ModelForeColor As ExpressionFormulaProperty(Of Color)
            Get
                Return ModelObject.ForeColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))
            End Set
        End Property

        <Category("Appearance"), DisplayName("BackColor")>
        Public Property ModelBackColor As ExpressionFormulaProperty(Of Color)
            Get
                Return ModelObject.BackColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))
            End Set
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' Gets or sets the OnChange event.
        ''' </summary>
        <Category("Events"), DisplayName("OnChange")>
        Public Property ModelOnChange As ExpressionFunctionProperty
            Get
                Return ModelObject.OnChange
            End Get
            Set(value As ExpressionFunctionProperty)
            End Set
        End Property

#End Region

#End Region

#Region "ICustomTypeDescriptor implementation"

        ' We prefix all properties with the "Model" substring to easily include only the properties that
        ' we specifically illuminated for the default layout value editors.

        Private Function tps_GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            ' Passing True (noCustomTypeDesc) reads the plain reflected metadata. Without it,
            ' TypeDescriptor would call back into this ICustomTypeDescriptor and recurse.
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Function tps_GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Function tps_GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Function tps_GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Function tps_GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Function tps_GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Function tps_GetEditor(editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Private Function tps_GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        Private Function tps_GetEvents(attributes As Attribute()) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Private Function tps_GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' An empty attribute array applies no attribute filter; only the name filter below is
            ' used.
            Return GetProperties(New Attribute() {})
        End Function


        Public Function GetProperties(attributes As Attribute()) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' Only public properties come back here, so the private CommonHandler is never listed.
            Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
            ' Built from an array, so the collection is not read-only and Add works.
            Dim myPdc As PropertyDescriptorCollection = New PropertyDescriptorCollection(New PropertyDescriptor() {})

            For Each pd As PropertyDescriptor In pdc
                ' Only properties named with the "Model" prefix reach the grid. Examples are
                ' ModelVisible and ModelOnChange, but not Visible, Enabled or ForeColor inherited
                ' from the control. ModelObject also matches. It is kept out of the grid only by
                ' its Browsable(False) attribute, when the caller filters on that attribute.
                If (pd.Name Like "Model*") Then
                    myPdc.Add(pd)
                End If
            Next

            Return myPdc
        End Function

        Private Function tps_GetPropertyOwner(pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            ' Always return this instance as the property owner.
            Return Me
        End Function

#End Region

    End Class
End Namespace
