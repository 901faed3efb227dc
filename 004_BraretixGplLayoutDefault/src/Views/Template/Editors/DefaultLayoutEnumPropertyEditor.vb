' Binds an enum property editor to one node of a layout tree and to the variable named by that
' node. SetupLayout stores the template and node, finds the variable through the template's
' variable manager, and copies the node's visibility, enabled, read-only and colour settings onto
' the editor. Later node changes arrive through OnModelPropertyChanged and display-mode changes
' arrive through OnLayoutDisplayModeChanged; m_ManualChange guards both against re-entrance.
' Design mode forces the editor to be visible, enabled and read-only. Through
' ICustomTypeDescriptor, a property grid sees only the members whose names start with "Model", and
' each of those reads through to the node.
#Region " Imports "


Imports System
Imports System.ComponentModel
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Braretix.Network.Win
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Variables
Imports System.Drawing

Imports System.Windows.Forms

#End Region

#Region " DefaultLayoutPropertyEditors "

Namespace Views.Template.Editors

    ''' <summary>
    ''' An editor must be given its template and node by SetupLayout before the layout properties,
    ''' the Model* grid properties or the display-mode handler are used, because they all
    ''' dereference LayoutTemplate or ModelObject.
    ''' </summary>
    Public Class DefaultLayoutEnumPropertyEditor

        'RM17292
        Inherits EnumPropertyEditor
        Implements IDefaultLayoutVariableEditor, ICustomTypeDescriptor

#Region " Fields "

        ''' <summary>
        ''' Set to True while SetupLayout or OnModelPropertyChanged is applying node values, so that
        ''' a PropertyChanged event raised meanwhile is ignored and does not start a second apply.
        ''' </summary>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Because these fields are WithEvents, assigning them attaches the Handles methods below,
        ''' and assigning Nothing in Dispose detaches them.
        ''' </summary>
        Private WithEvents m_LayoutTemplate As DefaultLayoutTemplate
        Private WithEvents m_ModelObject As DefaultLayoutEditorNode
        ''' <summary>
        ''' The IsInSyncChanged subscription on this variable is added with AddHandler in
        ''' SetupLayout, not through a Handles clause.
        ''' </summary>
        Private WithEvents m_Variable As Variable

        ''' <summary>
        ''' Built with Me, so the shared load, write and sync logic acts on this editor instance.
        ''' </summary>
        Private m_CommonHandler As New DefaultLayoutVariableEditorCommonHandler(Me)
        Public Event EditorDisposing As IDefaultLayoutPropertyEditor.EditorDisposingEventHandler Implements IDefaultLayoutPropertyEditor.EditorDisposing

#End Region


#Region " Properties "

        ''' <summary>
        ''' Hidden from the designer and the grid, like the other plumbing properties, so only the
        ''' Model* members are shown.
        ''' </summary>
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


#Region " IDisposable "

        ''' <summary>
        ''' EditorDisposing is raised first, so listeners still see the template, node and variable
        ''' before they are cleared; the Finally makes the base disposal run even if a listener
        ''' throws.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            Try
                RaiseEvent EditorDisposing(Me, EventArgs.Empty)

                'For the moment, we do not call unbind,
                ' since it will force us to set the ObjectSource to nothing before,
                'and that raise some unwanted events
                'which impact the "SaveNow" (the PropertyEditor is blinking).

                'Reset edited Objects
                Me.m_ModelObject = Nothing

                Me.m_LayoutTemplate = Nothing
                Me.m_Variable = Nothing
            Finally
                MyBase.Dispose(disposing)

            End Try
        End Sub

