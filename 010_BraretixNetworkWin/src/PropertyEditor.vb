Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls
Imports Braretix.Shared.Tools
Imports Braretix.Win
Imports Braretix.Shared.Collections

Public MustInherit Class PropertyEditor
    Inherits ScalableUserControl
    Implements IObjectBindableControl

    ''' <summary>
    ''' Pixels per indentation level. This is also the extra width added to an auto-sized label.
    ''' </summary>
    Public Const IndentationSize As Integer = 20

    Private Const ControlContainerSpacing As Integer = 20

    ''' <summary>
    ''' Pixel gap between the active control and each extra control.
    ''' </summary>
    Protected Const ControlSpacing As Integer = 10

#Region "Attributes"

    Private WithEvents m_BoundProperty As ObjectProperty

    ''' <summary>
    ''' Used when binding the editor to one of the objectmember.customproperty of the m_BoundProperty's parent.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_PropertyName As String

    Private m_LeftIndentLevel As Integer

    ''' <summary>
    ''' The offset, together with the unit context in which it was given.
    ''' </summary>
    Private m_EditingControlsLeftOffset As Tuple(Of Integer, Braretix.Win.Controls.DesignRuntimeContext)

    Private m_AutoResizePropertyNameInContainer As Boolean

    ''' <summary>
    ''' Gets or sets the value that determines whether the width of the label for the current property editor size itself
    ''' to display it completely.
    ''' </summary>
    Private m_AutoSizePropertyName As Boolean

    ''' <summary>
    ''' Gets or sets the value that determines whether the bound property is received either from a parent IObjectBindable
    ''' container control (true) or from the "ObjectToBound" property setting (false).
    ''' </summary>
    Private m_InheritObject As Boolean

    ''' <summary>
    ''' Gets or sets the value of the object to bound or used as the source for the nested property query.
    ''' </summary>
    Private m_ObjectToBind As Object

    ''' <summary>
    ''' Gets or sets the object query to perform from a container to obtain the entity to load.
    ''' </summary>
    ''' <example>
    ''' <para>If the property editor defined in usercontrol1.control1.editor1, then the parent is control1 and the 
    ''' ObjectToBind can be usercontrol1.SelectedObject.</para> 
    ''' </example>
    Private m_ObjectQuery As String

    Private m_ErrorProvider As ErrorProvider

    ''' <summary>
    ''' Gets or sets the display style of the property editor.
    ''' </summary>
    Private m_DisplayMode As PropertyEditorDisplayMode

    Private m_CustomError As String

    ''' <summary>
    ''' Gets or sets the value that determines whether the current property is visible to the
    ''' programmer and the control is enabled.
    ''' </summary>
    Private m_ProgrammerVisible As Boolean

    ''' <summary>
    ''' Gets or sets the value that determines whether the property name is displayed.
    ''' </summary>
    Private m_PropertyNameVisible As Boolean

    Private m_ControlContainerAutoAlign As Control

    ''' <summary>
    ''' Gets or sets if the property editor should ignore the OperationState attribute of the property.
    ''' </summary>
    Private m_IgnoreOperationalState As Boolean

    ''' <summary>
    ''' Gets if the Operational attribute has been used by the editor to define
    ''' the visible/read only state.
    ''' </summary>
    Private m_OperationalAttributeUsed As Boolean

    ''' <summary>
    ''' Gets the list of controls which will be added in the control result container and
    ''' will be prepended by extra controls to repair a standard property.
    ''' </summary>
    Private m_ExtraControls As PowerList(Of Control)

    ''' <summary>
    ''' The container control.
    ''' </summary>
    Private WithEvents m_ParentControl As Control

    ''' <summary>
    ''' The first visible control found when setting the focus.
    ''' </summary>
    Private m_VisibleControl As Control

#End Region

    ''' <summary>
    ''' Error icons attach to this control, and extra controls are placed after it. It is checked
    ''' for Nothing before measuring the extra-control offset.
    ''' </summary>
    Public MustOverride Function GetActiveControl() As Control


