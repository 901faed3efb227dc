' A text property editor that mirrors one layout model node. SetupLayout binds it to a template
' and a node, looks up the node's variable, and pushes the node's visibility, enabled, read-only
' and colour values onto the control. Later changes to the model arrive through
' OnModelPropertyChanged, which is marshalled to the UI thread, and changes to the template's
' display mode reapply the three state flags. In Design mode those flags are forced to visible,
' enabled and read-only. Loading, writing and bound-value changes are forwarded to a shared
' DefaultLayoutVariableEditorCommonHandler, and as an ICustomTypeDescriptor the editor exposes
' only its Model-prefixed properties to a property grid.
Imports System.ComponentModel
Imports Braretix.Network.Win

Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

Namespace Views.Template.Editors

    Public Class DefaultLayoutTextPropertyEditor
        Inherits TextPropertyEditor
        Implements IDefaultLayoutVariableEditor
        Implements ICustomTypeDescriptor

        ''' <summary>
        ''' Guard flag that is raised while model values are being applied. While it is True,
        ''' OnModelPropertyChanged ignores notifications, so changes caused by the apply calls are
        ''' not handled again re-entrantly.
        ''' </summary>
        Private m_ManualChange As Boolean
        ''' <summary>
        ''' Declared WithEvents so that the Handles clause on OnLayoutDisplayModeChanged follows
        ''' whichever template is assigned. Setting the field to Nothing detaches that handler.
        ''' </summary>
        Private WithEvents m_LayoutTemplate As DefaultLayoutTemplate
        ''' <summary>
        ''' Declared WithEvents so that OnModelPropertyChanged is attached to the current node
        ''' through its Handles clause and detached when the field is cleared.
        ''' </summary>
        Private WithEvents m_ModelObject As DefaultLayoutEditorNode
        ''' <summary>
        ''' The IsInSyncChanged subscription is not made through a Handles clause; SetupLayout
        ''' attaches it explicitly with AddHandler.
        ''' </summary>
        Private WithEvents m_Variable As Variable
        ''' <summary>
        ''' Created at field initialisation with a reference to this editor, so the handler is
        ''' available before SetupLayout runs.
        ''' </summary>
        Private m_CommonHandler As New DefaultLayoutVariableEditorCommonHandler(Me)

        ''' <summary>
        ''' Raised at the start of Dispose, before the references are cleared, so subscribers can
        ''' still read LayoutTemplate, ModelObject and Variable while they release their own
        ''' resources.
        ''' </summary>
        Public Event EditorDisposing(ByVal sender As Object, ByVal e As EventArgs) Implements IDefaultLayoutPropertyEditor.EditorDisposing