#End Region


        ''' <summary>
        ''' If modelObject is Nothing, only the two fields are stored, and nothing is looked up or
        ''' applied.
        ''' </summary>
        Public Sub SetupLayout(layoutTemplate As DefaultLayoutTemplate, modelObject As DefaultLayoutEditorNode) Implements IDefaultLayoutPropertyEditor.SetupLayout

            Me.m_LayoutTemplate = layoutTemplate
            Me.m_ModelObject = modelObject

            ' When a node is given, layoutTemplate must not be Nothing, because its
            ' VariableManager and DisplayMode are read below.
            If Me.ModelObject IsNot Nothing Then
                'Setup the associated variable
                Me.m_Variable = Me.LayoutTemplate.VariableManager.GetVariable(Me.ModelObject.VariableName.Value)
                ' No handler is attached when the lookup finds no variable, so the editor then
                ' gets no sync notifications.
                If Me.m_Variable IsNot Nothing Then AddHandler DirectCast(Me.m_Variable, IBindingSource).IsInSyncChanged, AddressOf OnVariableOutgoingBindingAreInSyncChanged

                Try
                    ' The Finally clears the flag even if an apply step throws, so later model
                    ' changes are not ignored for good.
                    Me.m_ManualChange = True

                    'Apply the layout properties
                    Me.ApplyModelVisible(Me.ModelObject.Visible.Value)
                    Me.ApplyModelEnabled(Me.ModelObject.Enabled.Value)
                    Me.ApplyModelReadOnly(Me.ModelObject.ReadOnly.Value)

                    ' The colours do not depend on the display mode, so they are copied from the
                    ' node unchanged.
                    Me.ApplyModelForeColor(Me.ModelObject.ForeColor.Value)
                    Me.ApplyModelBackColor(Me.ModelObject.BackColor.Value)

                    Me.ApplyModelEditionForeColor(Me.ModelObject.EditionForeColor.Value)
                    Me.ApplyModelEditionBackColor(Me.ModelObject.EditionBackColor.Value)
                Finally
                    Me.m_ManualChange = False

                End Try
            End If
        End Sub

