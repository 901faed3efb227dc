' Abstract base for configuration variables that sit in a tree owned by a VariableManager, each
' with Name, DisplayName, Description, a dotted FullName and a typed Value supplied by subclasses.
' Property edits all pass through OnPropertyChanged. It keeps FullName in step with the variable's
' own name and its parent's full name, mirrors DisplayName and Description into attributes on
' Value, notifies the project and raises value events to variable and binding listeners. The
' ManualChange flag stops the class from treating its own writes as edits to handle. Outgoing
' bindings are kept in a collection whose combined in-sync state is recomputed on add, on remove
' and whenever a binding's sync state changes. Shared helpers repair or check identifier strings
' against the same patterns the Name validators use.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Reporting
Imports Braretix.Shared.Tools
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Shared.Queries

Namespace Configuration.Variables

    ''' <summary>
    ''' Subclasses must return a non-Nothing Value, since attribute refreshes, ToString and the
    ''' binding accessors use it without checking.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class Variable
        Inherits TreeNodeComponent(Of IVariableComponent)
        Implements IBindingSource
        Implements IVariableComponent
        Implements IReferenceable

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Fields marked NonSerialized, including the binding collection state and the ValueChanged
        ''' delegate, are not restored from the stream, so bindings and subscribers must be attached
        ''' again after loading.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#Region "Constants"

        ''' <summary>
        ''' Serves both as the declared default of Name and as the fallback of
        ''' EnsureVariableNameValidity when nothing usable remains.
        ''' </summary>
        Public Const DefaultVariableName As String = "NewVariable"
        Public Const IdentifierFirstCharacterValidationPattern As String = "[_a-zA-Z]"
        Public Const IdentifierNextCharacterValidationPattern As String = "[_$a-zA-Z0-9]"
        ''' <summary>
        ''' Joins the two character rules and anchors them at both ends; both the Name validator and
        ''' ValidateVariableName use it.
        ''' </summary>
        Public Const IdentifierCharactersValidationPattern As String = "^[_a-zA-Z][_$a-zA-Z0-9]*$"
        ''' <summary>
        ''' The anchored negative lookahead rejects only a whole string equal to a listed keyword,
        ''' so "iffy" still matches and so does the empty string.
        ''' </summary>
        Public Const IdentifierNotReservedWordValidationPattern As String = "^(?!((do|if|in|for|let|new|try|var|case|else|enum|eval|false|null|this|true|void|with|break|catch|class|const|super|throw|while|yield|delete|export|import|public|return|static|switch|typeof|default|extends|finally|package|private|continue|debugger|function|arguments|interface|protected|implements|instanceof)$)).*$"

#End Region

#Region "Events"

        Public Event VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs)
        Public Event VariableTypeChanged(sender As Object, e As VariableTypeChangedEventArgs)

#End Region

#Region "Attributes"

        ''' <summary>
        ''' True while this class writes its own properties, so that OnPropertyChanged skips its
        ''' handling branch for those writes.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean
        <NonSerialized()>
        Private m_OutgoingBindings As New BindingCollection
        <NonSerialized()>
        Private m_IBindingSource_ValueChangedEvent As EventHandler(Of BindingSourceValueChangedEventArgs)
        ''' <summary>
        ''' Starts True, which matches an empty binding collection, and changes only through
        ''' SetOutgoingBindingAreInSync.
        ''' </summary>
        <NonSerialized()>
        Private m_OutgoingBindingsAreInSync As Boolean = True

#End Region