#Region "Properties"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property CommonHandler As DefaultLayoutVariableEditorCommonHandler
            Get
                Return Me.m_CommonHandler
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate Implements IDefaultLayoutPropertyEditor.LayoutTemplate
            Get
                Return Me.m_LayoutTemplate
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ModelObject As DefaultLayoutEditorNode Implements IDefaultLayoutPropertyEditor.ModelObject
            Get
                Return Me.m_ModelObject
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Variable As Variable Implements IDefaultLayoutVariableEditor.Variable
            Get
                Return Me.m_Variable
            End Get
        End Property

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            Try
                ' fire the EditorDisposing to allow potential sub editors to release as well...
                RaiseEvent EditorDisposing(Me, EventArgs.Empty)

                ' release resources
                Me.m_ModelObject = Nothing
                Me.m_LayoutTemplate = Nothing
                Me.m_Variable = Nothing
            Finally

                ' Base disposal runs in Finally so the control is released even if an
                ' EditorDisposing subscriber throws.
                MyBase.Dispose(disposing)

            End Try

        End Sub

        ''' <summary>
        ''' Storing into the WithEvents fields rewires the template and node handlers to the new
        ''' objects. With a Nothing node only the fields are stored and nothing is applied. With a
        ''' non-null node, layoutTemplate must not be Nothing, because both the variable lookup and
        ''' every ApplyModel state call read it.
        ''' </summary>
        Public Sub SetupLayout(ByVal layoutTemplate As DefaultLayoutTemplate, ByVal modelObject As DefaultLayoutEditorNode) Implements IDefaultLayoutPropertyEditor.SetupLayout

            Me.m_LayoutTemplate = layoutTemplate
            Me.m_ModelObject = modelObject

            If Me.ModelObject IsNot Nothing Then

                ' The variable is looked up by the node's VariableName. A Nothing result is
                ' tolerated: no sync handler is attached and Variable stays Nothing.
                Me.m_Variable = Me.LayoutTemplate.VariableManager.GetVariable(Me.ModelObject.VariableName.Value)
                ' The cast to IBindingSource is what gives access to IsInSyncChanged, whose
                ' notifications are forwarded to the common handler.
                If Me.m_Variable IsNot Nothing Then AddHandler DirectCast(Me.m_Variable, IBindingSource).IsInSyncChanged, AddressOf OnVariableOutgoingBindingAreInSyncChanged

                Try

                    ' The guard is raised so that model notifications triggered by the following
                    ' apply calls are ignored rather than reapplied.
                    Me.m_ManualChange = True

                    Me.ApplyModelVisible(Me.ModelObject.Visible.Value)
                    Me.ApplyModelEnabled(Me.ModelObject.Enabled.Value)
                    Me.ApplyModelReadOnly(Me.ModelObject.ReadOnly.Value)

                    Me.ApplyModelForeColor(Me.ModelObject.ForeColor.Value)
                    Me.ApplyModelBackColor(Me.ModelObject.BackColor.Value)

                    Me.ApplyModelEditionForeColor(Me.ModelObject.EditionForeColor.Value)
                    Me.ApplyModelEditionBackColor(Me.ModelObject.EditionBackColor.Value)

                Finally

                    ' The guard is reset in Finally. If it stayed set after a failing apply call,
                    ' every later model change would be ignored.
                    Me.m_ManualChange = False

                End Try

            End If

        End Sub

        ''' <summary>
        ''' The base class loads the value first, so the common handler reacts to the value that is
        ''' already loaded.
        ''' </summary>
        Protected Overrides Sub LoadPropertyValue()

            MyBase.LoadPropertyValue()

            Me.CommonHandler.OnBoundPropertyLoaded()

        End Sub

        Protected Overrides Sub OnBoundPropertyValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

            MyBase.OnBoundPropertyValueChanged(sender, e)

            ' Only UI-thread notifications reach the common handler. A notification raised on
            ' another thread is processed by the base class but is not marshalled or forwarded
            ' here.
            If Me.InvokeRequired = False Then
                Me.CommonHandler.OnBoundPropertyChanged(sender, e)
            End If

        End Sub

        ''' <summary>
        ''' The before and after notifications bracket the base write. The after notification sits
        ''' in Finally so the common handler sees a balanced pair even when the write throws.
        ''' </summary>
        Protected Overrides Sub WritePropertyValue()

            Me.CommonHandler.OnWritingBoundProperty()

            Try
                MyBase.WritePropertyValue()
            Finally
                Me.CommonHandler.OnBoundPropertyWritten()
            End Try

        End Sub

        ''' <summary>
        ''' Only visibility, enabled and read-only depend on the display mode, so the colours are
        ''' not reapplied. Nothing is applied without a ModelObject, and m_ManualChange is not raised here.
        ''' </summary>
        Protected Overridable Sub OnLayoutDisplayModeChanged(ByVal send As Object, ByVal e As EventArgs) Handles m_LayoutTemplate.DisplayModeChanged

            If Me.ModelObject Is Nothing Then Return
            Me.ApplyModelVisible(Me.ModelObject.Visible.Value)
            Me.ApplyModelEnabled(Me.ModelObject.Enabled.Value)
            Me.ApplyModelReadOnly(Me.ModelObject.ReadOnly.Value)

        End Sub

        ''' <summary>
        ''' Passes the variable's in-sync change straight through to the common handler with the
        ''' same sender and arguments.
        ''' </summary>
        Private Sub OnVariableOutgoingBindingAreInSyncChanged(ByVal sender As Object, ByVal e As BindingSourceEventArgs)

            Me.CommonHandler.OnVariableOutgoingBindingAreInSyncChanged(sender, e)

        End Sub

        ''' <summary>
        ''' When called off the UI thread, the method reposts itself through BeginInvoke with sender
        ''' and e as the two array elements, casting e back on arrival. The post is asynchronous, so
        ''' the change is applied after this call has returned.
        ''' </summary>
        Private Sub OnModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_ModelObject.PropertyChanged

            If (MyBase.InvokeRequired = True) Then
                MyBase.BeginInvoke(Sub(s As Object, e1 As Object) Me.OnModelPropertyChanged(s, DirectCast(e1, PropertyValueChangedEventArgs)), New Object() {sender, e})
            Else

                ' Notifications are skipped while the guard is raised, for example when they are
                ' caused by the apply calls in SetupLayout or by a change applied here.
                If (Me.m_ManualChange = False) Then

                    Try

                        Me.m_ManualChange = True

                        ' Select Case True compares the root event's property by reference against
                        ' each node property, and only the first match is applied. Other
                        ' properties, such as VariableName or OnChange, fall through with no
                        ' effect. For example, ForeColor with a NewValue of Color.Red sets the
                        ' control's ForeColor to red.
                        Select Case True

                            ' NewValue is converted with CBool or CType, so it must hold a value
                            ' of the type that matches the property.
                            Case e.RootEvent.Property Is Me.ModelObject.Visible
                                Me.ApplyModelVisible(CBool(e.RootEvent.NewValue))

                            Case e.RootEvent.Property Is Me.ModelObject.Enabled
                                Me.ApplyModelEnabled(CBool(e.RootEvent.NewValue))

                            Case e.RootEvent.Property Is Me.ModelObject.ReadOnly
                                Me.ApplyModelReadOnly(CBool(e.RootEvent.NewValue))

                            Case e.RootEvent.Property Is Me.ModelObject.ForeColor
                                Me.ApplyModelForeColor(CType(e.RootEvent.NewValue, Drawing.Color))

                            Case e.RootEvent.Property Is Me.ModelObject.BackColor
                                Me.ApplyModelBackColor(CType(e.RootEvent.NewValue, Drawing.Color))

                            Case e.RootEvent.Property Is Me.ModelObject.EditionForeColor
                                Me.ApplyModelEditionForeColor(CType(e.RootEvent.NewValue, Color))

                            Case e.RootEvent.Property Is Me.ModelObject.EditionBackColor
                                Me.ApplyModelEditionBackColor(CType(e.RootEvent.NewValue, Color))

                        End Select

                    Finally

                        ' The guard is cleared in Finally so that a failing apply call does not
                        ' block later notifications.
                        Me.m_ManualChange = False

                    End Try

                End If

            End If

        End Sub

        ''' <summary>
        ''' Design mode overrides the model value. A node whose Visible is False still shows in
        ''' Design mode, while in any other mode the value passes through unchanged.
        ''' </summary>
        Private Sub ApplyModelVisible(ByVal visible As Boolean)

            If (Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design) Then
                visible = True
            End If

            Me.ProgrammerVisible = visible

        End Sub

        ''' <summary>
        ''' The Boolean is mapped onto the editor's display mode: True gives ReadOnly and False
        ''' gives Standard. Design mode always yields ReadOnly.
        ''' </summary>
        Private Sub ApplyModelReadOnly(ByVal [readOnly] As Boolean)

            If (Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design) Then
                [readOnly] = True
            End If

            If ([readOnly] = True) Then
                Me.DisplayMode = PropertyEditorDisplayMode.ReadOnly
            Else
                Me.DisplayMode = PropertyEditorDisplayMode.Standard
            End If

        End Sub

        ''' <summary>
        ''' Design mode forces the control to be enabled. The value is assigned through
        ''' MyBase.Enabled.
        ''' </summary>
        Private Sub ApplyModelEnabled(ByVal enabled As Boolean)

            If (Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design) Then
                enabled = True
            End If

            MyBase.Enabled = enabled

        End Sub

        ''' <summary>
        ''' Colours are applied as given. Unlike the state flags, they have no Design-mode override.
        ''' </summary>
        Private Sub ApplyModelForeColor(ByVal color As Drawing.Color)
            Me.ForeColor = color
        End Sub

        Private Sub ApplyModelBackColor(ByVal color As Drawing.Color)
            Me.BackColor = color
        End Sub

        Private Sub ApplyModelEditionForeColor(ByVal color As Drawing.Color)
            Me.EditionForeColor = color
        End Sub

        Private Sub ApplyModelEditionBackColor(ByVal color As Drawing.Color)
            Me.EditionBackColor = color
        End Sub

        ''' <summary>
        ''' This name matches the Model* filter in GetProperties, so it appears in the grid. It
        ''' requires ModelObject to be set; reading it while ModelObject is Nothing raises a
        ''' NullReferenceException.
        ''' </summary>
        <Category("Design")> _
        <DisplayName("VariableName")> _
        Public ReadOnly Property ModelVariableName As String
            Get
                Return Me.ModelObject.VariableName.Value
            End Get
        End Property

        ''' <summary>
        ''' Each Model* property returns the node's own expression property object, so the grid
        ''' shows and works on the node's object rather than a copy held by the editor.
        ''' </summary>
        <Category("Layout")> _
        <DisplayName("Visible")> _
        Public Property ModelVisible As ExpressionFormulaProperty(Of Boolean)
            Get
                Return Me.ModelObject.Visible
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))

            End Set
        End Property

        <Category("Layout")> _
        <DisplayName("Enabled")> _
        Public Property ModelEnabled As ExpressionFormulaProperty(Of Boolean)
            Get
                Return Me.ModelObject.Enabled
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))

            End Set
        End Property

        <Category("Layout")> _
        <DisplayName("ReadOnly")> _
        Public Property ModelReadOnly As ExpressionFormulaProperty(Of Boolean)
            Get
                Return Me.ModelObject.ReadOnly
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))

            End Set
        End Property

        <Category("Appearance")> _
        <DisplayName("ForeColor")> _
        Public Property ModelForeColor As ExpressionFormulaProperty(Of Color)
            Get
                Return Me.ModelObject.ForeColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))

            End Set
        End Property

        <Category("Appearance")> _
        <DisplayName("BackColor")> _
        Public Property ModelBackColor As ExpressionFormulaProperty(Of Color)
            Get
                Return Me.ModelObject.BackColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))

            End Set
        End Property

        <Category("Appearance")> _
        <DisplayName("EditionForeColor")> _
        Public Property ModelEditionForeColor As ExpressionFormulaProperty(Of Color)
            Get
                Return Me.ModelObject.EditionForeColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))

            End Set
        End Property

        <Category("Appearance")> _
        <DisplayName("EditionBackColor")> _
        Public Property ModelEditionBackColor As ExpressionFormulaProperty(Of Color)
            Get
                Return Me.ModelObject.EditionBackColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))

            End Set
        End Property

        ''' <summary>
        ''' OnChange is shown under the Events category and is an ExpressionFunctionProperty rather
        ''' than a formula property.
        ''' </summary>
        <Category("Events")> _
        <DisplayName("OnChange")> _
        Public Property ModelOnChange As ExpressionFunctionProperty
            Get
                Return Me.ModelObject.OnChange
            End Get
            Set(value As ExpressionFunctionProperty)

            End Set
        End Property

        ''' <summary>
        ''' Every descriptor member delegates to TypeDescriptor with noCustomTypeDesc set to True.
        ''' This makes TypeDescriptor use reflection instead of calling back into this descriptor,
        ''' which would otherwise recurse endlessly.
        ''' </summary>
        Private Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Private Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        Private Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        ''' <summary>
        ''' The parameterless form goes through the filtered overload with an empty attribute array,
        ''' so both entry points return the same Model-only set.
        ''' </summary>
        Private Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
            Return Me.GetProperties(New System.Attribute() {})
        End Function

        Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties

            ' Passing True here stops TypeDescriptor from calling this method again.
            Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
            Dim modelProperties As New PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})

            For Each propertyDescriptor As PropertyDescriptor In properties

                ' Like with "Model*" keeps names that begin with Model: ModelVisible is kept and
                ' LayoutTemplate is dropped. ModelObject also matches the pattern, so it is left
                ' out only when the caller's attribute filter excludes non-browsable properties.
                If (propertyDescriptor.Name Like "Model*") Then
                    modelProperties.Add(propertyDescriptor)
                End If

            Next

            Return modelProperties

        End Function

        ''' <summary>
        ''' This editor owns every descriptor, so the grid reads each Model* property through it,
        ''' and the getters hand back the node's objects.
        ''' </summary>
        Private Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
            Return Me
        End Function

    End Class

End Namespace