#Region " Overridden Methods "

        ''' <summary>
        ''' The base load runs first, so the common handler is notified only after the bound value
        ''' is in the editor.
        ''' </summary>
        Protected Overrides Sub LoadPropertyValue()
            MyBase.LoadPropertyValue()
            Me.CommonHandler.OnBoundPropertyLoaded()
        End Sub

        Protected Overrides Sub OnBoundPropertyValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            MyBase.OnBoundPropertyValueChanged(sender, e)

            ' The base handling always runs, but the common handler is told only when the change
            ' arrives on the control's own thread; a change from another thread skips it.
            If Not Me.InvokeRequired Then
                'Notify the underlying model object that the property has changed
                Me.CommonHandler.OnBoundPropertyChanged(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' OnWritingBoundProperty and OnBoundPropertyWritten always come in pairs, because the
        ''' second runs in a Finally even when the base write throws.
        ''' </summary>
        Protected Overrides Sub WritePropertyValue()
            Me.CommonHandler.OnWritingBoundProperty()

            Try
                MyBase.WritePropertyValue()

            Finally
                Me.CommonHandler.OnBoundPropertyWritten()
            End Try
        End Sub

#End Region

#Region " Model Binding "

        ''' <summary>
        ''' Only visible, enabled and read-only depend on the display mode, so the colours are not
        ''' reapplied. Nothing is applied when SetupLayout set no model object.
        ''' </summary>
        Protected Overridable Sub OnLayoutDisplayModeChanged(send As Object, e As EventArgs) Handles m_LayoutTemplate.DisplayModeChanged
            If Me.ModelObject Is Nothing Then
                Return
            End If
            'By default, we update the "visible", "enabled" and "readonly" properties,
            'since in any case an editor is always at least visible, enabled and writable,
            'except if the layout sheet specifies it within the layout's display configuration
            Me.ApplyModelVisible(Me.ModelObject.Visible.Value)
            Me.ApplyModelEnabled(Me.ModelObject.Enabled.Value)
            Me.ApplyModelReadOnly(Me.ModelObject.ReadOnly.Value)
        End Sub

        ''' <summary>
        ''' Forwards the variable's IsInSyncChanged event to the shared handler unchanged.
        ''' </summary>
        Private Sub OnVariableOutgoingBindingAreInSyncChanged(sender As Object, e As BindingSourceEventArgs)
            Me.CommonHandler.OnVariableOutgoingBindingAreInSyncChanged(sender, e)
        End Sub

        Private Sub OnModelPropertyChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs) Handles m_ModelObject.PropertyChanged
            'When a model's property has been changed, apply it if necessary
            If Me.InvokeRequired Then
                ' Queues this method to run again on the UI thread with the same sender and event,
                ' then returns at once; the lambda's two Object parameters take that argument
                ' array.
                Me.BeginInvoke(Sub(s As Object, e1 As Object) Me.OnModelPropertyChanged(s, DirectCast(e1, Braretix.Shared.Properties.PropertyValueChangedEventArgs)), sender, e)
                Return
            End If

            ' When the flag is already set, a change raised while values are being applied is
            ' dropped rather than applied again.
            If Not Me.m_ManualChange Then
                'Prevent re-entrance
                Try
                    Me.m_ManualChange = True
                    ' Each case compares property objects by reference against the root event's
                    ' property, and the first match wins. For example, a root event for the node's
                    ' ForeColor with NewValue Color.Red leads to ApplyModelForeColor(Color.Red).
                    ' Any other property, such as VariableName or OnChange, falls to Case Else.
                    Select Case True
                        Case e.RootEvent.Property Is Me.ModelObject.Visible
                            Me.ApplyModelVisible(CBool(e.RootEvent.NewValue))

                        Case e.RootEvent.Property Is Me.ModelObject.Enabled
                            Me.ApplyModelEnabled(CBool(e.RootEvent.NewValue))

                        Case e.RootEvent.Property Is Me.ModelObject.ReadOnly
                            Me.ApplyModelReadOnly(CBool(e.RootEvent.NewValue))

                        Case e.RootEvent.Property Is Me.ModelObject.ForeColor
                            Me.ApplyModelForeColor(CType(e.RootEvent.NewValue, Color))

                        Case e.RootEvent.Property Is Me.ModelObject.BackColor
                            Me.ApplyModelBackColor(CType(e.RootEvent.NewValue, Color))

                        Case e.RootEvent.Property Is Me.ModelObject.EditionForeColor
                            Me.ApplyModelEditionForeColor(CType(e.RootEvent.NewValue, Color))

                        Case e.RootEvent.Property Is Me.ModelObject.EditionBackColor
                            Me.ApplyModelEditionBackColor(CType(e.RootEvent.NewValue, Color))

                        Case Else
                            'No change to apply
                    End Select

                Finally
                    Me.m_ManualChange = False
                End Try
            End If
        End Sub

        Private Sub ApplyModelVisible(visible As Boolean)
            ' In Design mode, a node set to Visible=False still gives True here, so every editor
            ' stays shown in the designer; in any other mode, the node's False is used.
            If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then
                visible = True
            End If

            Me.ProgrammerVisible = visible
        End Sub

        Private Sub ApplyModelEnabled(enabled As Boolean)
            ' In Design mode, the node's Enabled value is overridden so the editor can always be
            ' reached there.
            If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then
                enabled = True
            End If

            Me.Enabled = enabled
        End Sub

        Private Sub ApplyModelReadOnly([readOnly] As Boolean)
            ' In Design mode, the value is always forced to True, so the bound value cannot be
            ' edited while designing, whatever the node says.
            If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then
                [readOnly] = True
            End If

            If [readOnly] Then
                Me.DisplayMode = PropertyEditorDisplayMode.Readonly
            Else
                Me.DisplayMode = PropertyEditorDisplayMode.Standard
            End If
        End Sub

        ''' <summary>
        ''' The four colour appliers copy values straight onto the editor, with no check on the
        ''' display mode.
        ''' </summary>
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
        ''' Only members whose names start with "Model" pass the filter in GetProperties, so a new
        ''' grid entry must follow that naming.
        ''' </summary>
        <Category("Design"), DisplayName("VariableName")>
        Public ReadOnly Property ModelVariableName As String
            Get
                Return Me.ModelObject.VariableName.Value
            End Get
        End Property


        ''' <summary>
        ''' The getter returns the node's own property object, so the grid edits that object
        ''' directly; the empty setter means assigning a whole new value has no effect.
        ''' </summary>
        <Category("Layout"), DisplayName("Visible")>
        Public Property ModelVisible As ExpressionFormulaProperty(Of Boolean)
            Get
                Return Me.ModelObject.Visible
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))

            End Set
        End Property

        <Category("Layout"), DisplayName("Enabled")>
        Public Property ModelEnabled As ExpressionFormulaProperty(Of Boolean)
            Get
                Return Me.ModelObject.Enabled
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))

            End Set
        End Property

        <Category("Layout"), DisplayName("ReadOnly")>
        Public Property ModelReadOnly As ExpressionFormulaProperty(Of Boolean)
            Get
                Return Me.ModelObject.ReadOnly
            End Get
            Set(value As ExpressionFormulaProperty(Of Boolean))

            End Set
        End Property

        <Category("Appearance"), DisplayName("ForeColor")>
        Public Property ModelForeColor As ExpressionFormulaProperty(Of Color)
            Get
                Return Me.ModelObject.ForeColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))

            End Set
        End Property

        <Category("Appearance"), DisplayName("BackColor")>
        Public Property ModelBackColor As ExpressionFormulaProperty(Of Color)
            Get
                Return Me.ModelObject.BackColor
            End Get
            Set(value As ExpressionFormulaProperty(Of Color))

            End Set
        End Property

        ''' <summary>
        ''' OnChange is exposed in the grid, but no change to it is applied to the editor;
        ''' OnModelPropertyChanged sends it to Case Else.
        ''' </summary>
        <Category("Events"), DisplayName("OnChange")>
        Public Property ModelOnChange As ExpressionFunctionProperty
            Get
                Return Me.ModelObject.OnChange
            End Get
            Set(value As ExpressionFunctionProperty)

            End Set
        End Property