#Region "Properties"

        Protected Property ManualChange() As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                m_ManualChange = value
            End Set
        End Property

        Public ReadOnly Property VariableManager() As VariableManager Implements IVariableComponent.VariableManager
            Get
                ' Nothing when the node has no tree; DirectCast throws InvalidCastException if the
                ' tree is not a VariableManager.
                Return DirectCast(Me.Tree, VariableManager)
            End Get
        End Property

        ''' <summary>
        ''' Project, QueryManager and BuildQuery form a chain in which each step yields Nothing when
        ''' the variable is not attached to a manager.
        ''' </summary>
        Public ReadOnly Property Project() As Project
            Get
                If Me.VariableManager IsNot Nothing Then
                    Return Me.VariableManager.Project
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the variable.
        ''' </summary>
        ''' <value>The name of the variable.</value>
        <Category("General")>
        <DefaultValue(DefaultVariableName)>
        <RegexValidator(IdentifierCharactersValidationPattern, "Invalid identifier")>
        <RegexValidator(IdentifierNotReservedWordValidationPattern, "Reserved word")>
        <Cancellable(False)>
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the display name of the variable.
        ''' </summary>
        ''' <value>The display name of the variable.</value>
        <Category("General"), DisplayName("Display name")>
        Public ReadOnly Property DisplayName() As GenericProperty(Of String)
            Get
                ' These string keys must match the names registered in InitializeProperties.
                Return DirectCast(Properties("DisplayName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets the description of the variable.
        ''' </summary>
        ''' <value>The description of the variable.</value>
        <Category("General")>
        Public ReadOnly Property Description() As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("Description"), GenericProperty(Of String))
            End Get
        End Property

        Public MustOverride ReadOnly Property ValueType() As Type
        Public MustOverride ReadOnly Property Value() As ObjectProperty

#End Region

#Region "Methods"

        ''' <summary>
        ''' Gives "&lt;Undefined&gt;" when ValueType is Nothing; otherwise the type's ToString, for
        ''' example "System.Int32".
        ''' </summary>
        Public Overridable Function DisplayableValueType() As String
            If Me.ValueType Is Nothing Then
                Return "<Undefined>"
            Else
                Return Me.ValueType.ToString()
            End If
        End Function

#End Region

#Region "IBindingSource"

        Public ReadOnly Property IsBound() As Boolean Implements IBindingSource.IsBound
            Get
                ' True as soon as one outgoing binding is registered.
                Return Me.Bindings.Count() <> 0
            End Get
        End Property

        Private ReadOnly Property IBindingSource_ValueType() As Type Implements IBindingSource.ValueType
            Get
                Return Me.ValueType
            End Get
        End Property

        Private Property IBindingSource_Value() As Object Implements IBindingSource.Value
            Get
                Return Me.Value.Value
            End Get
            Set(ByVal value As Object)
                Me.Value.Value = value
            End Set
        End Property

        Public ReadOnly Property Bindings() As IEnumerable(Of IBinding) Implements IBindingSource.Bindings
            Get
                Return m_OutgoingBindings
            End Get
        End Property

#End Region

#Region "IVariableComponent"

        Public ReadOnly Property FullName() As GenericProperty(Of String) Implements IVariableComponent.FullName
            Get
                Return DirectCast(Me.Properties("FullName"), GenericProperty(Of String))
            End Get
        End Property

        Public ReadOnly Property QueryManager() As QueryManager Implements IQueryManagerProvider.QueryManager
            Get
                If Me.Project IsNot Nothing Then
                    Return Me.Project.QueryManager
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsInSync() As Boolean Implements IBindingSource.IsInSync
            Get
                Return Me.m_OutgoingBindingsAreInSync
            End Get
        End Property

#End Region

#Region "IReferenceable"

        ''' <summary>
        ''' Every variable reports the same fixed Number, "Variable".
        ''' </summary>
        Private ReadOnly Property Number As String Implements IReferenceable.Number
            Get
                Return "Variable"
            End Get
        End Property

        Private ReadOnly Property IReferenceable_Name As String Implements IReferenceable.Name
            Get
                Return Me.Name.Value
            End Get
        End Property

        Private ReadOnly Property IReferenceable_Description As String Implements IReferenceable.Description
            Get
                Return Me.Description.Value
            End Get
        End Property

#End Region

#Region "IBindingSource Events"

        ''' <summary>
        ''' A custom event lets the delegate live in a NonSerialized field; Delegate.Combine and
        ''' Remove accept Nothing, so the first add and the last remove need no special case.
        ''' </summary>
        Private Custom Event IBindingSource_ValueChanged As EventHandler(Of BindingSourceValueChangedEventArgs) Implements IBindingSource.ValueChanged
            AddHandler(value As EventHandler(Of BindingSourceValueChangedEventArgs))
                m_IBindingSource_ValueChangedEvent = DirectCast([Delegate].Combine(m_IBindingSource_ValueChangedEvent, value), EventHandler(Of BindingSourceValueChangedEventArgs))
            End AddHandler
            RemoveHandler(value As EventHandler(Of BindingSourceValueChangedEventArgs))
                m_IBindingSource_ValueChangedEvent = DirectCast([Delegate].Remove(m_IBindingSource_ValueChangedEvent, value), EventHandler(Of BindingSourceValueChangedEventArgs))
            End RemoveHandler
            RaiseEvent(sender As Object, e As BindingSourceValueChangedEventArgs)
                ' The sender passed in is ignored and the args are rebuilt with this variable as
                ' source, keeping only OldValue and NewValue.
                EventTools.RaiseGuaranteedInvocationEvent(Of BindingSourceValueChangedEventArgs)(m_IBindingSource_ValueChangedEvent, Me, New BindingSourceValueChangedEventArgs(Me, e.OldValue, e.NewValue))
            End RaiseEvent
        End Event

        Private Event OutgoingBindingAdded As IBindingSource.BindingAddedEventHandler Implements IBindingSource.BindingAdded
        Private Event OutgoingBindingRemoved As IBindingSource.BindingRemovedEventHandler Implements IBindingSource.BindingRemoved
        Private Event OutgoingBindingsAreInSyncChanged As IBindingSource.IsInSyncChangedEventHandler Implements IBindingSource.IsInSyncChanged

#End Region

#Region "Serialization"

        ''' <summary>
        ''' ShouldHandleChange returns False during deserialization, so name, display name and
        ''' description changes do not update Value's attributes while loading; this rebuilds them
        ''' once loading is complete.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)
            'When the deserialization process is completed, let's re-assign all the attributes.
            Me.RefreshAttributes(AttributeAction.Assign)
        End Sub

#End Region

#Region "Init"

        ''' <summary>
        ''' Reset removes the DisplayName and Description attributes from Value; Assign recomputes
        ''' them and adds them.
        ''' </summary>
        Protected Enum AttributeAction
            Reset
            Assign
        End Enum

#End Region

#Region "Update"

        ''' <summary>
        ''' Attributes are reassigned both when an update begins and when it ends, so Value carries
        ''' current display text at both points.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
            Me.RefreshAttributes(AttributeAction.Assign)
        End Sub

        ''' <summary>
        ''' Changes the state of the Variable from 'updating' to 'ready'.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()
            Me.RefreshAttributes(AttributeAction.Assign)
        End Sub

#End Region

#Region "Init"

        ''' <summary>
        ''' Initializes properties that are managed natively by <see cref="TreeNodeComponent(Of T)"/>.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' Registers the three string properties that the DisplayName, Description and FullName
            ' accessors look up by key. RefreshFullName then fills FullName from whatever Name and
            ' ParentNode hold at this point, before Save is called.
            MyBase.InitializeProperties()
            Me.AddProperty(New GenericProperty(Of String)(Me, "DisplayName"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "Description"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "FullName"))
            Me.RefreshFullName()
            Me.Save()
        End Sub

#End Region

#Region "Full name management"

        ''' <summary>
        ''' Moves the full-name subscription from the old parent to the new one so that renaming an
        ''' ancestor cascades down. The parent's FullName change triggers RefreshFullName here, and
        ''' that change in turn reaches this node's own children. A parent must implement
        ''' IVariableComponent, or DirectCast throws.
        ''' </summary>
        Protected Overrides Sub OnParentNodeChanged(oldParent As ITreeNode(Of IVariableComponent), newParent As ITreeNode(Of IVariableComponent))
            If oldParent IsNot Nothing Then
                RemoveHandler DirectCast(oldParent, IVariableComponent).FullName.ValueChanged, AddressOf Me.OnParentNodeFullNameChanged
            End If
            If newParent IsNot Nothing Then
                AddHandler DirectCast(newParent, IVariableComponent).FullName.ValueChanged, AddressOf Me.OnParentNodeFullNameChanged
            End If
            Me.RefreshFullName()
        End Sub

        Protected Sub OnParentNodeFullNameChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Me.RefreshFullName()
        End Sub

        Public Sub RefreshFullName()
            ' The previous flag is saved and restored rather than cleared, so a call made while
            ' ManualChange is already True leaves it True.
            Dim wasManualChange As Boolean = Me.ManualChange
            ' Marks the write as manual so that OnPropertyChanged does not handle the FullName
            ' update as an edit.
            Me.ManualChange = True
            Try
                Dim newFullName As String = Me.Name.Value
                If Me.ParentNode IsNot Nothing Then
                    ' Example: a parent FullName of "Motor" with Name "Speed" gives "Motor.Speed";
                    ' a variable with no parent has FullName equal to its Name.
                    newFullName = DirectCast(Me.ParentNode, IVariableComponent).FullName.Value & "." & Me.Name.Value
                End If
                ' FullName is marked read-only; the mark is lifted only around this write and then
                ' added back.
                Me.FullName.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Me.FullName.Value = newFullName
                Me.FullName.AddAttribute(New ReadOnlyPropertyAttribute(True))
            Finally
                Me.ManualChange = wasManualChange
            End Try
        End Sub

#End Region

#Region "Property Changes"

        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            ' A change is handled only when the class did not make it itself, the root event
            ' actually changed a value, and no deserialization is in progress.
            Return Not Me.ManualChange AndAlso e.RootEvent.ValueChanged AndAlso Not Me.InDeserializationProcess()
        End Function

        Protected Function ShouldHandleAttributes() As Boolean
            ' False while deserializing or inside an update.
            Return Not Me.InDeserializationProcess AndAlso Not Me.InUpdate
        End Function

        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            ' FullName is refreshed on every real Name change, including manual ones and those
            ' made during deserialization, because this step is not gated by ShouldHandleChange.
            If e.Property Is Me.Name AndAlso
               e.ValueChanged Then

                'Update the full name, it might have changed.
                Me.RefreshFullName()
            End If

            If Me.ShouldHandleChange(e) Then
                ' Set so that property writes made by the handlers below are not handled again.
                ' Resetting it to False in Finally restores the prior state, because this branch
                ' is entered only when ManualChange was False.
                Me.ManualChange = True
                Try
                    ' Select Case True runs the first case whose comparison is True; any other
                    ' property has no handler here.
                    Select Case True
                        Case e.Property Is Me.Name : OnNameChanged(e)
                        Case e.Property Is Me.DisplayName : OnDisplayNameChanged(e)
                        Case e.Property Is Me.Description : OnDescriptionChanged(e)
                    End Select

                    'Make sure the project is notified of the changes.
                    If Me.Project IsNot Nothing AndAlso
                       e.Property IsNot Nothing AndAlso
                       Not e.Property.IsCancellable Then
                        Me.Project.NotifyProjectChanged()
                    End If

                Finally
                    Me.ManualChange = False
                End Try
            End If

            ' The test uses RootEvent rather than e itself, so an event whose root is the Value
            ' property reaches OnValueChanged even when e describes a nested property.
            If e.RootEvent.Property Is Me.Value Then
                OnValueChanged(e)
            End If

            ' The base handler runs last, after FullName, attributes and value events have been
            ' dealt with.
            MyBase.OnPropertyChanged(e)
        End Sub

        Protected Overridable Sub OnNameChanged(ByVal e As PropertyValueChangedEventArgs)
            Me.RefreshValueDisplayNameAttribute(AttributeAction.Assign)
        End Sub

        Protected Overridable Sub OnDisplayNameChanged(ByVal e As PropertyValueChangedEventArgs)
            Me.RefreshValueDisplayNameAttribute(AttributeAction.Assign)
        End Sub

        Private Sub OnDescriptionChanged(ByVal e As PropertyValueChangedEventArgs)
            Me.RefreshValueDescriptionAttribute(AttributeAction.Assign)
        End Sub

        Protected Overridable Sub OnValueChanged(e As PropertyValueChangedEventArgs)
            ' Both the VariableValueChanged event and the binding-source ValueChanged event fire
            ' only when the root event really changed the value.
            If e.RootEvent.ValueChanged Then
                RaiseEvent VariableValueChanged(Me, New VariableValueChangedEventArgs(Me, e.OldValue, e.NewValue))
                RaiseEvent IBindingSource_ValueChanged(Me, New BindingSourceValueChangedEventArgs(Me, e.OldValue, e.NewValue))
            End If
        End Sub

        Protected Sub OnTypeChanged(e As PropertyValueChangedEventArgs)
            ' The old and new values must be a Type or Nothing; DirectCast throws
            ' InvalidCastException for anything else.
            RaiseEvent VariableTypeChanged(Me, New VariableTypeChangedEventArgs(Me, DirectCast(e.OldValue, Type), DirectCast(e.NewValue, Type)))
        End Sub

        Protected Overridable Sub RefreshAttributes(action As AttributeAction)
            Me.RefreshValueDisplayNameAttribute(action)
            Me.RefreshValueDescriptionAttribute(action)
        End Sub

        Protected Overridable Sub RefreshValueDisplayNameAttribute(action As AttributeAction)
            If action = AttributeAction.Assign Then
                ' Falls back to Name when DisplayName is empty: Name "speed" with DisplayName ""
                ' gives display text "speed".
                Dim displayText As String = If(String.IsNullOrEmpty(Me.DisplayName.Value), Me.Name.Value, Me.DisplayName.Value)
                Me.Value.AddAttribute(New DisplayNameAttribute(displayText))
            Else
                Me.Value.RemoveAttribute(Of DisplayNameAttribute)()
            End If
        End Sub

        Protected Overridable Sub RefreshValueDescriptionAttribute(action As AttributeAction)
            ' Even under Assign, an empty description removes any stale attribute instead of
            ' adding an empty one.
            If action = AttributeAction.Assign AndAlso Not String.IsNullOrEmpty(Me.Description.Value) Then
                Me.Value.AddAttribute(New DescriptionAttribute(Me.Description.Value))
            Else
                Me.Value.RemoveAttribute(Of DescriptionAttribute)()
            End If
        End Sub

#End Region

#Region "Outgoing Bindings Management"

        Private Sub AddBinding(binding As IBinding) Implements IBindingSource.AddBinding
            ' The combined sync state is evaluated before the handler is attached and before
            ' BindingAdded fires, so listeners to that event already see a current IsInSync.
            m_OutgoingBindings.Add(binding)
            Me.EvaluateOutgoingBindingAreInSync()
            Me.RegisterOutgoingBindingHandlers(binding)
            Me.OnOutgoingBindingAdded(binding)
        End Sub

        Private Function RemoveBinding(binding As IBinding) As Boolean Implements IBindingSource.RemoveBinding
            ' A binding not in the collection returns False, with no unsubscription and no events.
            If m_OutgoingBindings.Remove(binding) Then
                Me.UnregisterOutgoingBindingHandlers(binding)
                Me.EvaluateOutgoingBindingAreInSync()
                Me.OnOutgoingBindingRemoved(binding)
                Return True
            End If
            Return False
        End Function

        Protected Overridable Sub OnOutgoingBindingAdded(binding As IBinding)
            RaiseEvent OutgoingBindingAdded(Me, New BindingCollectionElementEventArgs(binding))
        End Sub

        Protected Overridable Sub OnOutgoingBindingRemoved(binding As IBinding)
            RaiseEvent OutgoingBindingRemoved(Me, New BindingCollectionElementEventArgs(binding))
        End Sub

        Private Sub RegisterOutgoingBindingHandlers(binding As IBinding)
            AddHandler binding.IsInSyncChanged, AddressOf Me.OnOutgoingBindingInSyncChanged
        End Sub

        Private Sub UnregisterOutgoingBindingHandlers(binding As IBinding)
            RemoveHandler binding.IsInSyncChanged, AddressOf Me.OnOutgoingBindingInSyncChanged
        End Sub

        Private Sub OnOutgoingBindingInSyncChanged(sender As Object, e As BindingEventArgs)
            Me.EvaluateOutgoingBindingAreInSync()
        End Sub

        Private Sub EvaluateOutgoingBindingAreInSync()
            ' The bindings count as in sync when none reports IsInSync False, so an empty
            ' collection counts as in sync.
            Dim unsynchronizedBinding As IBinding = Me.Bindings.FirstOrDefault(
                Function(b)
                    Return Not b.IsInSync
                End Function)
            Me.SetOutgoingBindingAreInSync(unsynchronizedBinding Is Nothing)
        End Sub

        Private Sub SetOutgoingBindingAreInSync(inSync As Boolean)
            ' IsInSyncChanged fires only on a real transition, so repeated evaluations with the
            ' same result raise nothing.
            If inSync <> m_OutgoingBindingsAreInSync Then
                m_OutgoingBindingsAreInSync = inSync
                Me.OnOutgoingBindingsAreInSyncChanged()
            End If
        End Sub

        Private Sub OnOutgoingBindingsAreInSyncChanged()
            RaiseEvent OutgoingBindingsAreInSyncChanged(Me, New BindingSourceEventArgs(Me))
        End Sub

#End Region

        Public Overrides Function ToString() As String
            ' Returns an empty string rather than Nothing when the variable holds no value.
            If Me.Value.Value IsNot Nothing Then
                Return Me.Value.Value.ToString()
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Turns any text into an accepted identifier in three steps. It deletes characters that
        ''' break the character rules, adds a leading underscore to a reserved word, and falls back
        ''' to DefaultVariableName when nothing remains.
        ''' </summary>
        Public Shared Function EnsureVariableNameValidity(name As String) As String
            Dim nameBuilder As New StringBuilder(name)
            Dim i As Integer = 0
            Do While i < nameBuilder.Length
                Dim c As Char = nameBuilder(i)
                ' Because i does not advance after a removal, whatever character moves into
                ' position 0 is tested against the first-character rule again. Example: "1a-b"
                ' loses "1" and then "-", giving "ab"; "$x" loses "$", which is allowed only after
                ' the first character.
                If i = 0 Then
                    If Not Regex.IsMatch(c, IdentifierFirstCharacterValidationPattern) Then
                        nameBuilder.Remove(i, 1)
                        Continue Do
                    End If
                Else
                    If Not Regex.IsMatch(c, IdentifierNextCharacterValidationPattern) Then
                        nameBuilder.Remove(i, 1)
                        Continue Do
                    End If
                End If
                i += 1
            Loop
            ' Example: "if" becomes "_if". An empty result passes this check, so it reaches the
            ' fallback below instead of becoming "_".
            If Not Regex.IsMatch(nameBuilder.ToString(), IdentifierNotReservedWordValidationPattern) Then
                nameBuilder.Insert(0, "_")
            End If
            If nameBuilder.Length = 0 Then
                nameBuilder.Append(DefaultVariableName)
            End If
            Return nameBuilder.ToString()
        End Function

        ''' <summary>
        ''' Never alters the name: it either returns it unchanged or throws ArgumentException with
        ''' the same messages as the Name validators. The character check runs first, so an empty
        ''' string reports "Invalid identifier".
        ''' </summary>
        Public Shared Function ValidateVariableName(name As String) As String
            If Not Regex.IsMatch(name, IdentifierCharactersValidationPattern) Then
                Throw New ArgumentException("Invalid identifier")
            End If

            If Not Regex.IsMatch(name, IdentifierNotReservedWordValidationPattern) Then
                Throw New ArgumentException("Reserved word")
            End If

            Return name
        End Function

        Public Function BuildQuery(options As QueryBuildingOptions) As String Implements Braretix.Shared.Queries.IQueryableTarget.BuildQuery

            ' A variable not attached to a manager with a project has no query manager, so it
            ' cannot build a query.
            If Me.QueryManager Is Nothing Then
                Throw New InvalidOperationException("Missing query manager.")
            End If

            Return Me.QueryManager.BuildObjectQuery(Me, options)
        End Function

    End Class

End Namespace