#Region "Properties"

    ''' <summary>
    ''' The label showing the property's name.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property PropertyNameLabel As Label
        Get
            Return lblPropertyName
        End Get
    End Property

    ''' <summary>
    ''' True when the bound property takes its value from a binding.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property HasIncomingBinding As Boolean
        Get
            Return BoundProperty IsNot Nothing AndAlso BoundProperty.HasIncomingBinding
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the bindable property from an object.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property BoundProperty As ObjectProperty
        Get
            Return m_BoundProperty
        End Get
        Set(value As ObjectProperty)
            ' The label and alignment are updated before the field changes, and the value is
            ' loaded only after it. Assigning the WithEvents field moves the ValueChanged handler
            ' from the old property to the new one.
            BindToProperty(value)
            m_BoundProperty = value
            If value IsNot Nothing Then
                LoadPropertyValue(True)
            End If
        End Set
    End Property

    Public Property AutoResizePropertyNameInContainer As Boolean
        Get
            Return m_AutoResizePropertyNameInContainer
        End Get
        Set(value As Boolean)
            m_AutoResizePropertyNameInContainer = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value that determines whether the width of the label for the current property editor size itself
    ''' to display it completely.
    ''' </summary>
    <Category("Braretix"), Description("Indicates whether the editor label can be resized automatically."), DefaultValue(True)> _
    Public Property AutoSizePropertyName As Boolean
        Get
            Return m_AutoSizePropertyName
        End Get
        Set(value As Boolean)
            m_AutoSizePropertyName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value that determines whether the property name is displayed.
    ''' </summary>
    <Category("Braretix"), Description("Indicates whether the property name is displayed in front of the editing controls."), DefaultValue(True)> _
    Public Property PropertyNameVisible As Boolean
        Get
            Return m_PropertyNameVisible
        End Get
        Set(value As Boolean)
            m_PropertyNameVisible = value
            Me.lblPropertyName.Visible = m_PropertyNameVisible
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the property name displayed by the editor.
    ''' </summary>
    ''' <remarks>
    ''' Used when the DisplayMode is Standard, OneLineProperty or OneLinePropertyAlternative.
    ''' </remarks>
    <Description("Defines the property name that will be displayed."), Category("Braretix"), DefaultValue("")> _
    Public Property PropertyName As String
        Get
            Return m_PropertyName
        End Get
        Set(value As String)
            m_PropertyName = value
            lblPropertyName.Text = value
            AdjustControls()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value that determines how the editor is displayed.
    ''' </summary>
    <Description("Defines how the editor will be displayed."), Category("Braretix"), DefaultValue(GetType(PropertyEditorDisplayMode), "Standard")> _
    Public Property DisplayMode As PropertyEditorDisplayMode
        Get
            ' A read-only property shown in Standard mode uses the derived editor's read-only
            ' mode. The setter still stores the raw mode, so the Standard choice returns once the
            ' property becomes writable.
            If Me.BoundProperty Is Nothing Then
                Return m_DisplayMode
            ElseIf m_DisplayMode = PropertyEditorDisplayMode.Standard AndAlso Me.BoundProperty.IsReadOnly Then
                Return Me.GetDefaultReadOnlyDisplayMode()
            Else
                Return m_DisplayMode
            End If
        End Get
        Set(value As PropertyEditorDisplayMode)
            ' Setting the same mode again does not rebuild the controls or reload the value.
            If m_DisplayMode <> value Then
                m_DisplayMode = value
                Me.ChangeDisplayMode()
                Me.LoadPropertyValue()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of indentation levels.
    ''' </summary>
    <Category("Braretix"), Description("Defines the number by which a constant is multiplied to get a number of pixel to indent all the controls, including the property name."), DefaultValue(0)> _
    Public Property LeftIndentLevel As Integer
        Get
            Return m_LeftIndentLevel
        End Get
        Set(value As Integer)
            m_LeftIndentLevel = value
            ' Example: level 2 gives 40 pixels of left padding. The docked label and container
            ' both move right by that amount.
            Me.Padding = New Padding(Me.m_LeftIndentLevel * PropertyEditor.IndentationSize, 0, 0, 0)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property EditingControlsLeftOffset As Tuple(Of Integer, DesignRuntimeContext)
        Get
            Return m_EditingControlsLeftOffset
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value that determines the left coordinate for the column which contains the first control after the property name.
    ''' </summary>
    <DefaultValue(-1), Description("Defines the number of pixel to offset the editing controls, excluding the left indentation level or -1 to auto position the controls just beside the right edge of the property name."), Category("Braretix")> _
    Public Property DesignEditingControlsLeftOffset As Integer
        Get
            ' The tuple records whether the offset was given in design units or runtime pixels.
            ' The design getter turns a runtime value back with the reverse scaling factor. -1 is
            ' the auto-position marker and is never scaled.
            If m_EditingControlsLeftOffset.Item2 = DesignRuntimeContext.Design OrElse m_EditingControlsLeftOffset.Item1 = -1 Then
                Return Me.EditingControlsLeftOffset.Item1
            End If

            Dim scaler As ScalingHelper = New ScalingHelper(ScalingHelper.ScalingReverseFactor)
            Return scaler.ScaleX(m_EditingControlsLeftOffset.Item1)
        End Get
        Set(value As Integer)
            m_EditingControlsLeftOffset = New Tuple(Of Integer, DesignRuntimeContext)(value, DesignRuntimeContext.Design)
            Me.AdjustControls()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value that determines the left coordinate for the column which contains the first control after the property name.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RuntimeEditingControlsLeftOffset As Integer
        Get
            ' A design-time offset is scaled to runtime pixels on every read, so the stored value
            ' stays in design units until a runtime value replaces it.
            If m_EditingControlsLeftOffset.Item2 = DesignRuntimeContext.Runtime OrElse m_EditingControlsLeftOffset.Item1 = -1 Then
                Return m_EditingControlsLeftOffset.Item1
            End If

            Return Me.ScalingHelper.ScaleX(m_EditingControlsLeftOffset.Item1)
        End Get
        Set(value As Integer)
            m_EditingControlsLeftOffset = New Tuple(Of Integer, DesignRuntimeContext)(value, DesignRuntimeContext.Runtime)
            Me.AdjustControls()
        End Set
    End Property

    Protected ReadOnly Property ControlContainer As Panel
        Get
            Return Me.pnlControls
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the value that determines whether the bound property is received either from a parent IObjectBindable
    ''' container control (true) or from the "ObjectToBound" property setting (false).
    ''' </summary>
    <Category("Braretix"), Description("Indicates whether the property will inherit the bindable object from its parent."), DefaultValue(True)> _
    Public Property InheritObject As Boolean Implements IObjectBindableControl.InheritObject
        Get
            Return m_InheritObject
        End Get
        Set(value As Boolean)
            m_InheritObject = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the source object for the ObjectQueryPath
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ObjectToBind As Object Implements IObjectBindableControl.ObjectToBind
        Get
            Return m_ObjectToBind
        End Get
        Set(value As Object)
            m_ObjectToBind = value
            ' Every assignment queries and binds again, even when the same object is assigned.
            LoadObjectFromQuery()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value that determines whether the bound property value is
    ''' in error.
    ''' </summary>
    <Browsable(False)> _
    Public Overridable ReadOnly Property IsInError As Boolean Implements IObjectBindableControl.IsInError
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the object query to perform from a container to obtain the entity to load. For example, "ObjectToBound.PropertyName"
    ''' </summary>
    <Category("Braretix"), Description("Defines the object query to perform from a parent object to obtain the entity object to load."), DefaultValue("")> _
    Public Property ObjectQuery As String Implements IObjectBindableControl.ObjectQuery
        Get
            Return m_ObjectQuery
        End Get
        Set(value As String)
            m_ObjectQuery = value
            ' The query text serves as the label only while neither a property name nor an object
            ' is set.
            If String.IsNullOrEmpty(Me.PropertyName) AndAlso Me.ObjectToBind Is Nothing Then
                lblPropertyName.Text = m_ObjectQuery
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the error controller which can be used by the editor.
    ''' </summary>
    ''' <remarks>This can be the error provider at the form level or the control 
    ''' container error provider.</remarks>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ErrorProvider As ErrorProvider Implements IObjectBindableControl.ErrorProvider
        Get
            ' The provider is resolved once from the nearest IObjectBindableControl ancestor and
            ' then cached. Moving the editor under another parent later does not resolve it again.
            ' If no ancestor supplies one, the editor creates its own provider.
            If m_ErrorProvider Is Nothing Then
                Dim parent As Control = Me.Parent
                While parent IsNot Nothing
                    If TypeOf parent Is IObjectBindableControl Then
                        m_ErrorProvider = CType(parent, IObjectBindableControl).ErrorProvider
                        Exit While
                    End If
                    parent = parent.Parent
                End While

                If m_ErrorProvider Is Nothing Then
                    m_ErrorProvider = New ErrorProvider()
                End If
            End If

            Return m_ErrorProvider
        End Get
        Set(value As ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the Left coordinate of the ControlContainer.
    ''' </summary>
    ''' <remarks>
    ''' Used to adjust the property editor with other property editor.
    ''' </remarks>
    <Browsable(False)> _
    Public ReadOnly Property EditorControlsLeft As Integer
        Get
            Return Me.ControlContainer.Left
        End Get
    End Property

    ''' <summary>
    ''' Gets the absolute Left coordinate of the folder editor control container.
    ''' </summary>
    ''' <remarks>
    ''' Used in FolderEditor.EqualizeEditorsControlsContainerLeft to position the folder editor control container with respect to the other folder editor control container.
    ''' </remarks>
    <Browsable(False)> _
    Public ReadOnly Property EditorControlsLeftScreen As Integer
        Get
            Return Me.ControlContainer.PointToScreen(New Point(0, 0)).X
        End Get
    End Property

    ''' <summary>
    ''' Gets whether a property is bound to the editor.
    ''' </summary>
    Public ReadOnly Property IsBound As Boolean
        Get
            Return Me.m_BoundProperty IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the error to be displayed next to the property.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CustomError As String
        Get
            Return m_CustomError
        End Get
        Set(value As String)
            Me.m_CustomError = value
            If String.IsNullOrEmpty(Me.m_CustomError) Then
                ' An empty text clears the error icon on the active control. The stored text is
                ' kept as given.
                Me.ErrorProvider.SetError(Me.GetActiveControl(), String.Empty)
            Else
                Me.ErrorProvider.SetError(Me.GetActiveControl(), Me.m_CustomError)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value that determines whether the current property is visible to the
    ''' programmer and the control is enabled.
    ''' </summary>
    <Category("Braretix"), Description("Set the visibility of the control and turn on or off the error management on the control."), DefaultValue(True)> _
    Public Property ProgrammerVisible As Boolean Implements IObjectBindableControl.ProgrammerVisible
        Get
            Return m_ProgrammerVisible
        End Get
        Set(value As Boolean)
            Me.m_ProgrammerVisible = value
            ' Hiding through this property also hides the control. SetProgrammerVisible can change
            ' the flag alone.
            Me.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets container used for controls auto alignment.
    ''' </summary>
    <Category("Braretix"), Description("The control which contains the editors which the current control will align with. If not set, align with the controls in the same container."), DefaultValue(CObj(Nothing))> _
    Public Property ControlContainerAutoAlign As Control
        Get
            Return Me.m_ControlContainerAutoAlign
        End Get
        Set(value As Control)
            Me.m_ControlContainerAutoAlign = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the property editor should ignore the OperationState attribute of the property.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property IgnoreOperationalState As Boolean
        Get
            Return m_IgnoreOperationalState
        End Get
        Set(value As Boolean)
            m_IgnoreOperationalState = value
        End Set
    End Property

    ''' <summary>
    ''' Where the indicator of the bound property's binding source stands.
    ''' </summary>
    <Category("Braretix"), DefaultValue(GetType(PropertyEditorBindingSourceIndicatorPosition), "DoNotDisplay")> _
    Public Property BindingSourceIndicatorPosition As PropertyEditorBindingSourceIndicatorPosition

    ''' <summary>
    ''' Gets or sets the <see cref="IServiceProvider"/> supplied by the container of the editor.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ServiceProvider As IServiceProvider

    ''' <summary>
    ''' Gets the list of controls which will be added in the control result container an prepended by extra controls to repair a standard property.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ExtraControls As PowerList(Of Control)
        Get
            Return Me.m_ExtraControls
        End Get
    End Property

    ''' <summary>
    ''' Gets the horizontal offset to apply on the left coordinate of the first extra control.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable ReadOnly Property ExtraControlsLeftOffset As Integer
        Get
            ' The first extra control starts ControlSpacing after the active control's right edge.
            ' Example: Right 150 gives 160. It starts at 0 when there is no visible active
            ' control.
            Dim control As Control = Me.GetActiveControl()
            If control IsNot Nothing AndAlso control.Visible Then
                Return control.Right + PropertyEditor.ControlSpacing
            Else
                Return 0
            End If
        End Get
    End Property

#End Region

#Region "FactoryMethods"

    ''' <summary>
    ''' Create a new instance of PropertyEditor and initializes it.
    ''' </summary>
    Public Sub New()
        m_PropertyName = String.Empty
        ' -1 means the editing controls start right after the label. These defaults match the
        ' DefaultValue attributes, so the designer does not serialize them while they are
        ' unchanged.
        m_EditingControlsLeftOffset = New Tuple(Of Integer, DesignRuntimeContext)(-1, DesignRuntimeContext.Design)
        Me.m_AutoResizePropertyNameInContainer = True
        Me.m_AutoSizePropertyName = True
        Me.m_InheritObject = True
        Me.m_ObjectQuery = String.Empty
        Me.m_DisplayMode = PropertyEditorDisplayMode.Standard
        Me.m_PropertyNameVisible = True
        Me.m_ProgrammerVisible = True
        Me.m_ParentControl = Nothing
        Me.m_VisibleControl = Nothing

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_ExtraControls = New PowerList(Of Control)()
        ' These handlers are removed in Dispose, so the list does not keep the editor reachable.
        AddHandler Me.m_ExtraControls.Inserted, AddressOf Me.OnExtraControlAdded
        AddHandler Me.m_ExtraControls.Removed, AddressOf Me.OnExtraControlRemoved
    End Sub

#End Region

    ''' <summary>
    ''' Dispose all controls which are used in ControlContainer
    ''' </summary>
    Protected Sub DisposeContainerControls()
        DisposeContainerControls(Me.ControlContainer)
    End Sub

    ''' <summary>
    ''' Dispose all controls which are used in ControlContainer
    ''' </summary>
    Protected Overridable Sub DisposeContainerControls(ByVal controlContainer As Control)
        Dim controls As List(Of Control) = New List(Of Control)
        ' Extra controls are owned by ExtraControls, so they are not disposed here. Their errors
        ' are kept, and only the other controls are collected. Errors are cleared first because
        ' the provider keeps an entry per control. Mono's provider adds its error icon beside the
        ' control, in this container, so the loop runs over a copy of the controls.
        For Each control As Control In controlContainer.Controls.Cast(Of Control).ToList()
            If Not ExtraControls.Contains(control) Then
                ErrorProvider.SetError(control, String.Empty)
                controls.Add(control)
            End If
        Next

        ' Clear also detaches the extra controls. They return only through
        ' AddExtraControlsToLayout or a new insertion. The collected list lets controls be
        ' disposed without changing the collection being enumerated.
        controlContainer.Controls.Clear()

        ' In design mode the removed controls are only detached, not disposed.
        If Not DesignMode Then
            For Each ctrl As Control In controls
                ctrl.Dispose()
            Next
        End If

    End Sub

#Region "Methods"
    Protected Overridable Sub BindToProperty(prop As ObjectProperty)
        ' An explicit PropertyName is shown as given. A DisplayName gets a trailing colon.
        If Not String.IsNullOrEmpty(m_PropertyName) Then
            Me.lblPropertyName.Text = m_PropertyName
        ElseIf prop IsNot Nothing AndAlso Not String.IsNullOrEmpty(prop.DisplayName) Then
            Me.lblPropertyName.Text = prop.DisplayName & ":"
        Else
            Me.lblPropertyName.Text = ""
        End If
        AdjustControls()
    End Sub

    Private Sub LoadObjectFromQuery()
        Dim value As Object = Nothing
        If Me.m_ObjectToBind IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.m_ObjectQuery) Then
            Try
                value = ObjectTools.GetObjectFromQuery(Me.m_ObjectToBind, Me.m_ObjectQuery)
            Catch ex As Exception
                ' If the query path cannot be evaluated, the whole query string is tried as a key
                ' of the object's Properties collection. If that finds nothing, the original
                ' exception is rethrown unchanged.
                If TypeOf Me.m_ObjectToBind Is IObjectPropertyContainer AndAlso CType(Me.m_ObjectToBind, IObjectPropertyContainer).Properties.Contains(Me.m_ObjectQuery) Then
                    value = CType(Me.m_ObjectToBind, IObjectPropertyContainer).Properties.Item(Me.m_ObjectQuery)
                End If
                If value Is Nothing Then
                    Throw
                End If
            End Try
        ElseIf Me.m_ObjectToBind IsNot Nothing OrElse Not Me.m_InheritObject Then
            value = Me.m_ObjectToBind
        Else
            value = Nothing
        End If
        LoadObject(value)
    End Sub

    Private Sub LoadObject(obj As Object)
        ' Only ObjectProperty can be bound. Nothing is ignored and any other type raises
        ' ArgumentException.
        If TypeOf obj Is ObjectProperty Then
            Me.BoundProperty = CType(obj, ObjectProperty)
        ElseIf obj IsNot Nothing Then
            Throw New ArgumentException("The type """ & obj.GetType.ToString & """ is not supported.", "obj")
        End If
    End Sub

    Private Sub AdjustControls()
        ' With a fixed offset, the label stays visible even with empty text so the editing column
        ' keeps its place.
        If Not PropertyNameVisible Then
            lblPropertyName.Visible = False
        ElseIf RuntimeEditingControlsLeftOffset <> -1 Then
            lblPropertyName.Visible = True
        Else
            lblPropertyName.Visible = Not String.IsNullOrEmpty(lblPropertyName.Text)
        End If
        ' Auto width is the text's preferred width plus one indentation step. Example: preferred
        ' 80 gives a width of 100. A fixed offset becomes the label width directly, measured after
        ' the indentation padding.
        If RuntimeEditingControlsLeftOffset = -1 Then
            lblPropertyName.Width = lblPropertyName.PreferredWidth + PropertyEditor.IndentationSize
        Else
            lblPropertyName.Width = RuntimeEditingControlsLeftOffset
        End If

        ' Without a parent there are no neighbouring editors to align with.
        If Me.Parent Is Nothing Then
            Return
        End If
        ' Label widths only ever grow. Each pair ends at the larger width, and only an editor with
        ' AutoSizePropertyName is widened. Example: this label 100 and a sibling's 120 make this
        ' one 120.
        If AutoResizePropertyNameInContainer Then
            For Each editor As PropertyEditor In Me.GetEditorsToAdjust
                If editor.AutoSizePropertyName AndAlso Me.lblPropertyName.Width > editor.lblPropertyName.Width Then
                    editor.lblPropertyName.Width = Me.lblPropertyName.Width
                ElseIf AutoSizePropertyName AndAlso editor.lblPropertyName.Width > Me.lblPropertyName.Width Then
                    Me.lblPropertyName.Width = editor.lblPropertyName.Width
                End If
            Next
        End If
    End Sub

    Private Function GetEditorsToAdjust() As List(Of PropertyEditor)
        Dim rootContainer As Control = Me.Parent
        If Me.ControlContainerAutoAlign IsNot Nothing Then
            rootContainer = Me.ControlContainerAutoAlign
        End If

        Dim ret As List(Of PropertyEditor) = New List(Of PropertyEditor)
        FillEditorsToAdjust(ret, rootContainer, rootContainer)
        Return ret
    End Function

    ''' <summary>
    ''' Recursion goes only through controls that are not editors, so the inner controls of an
    ''' editor are never searched. Unbound editors are skipped. Editors below the root join only
    ''' when their ControlContainerAutoAlign names that same root.
    ''' </summary>
    Private Sub FillEditorsToAdjust(editors As List(Of PropertyEditor), currentContainer As Control, rootContainer As Control)
        For Each control As Control In currentContainer.Controls
            Dim propertyEditor As PropertyEditor = TryCast(control, PropertyEditor)
            If propertyEditor Is Nothing Then
                FillEditorsToAdjust(editors, control, rootContainer)
            ElseIf propertyEditor IsNot Me Then
                If Not propertyEditor.IsBound Then
                    Continue For
                End If
                If rootContainer Is currentContainer Then
                    editors.Add(CType(control, PropertyEditor))
                ElseIf CType(control, PropertyEditor).ControlContainerAutoAlign Is rootContainer Then
                    editors.Add(CType(control, PropertyEditor))
                End If
            End If
        Next
    End Sub

    Protected Overridable Sub LoadPropertyValue(considerOperationalAttribute As Boolean)
        If Not considerOperationalAttribute Then
            Me.LoadPropertyValue()
        ElseIf Me.BoundProperty.HasAttribute(GetType(Braretix.Shared.Properties.OperationalAttribute), True) Then
            m_OperationalAttributeUsed = True
            Dim attr As Braretix.Shared.Properties.OperationalAttribute = CType(BoundProperty.GetAttribute(GetType(Braretix.Shared.Properties.OperationalAttribute), True), OperationalAttribute)
            If Not IgnoreOperationalState AndAlso attr.OperationState = Braretix.Shared.Properties.PropertyOperationState.ReadOnly Then
                Me.ProgrammerVisible = True
                Me.Enabled = False
            ElseIf Not IgnoreOperationalState AndAlso attr.OperationState = Braretix.Shared.Properties.PropertyOperationState.ReadWrite Then
                Me.ProgrammerVisible = True
                Me.Enabled = True
            ElseIf attr.OperationState = Braretix.Shared.Properties.PropertyOperationState.Hidden Then
                Me.ProgrammerVisible = False
            Else
                Me.ProgrammerVisible = True
                Me.Enabled = True
            End If

            ' The value is loaded only when the editor stays visible. Hidden properties keep
            ' whatever the controls last showed.
            If Me.ProgrammerVisible Then
                LoadPropertyValue()
            End If
        Else
            ' Once any property carried the Operational attribute, a later property without it
            ' gets visibility and enabled state restored. Otherwise the previous property's state
            ' would stay on the editor.
            If m_OperationalAttributeUsed Then
                Me.ProgrammerVisible = True
                Me.Enabled = True
            End If
            Me.LoadPropertyValue()
        End If
    End Sub

    Protected Overridable Sub LoadPropertyValue()
    End Sub

    Public Overridable Sub RefreshValue() Implements IObjectBindableControl.RefreshValue
        ' When the object path contains object in the middle
        ' of the path that is modified, then the object needs to be requeried.
        LoadObjectFromQuery()
    End Sub

    Protected Overridable Sub ChangeDisplayMode()
    End Sub

    ''' <summary>
    ''' Save the property value.
    ''' </summary>
    Public Sub Save() Implements IObjectBindableControl.Save
        ' The editor's value is written into the property before the property saves, so Save
        ' persists what is currently shown. Without a bound property, Save and Cancel do nothing.
        If Me.m_BoundProperty IsNot Nothing Then
            Me.WritePropertyValue()
            Me.m_BoundProperty.Save()
        End If
    End Sub

    Protected Overridable Sub WritePropertyValue()

    End Sub

    ''' <summary>
    ''' Cancel the property value.
    ''' </summary>
    Public Sub Cancel() Implements IObjectBindableControl.Cancel
        If Me.m_BoundProperty IsNot Nothing Then
            Me.m_BoundProperty.Cancel()
        End If
    End Sub

    ''' <summary>
    ''' This handler may be raised on a thread other than the UI thread. The call is then queued
    ''' back to the UI thread through BeginInvoke. The disposal check runs again there, because the
    ''' editor can be disposed before the queued call runs.
    ''' </summary>
    Protected Overridable Sub OnBoundPropertyValueChanged(sender As Object, e As PropertyValueChangedEventArgs) Handles m_BoundProperty.ValueChanged
        If Me.BoundProperty Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing Then
            Return
        End If
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() OnBoundPropertyValueChanged(sender, e))
        Else
            ' The label is rebuilt only when no explicit PropertyName was set and the display text
            ' has changed. The comparison text is built as in BindToProperty, with a colon
            ' appended to a non-empty DisplayName.
            If String.IsNullOrEmpty(Me.m_PropertyName) AndAlso Not String.Equals(Me.lblPropertyName.Text, If(String.IsNullOrEmpty(e.Property.DisplayName), String.Empty, e.Property.DisplayName & ":")) Then
                Me.BindToProperty(e.Property)
            End If
            Me.LoadPropertyValue(True)
        End If
    End Sub

    ''' <summary>
    ''' Writes the value of the editor to the bound property.
    ''' </summary>
    Public Sub PerformValidation()
        ' This only writes the editor's value to the property. Nothing is saved.
        Me.WritePropertyValue()
    End Sub

    ''' <summary>
    ''' Handle the click of the property name label.
    ''' </summary>
    Private Sub lblPropertyName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropertyName.Click
        OnPropertyNameClicked(e)
    End Sub

    Protected Overridable Sub OnPropertyNameClicked(ByVal e As System.EventArgs)
        ' Controls(0) is the topmost control in the container's z-order.
        If Me.ControlContainer.Controls.Count > 0 Then
            Me.ControlContainer.Controls(0).Focus()
        End If
    End Sub

    ''' <summary>
    ''' Handle the double click of the property name label.
    ''' </summary>
    Private Sub lblPropertyName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropertyName.DoubleClick
        OnPropertyNameDoubleClicked(e)
    End Sub

    ''' <summary>
    ''' Handle the double click of the property name label.
    ''' </summary>
    Protected Overridable Sub OnPropertyNameDoubleClicked(e As EventArgs)

    End Sub

    ''' <summary>
    ''' Handle the mouse down of the property name label.
    ''' </summary>
    Private Sub lblPropertyName_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropertyName.MouseDown
        OnPropertyNameMouseDown(e)
    End Sub

    ''' <summary>
    ''' Handle the mouse down of the property name label.
    ''' </summary>
    Protected Overridable Sub OnPropertyNameMouseDown(e As EventArgs)

    End Sub

    ''' <summary>
    ''' Handle the mouse up of the property name label.
    ''' </summary>
    Private Sub lblPropertyName_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPropertyName.MouseUp
        OnPropertyNameMouseUp(e)
    End Sub

    ''' <summary>
    ''' Handle the mouse up of the property name label.
    ''' </summary>
    Protected Overridable Sub OnPropertyNameMouseUp(e As EventArgs)

    End Sub

    ''' <summary>
    ''' Set the programmer visibility and visible properties of the control.
    ''' </summary>
    Public Sub SetProgrammerVisible(visible As Boolean, modifyControlVisibility As Boolean) Implements IObjectBindableControl.SetProgrammerVisible
        m_ProgrammerVisible = visible
        ' With modifyControlVisibility False, only the flag changes and the control keeps its
        ' current visibility.
        If modifyControlVisibility Then
            Me.Visible = visible
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        ' Trigger the validation of the object to reevaluate the controls which are disabled.
        Dim inError As Boolean = Me.IsInError
    End Sub

    Protected Overrides Sub OnParentChanged(e As System.EventArgs)
        MyBase.OnParentChanged(e)
        ' A new parent brings new neighbours, so label widths are aligned again.
        Me.AdjustControls()
    End Sub

#Region "Error messages"

    Private m_ErrorControls As New List(Of Control)

    ''' <summary>
    ''' Gets the error shown on the editor: the custom error when one is set, else the error
    ''' shown on one of its controls.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property EffectiveError As String
        Get
            If Not String.IsNullOrEmpty(m_CustomError) Then
                Return m_CustomError
            End If
            For Each control As Control In m_ErrorControls
                Dim message As String = Me.ErrorProvider.GetError(control)
                If Not String.IsNullOrEmpty(message) Then
                    Return message
                End If
            Next
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Shows an error next to one of the editor's controls.
    ''' </summary>
    Protected Sub SetErrorMessage(ByVal control As Control, ByVal message As String)
        If Not m_ErrorControls.Contains(control) Then
            m_ErrorControls.Add(control)
        End If
        Me.ErrorProvider.SetError(control, message)
    End Sub

    ''' <summary>
    ''' Removes the error shown next to one of the editor's controls.
    ''' </summary>
    Protected Sub ClearErrorMessage(ByVal control As Control)
        Me.ErrorProvider.SetError(control, String.Empty)
    End Sub

    ''' <summary>
    ''' Gets whether an error is shown on the editor.
    ''' </summary>
    Protected Function GetErrorState() As Boolean
        Return Not String.IsNullOrEmpty(Me.EffectiveError)
    End Function

#End Region

    Protected Overridable Function GetDefaultReadOnlyDisplayMode() As PropertyEditorDisplayMode
        Return PropertyEditorDisplayMode.Readonly
    End Function

    Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size
        Dim controlContainerSize As Size = Me.ControlContainer.PreferredSize
        ' Width is the container's left edge plus its preferred width. Height is the larger of the
        ' label's preferred height and the container's height. A hidden or zero-width label adds
        ' no height. Example: container at 100 preferring 223×23 gives 323×23.
        Return New Size(Me.ControlContainer.Left + controlContainerSize.Width, Math.Max(If(Me.lblPropertyName.Visible AndAlso Me.lblPropertyName.Width > 0, Me.lblPropertyName.PreferredHeight, 0), controlContainerSize.Height))
    End Function

    Private Sub OnExtraControlAdded(sender As Object, e As PowerListEventArgs(Of Control))
        Me.AddExtraControlToLayout(e.Element)
    End Sub

    Private Sub OnExtraControlRemoved(sender As Object, e As PowerListEventArgs(Of Control))
        Me.RemoveExtraControlFromLayout(e.Element)
    End Sub

    ''' <summary>
    ''' Add all extra controls at the pos running the Editor.
    ''' </summary>
    Protected Overridable Sub AddExtraControlsToLayout()
        Dim ctrl As Control
        For Each ctrl In Me.ExtraControls
            Me.AddExtraControlToLayout(ctrl)
        Next
    End Sub

    ''' <summary>
    ''' Add an extra control at the position of the pos running the Editor.
    ''' </summary>
    Protected Overridable Sub AddExtraControlToLayout(control As Control)
        If Not Me.ControlContainer.Controls.Contains(control) Then
            ' The Contains check keeps a control from being added or positioned twice.
            Me.ControlContainer.Controls.Add(control)
            Me.PositionExtraControls()
        End If
    End Sub

    ''' <summary>
    ''' Remove all extra controls from the pos running the Editor.
    ''' </summary>
    Protected Overridable Sub RemoveExtraControlsFromLayout()
        For Each ctrl As Control In Me.ExtraControls
            Me.RemoveExtraControlFromLayout(ctrl)
        Next
    End Sub

    ''' <summary>
    ''' Remove an extra control from the pos running the Editor.
    ''' </summary>
    Protected Overridable Sub RemoveExtraControlFromLayout(control As Control)
        ' Controls that are not in the container are ignored, so removing twice does nothing.
        If Me.ControlContainer.Controls.Contains(control) Then
            Me.ControlContainer.Controls.Remove(control)
            Me.PositionExtraControls()
        End If
    End Sub

    ''' <summary>
    ''' Set the position of the extra controls.
    ''' </summary>
    Public Overridable Sub PositionExtraControls()
        If Me.ExtraControls.Count = 0 Then
            Return
        End If

        Dim nextLeft As Integer = Me.ExtraControlsLeftOffset
        For Each control As Control In Me.ExtraControls
            If Me.ControlContainer.Controls.Contains(control) Then
                ' Each extra control is centred vertically and placed after the previous one with
                ' ControlSpacing between them. Example: container height 23 and control height 17
                ' give a Top of 3. Extra controls that are not in the container are skipped and
                ' leave no gap.
                control.Top = CInt((Me.ControlContainer.Height - control.Height) / 2)
                control.Left = nextLeft
                nextLeft = control.Right + PropertyEditor.ControlSpacing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Control mouse down event.
    ''' </summary>
    Protected Overridable Sub Controls_MouseDown(sender As Object, e As MouseEventArgs) Handles m_ParentControl.MouseDown, pnlControls.MouseDown
        ' When neither a label nor a fallback control can take focus, the parent is selected
        ' instead.
        If Not SetControlOnFocus() AndAlso Me.Parent IsNot Nothing Then
            Me.Parent.Select()
            Me.Parent.Focus()
        End If
    End Sub

    Private Sub PropertyEditor_ParentChanged(sender As Object, e As EventArgs) Handles MyBase.ParentChanged
        ' Reassigning the WithEvents field moves the MouseDown handler to the new parent, and
        ' detaches it when the editor is removed.
        m_ParentControl = Me.Parent
    End Sub

    ''' <summary>
    ''' Setfocus on label of Controls and ComboBox controls.
    ''' </summary>
    Private Function SetControlOnFocus() As Boolean
        ' m_VisibleControl is reset on each call so a control found by an earlier search is not
        ' focused.
        m_VisibleControl = Nothing
        Dim ret As Boolean = SetLabelOnFocus(Me.Controls)

        If ret = False AndAlso m_VisibleControl IsNot Nothing Then
            m_VisibleControl.Select()
            m_VisibleControl.Focus()
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' SetFocus on label.
    ''' </summary>
    Private Function SetLabelOnFocus(ctrls As Control.ControlCollection) As Boolean
        ' The search is depth-first. Containers are searched into but never focused themselves.
        ' The first visible label wins at once. The first visible leaf that is neither a label nor
        ' a ComboBox is kept as the fallback.
        For Each ctrl As Control In ctrls
            If ctrl.Controls.Count > 0 Then
                If Not SetLabelOnFocus(ctrl.Controls) Then
                    Continue For
                Else
                    Return True
                End If
            Else
                If TypeOf ctrl Is Label Then
                    If ctrl.Visible Then
                        ctrl.Select()
                        ctrl.Focus()
                        Return True
                    Else
                        Continue For
                    End If
                Else
                    ' ComboBox controls are never chosen as the fallback focus target.
                    If Not TypeOf ctrl Is ComboBox Then
                        If ctrl.Visible AndAlso m_VisibleControl Is Nothing Then
                            m_VisibleControl = ctrl
                        End If
                    End If
                End If
            End If
        Next

        Return False
    End Function

#End Region

End Class