#End Region

#Region " ICustomTypeDescriptor "

        ''' <summary>
        ''' Each of these methods passes True as the last argument so that TypeDescriptor uses the
        ''' default reflection-based description and does not call back into this
        ''' ICustomTypeDescriptor implementation, which would recurse.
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

        Private Function GetEvents(attributes As Attribute()) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        ''' <summary>
        ''' Calls the filtered overload with an empty attribute array, so both overloads apply the
        ''' same Model* filter.
        ''' </summary>
        Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Return Me.GetProperties(New Attribute() {})
        End Function

        ''' <summary>
        ''' All descriptors are gathered with the default description and then reduced by name. For
        ''' example, ModelVisible and ModelOnChange are kept, while LayoutTemplate, Variable and the
        ''' inherited control properties are dropped.
        ''' </summary>
        Public Function GetProperties(attributes As Attribute()) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Dim allProperties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
            Dim modelProperties As New PropertyDescriptorCollection(New PropertyDescriptor() {})

            'Only expose the layout model's properties
            For Each descriptor As PropertyDescriptor In allProperties
                ' The public ModelObject property also matches this pattern. It is kept out of the
                ' grid by its Browsable(False) attribute, when the caller filters on that attribute.
                If descriptor.Name Like "Model*" Then
                    modelProperties.Add(descriptor)
                End If
            Next

            Return modelProperties
        End Function

        ''' <summary>
        ''' Every descriptor returned by GetProperties belongs to this instance, so the owner is
        ''' always Me.
        ''' </summary>
        Private Function GetPropertyOwner(pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            Return Me
        End Function

#End Region

    End Class

End Namespace

#End Region
