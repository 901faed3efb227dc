Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Holds a reference to a group definition.
    ''' </summary>
    <Serializable()> _
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriterAttribute(GetType(SmartSenseGroupDefinitionHolderXmlWriter))> _
    Public Class SmartSenseGroupDefinitionHolder
        Inherits Braretix.Shared.Properties.Component
        Implements ISmartSenseGroupDefinitionUser
        Implements ISmartSenseReferenceHolder

#Region " Constants "

        ''' <summary>
        ''' Name of the method to call for group definitions enumeration, as a custom provider.
        ''' </summary>
        Private Const GroupDefinitionQueryEnumerationMethod As String = "OnQueryGroupDefinitionEnumeration"

        ''' <summary>
        ''' Zero-based index representing an undefined group definition.
        ''' </summary>
        Public Const UnspecifiedGroupDefinitionIndex As Integer = -1

#End Region

#Region " Fields "

        ''' <summary>
        ''' None of these fields go through default serialization. The group definition type is
        ''' saved and restored by GetObjectData and SetObjectData; the manager must be set again
        ''' after load.
        ''' </summary>
        <NonSerialized()> _
        Private m_ManualChange As Boolean

        <NonSerialized()> _
        Private m_GroupDefinitionManager As SmartSenseGroupDefinitionManager

        <NonSerialized()> _
        Private m_GroupDefinitionType As Type

#End Region

#Region " Properties "

#Region " Name Property Name "

        ''' <summary>
        ''' Gets the name of this object depending on the specified name.
        ''' </summary>
        ''' <remarks>This implementation returns the owner name.</remarks>
        Private ReadOnly Property IsmartSenseGroupDefinitionUser_Name As String Implements ISmartSenseGroupDefinitionUser.Name
            Get
                ' Empty string when no sensor entity owns this holder.
                Return Me.GetUserEntityName()
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the name.
        ''' </summary>
        ''' <returns>a String</returns>
        ''' <remarks>Since no name is required for this object, the name is hidden.</remarks>
        <XmlVisible(False)>
        <OperationalAttribute(False, PropertyOperationState.All)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

#End Region

#Region " DefinitionType Property Name "

        ''' <summary>
        ''' Gets the type that is used for the current group definition instance(s).
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property GroupDefinitionType As Type
            Get
                ' Nothing if a deserialized type name could not be resolved or auto-bound. Most
                ' members below need it set.
                Return Me.m_GroupDefinitionType
            End Get
        End Property

#End Region

#Region " Index Property Name "

        ''' <summary>
        ''' Gets the index property actually holding reference to an instance of a SmartSenseGroupDefinition.
        ''' </summary>
        <Category("Value")>
        <DisplayName("Group Definition")>
        <DefaultValue(SmartSenseGroupDefinitionHolder.UnspecifiedGroupDefinitionIndex)>
        <CustomEnumProvider(SmartSenseGroupDefinitionHolder.GroupDefinitionQueryEnumerationMethod, False, False)>
        <BindableProperty(False)>
        Public ReadOnly Property ReferenceIndexProperty As GenericProperty(Of Integer) Implements ISmartSenseReferenceHolder.ReferenceIndexProperty
            Get
                ' The key must match the name registered in InitializeProperties.
                Return Me.Properties("GroupDefinitionIndex")
            End Get
        End Property

#End Region

#Region " GroupDefinitionManagementEnabled Property Name "

        ''' <summary>
        ''' Indicates if the instance should handle group definition management directly.
        ''' It is based on the index value for this property to determine if a group definition is selected.
        ''' </summary>
        ''' <remarks>Value indicating that the management is done by index.</remarks>
        <Browsable(False)>
        <DefaultValue(True)>
        <Cancellable(False)>
        Public ReadOnly Property ReferenceManagementEnabledProperty As GenericProperty(Of Boolean) Implements ISmartSenseReferenceHolder.ReferenceManagementEnabledProperty
            Get
                ' The key must match the name registered in InitializeProperties. True means the
                ' shared manager tracks the selected index; False means the index is kept as a
                ' plain number.
                Return Me.Properties("GroupDefinitionManagementEnabled")
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Indicates if the change is initiated by the instance.
        ''' 
        ''' This always should be reset to false.
        ''' </summary>
        Protected Property ManualChange As Boolean
            Get
                ' Raised around this instance's own reactions so the changes they cause are
                ' ignored by ShouldHandleChange. Callers reset it in a Finally block.
                Return Me.m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                Me.m_ManualChange = value
            End Set
        End Property

        ''' <summary>
        ''' Instance of the manager to use for group definitions (the one of the scene).
        ''' </summary>
        Public ReadOnly Property GroupDefinitionManager As SmartSenseGroupDefinitionManager
            Get
                Return Me.m_GroupDefinitionManager
            End Get
        End Property

        ''' <summary>
        ''' Indicates if a SmartSense configuration CRC is being computed for all SmartSense components.
        ''' If the SmartSenseConfigurationCrcDataProvider of this ReferenceHolder cannot be determined, this property's value is False.
        ''' </summary>
        Public ReadOnly Property IsComputingConfigurationCrcData() As Boolean
            Get
                ' Walks up the owners. False when no CRC data provider is found.
                Dim referenceCrcDataProvider As ISmartSenseConfigurationCrcDataProvider = Me.NearestOwner(Of ISmartSenseConfigurationCrcDataProvider)()

                If referenceCrcDataProvider Is Nothing Then
                    Return False
                End If

                Return referenceCrcDataProvider.IsComputingConfigurationCrcData
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal name As String, ByVal groupDefinitionType As Type)
            MyBase.New(name)

            Me.m_GroupDefinitionType = groupDefinitionType
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Stored as full name plus assembly simple name, without version, so SetObjectData can
            ' resolve it with Type.GetType. The type must be set before serializing, or this line
            ' throws.
            info.AddValue("GroupDefinitionType", Me.m_GroupDefinitionType.FullName & ", " & Me.m_GroupDefinitionType.Assembly.GetName.Name)
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)

            Dim propType As String = info.GetString("GroupDefinitionType")
            ' Type.GetType returns Nothing for an unknown name, which hands the name on to the
            ' auto-binding below. The type may still be Nothing afterwards.
            Me.m_GroupDefinitionType = Type.GetType(propType)

            If Me.m_GroupDefinitionType Is Nothing Then
                'Try auto-binding
                Compatibility.ProjectSerializationBinder.TryGetAutoBinding(propType, Me.m_GroupDefinitionType)
            End If
        End Sub

        ''' <summary>
        ''' Both properties must exist before ReferenceIndexProperty or
        ''' ReferenceManagementEnabledProperty is read.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of Integer)(Me, "GroupDefinitionIndex"))

            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "GroupDefinitionManagementEnabled"))
        End Sub

#Region " Group Definition Manager Management "

        ''' <summary>
        ''' Sets the SmartSenseGroupDefinitionManager to use in the instance.
        ''' </summary>
        ''' <param name="groupDefinitionManager"></param>
        Public Sub SetGroupDefinitionManager(ByVal groupDefinitionManager As SmartSenseGroupDefinitionManager)
            'is it worth doing something??
            If Me.m_GroupDefinitionManager Is groupDefinitionManager Then
                Return
            End If

            ' The old manager is kept so the change hook can release from it and unsubscribe.
            Dim oldGroupDefinitionManager As SmartSenseGroupDefinitionManager = Me.m_GroupDefinitionManager

            Me.m_GroupDefinitionManager = groupDefinitionManager

            Me.OnGroupDefinitionManagerChanged(oldGroupDefinitionManager, Me.m_GroupDefinitionManager)

        End Sub

        Protected Overridable Sub OnGroupDefinitionManagerChanged(ByVal oldGroupDefinitionManager As SmartSenseGroupDefinitionManager, ByVal newGroupDefinitionManager As SmartSenseGroupDefinitionManager)
            ' The reference moves first, then the events are rewired. The choice list is refreshed
            ' last, so its refresh flag reflects the new manager.
            Me.ReleaseAndAcquireGroupDefinition(oldGroupDefinitionManager, newGroupDefinitionManager)

            If Not oldGroupDefinitionManager Is Nothing Then
                RemoveHandler oldGroupDefinitionManager.GroupDefinitionAdded, AddressOf OnGroupDefinitionAdded
                RemoveHandler oldGroupDefinitionManager.GroupDefinitionPropertyChanged, AddressOf OnGroupDefinitionPropertyChanged
                RemoveHandler oldGroupDefinitionManager.GroupDefinitionRemoved, AddressOf OnGroupDefinitionRemoved
            End If

            If Not newGroupDefinitionManager Is Nothing Then
                AddHandler newGroupDefinitionManager.GroupDefinitionAdded, AddressOf OnGroupDefinitionAdded
                AddHandler newGroupDefinitionManager.GroupDefinitionPropertyChanged, AddressOf OnGroupDefinitionPropertyChanged
                AddHandler newGroupDefinitionManager.GroupDefinitionRemoved, AddressOf OnGroupDefinitionRemoved
            End If

            Me.UpdateGroupDefinitionIndexCustomEnumProviderAttribute()
        End Sub

        ''' <summary>
        ''' Moves the same index across managers. For example, index 3 is released in the old
        ''' manager and acquired in the new one. Nothing happens in index mode or with an
        ''' unspecified index.
        ''' </summary>
        Private Sub ReleaseAndAcquireGroupDefinition(ByVal oldGroupDefinitionManager As SmartSenseGroupDefinitionManager, ByVal newGroupDefinitionManager As SmartSenseGroupDefinitionManager)
            'Releases and acquires the group definition if necessary.
            If Not Me.ReferenceManagementEnabledProperty.Value Then
                Return
            End If

            If Me.ReferenceIndexProperty.Value = UnspecifiedGroupDefinitionIndex Then
                Return
            End If

            If Not oldGroupDefinitionManager Is Nothing Then
                oldGroupDefinitionManager.ReleaseGroupDefinition(Me.GroupDefinitionType, Me.ReferenceIndexProperty.Value, Me)
            End If

            If Not newGroupDefinitionManager Is Nothing Then
                newGroupDefinitionManager.AcquireGroupDefinition(Me.GroupDefinitionType, Me.ReferenceIndexProperty.Value, Me)
            End If
        End Sub

        ''' <summary>
        ''' A new definition only refreshes the choice list, and only in managed mode for a matching
        ''' type.
        ''' </summary>
        Protected Overridable Sub OnGroupDefinitionAdded(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionEventArgs)
            Dim handleChanges As Boolean = False

            If Me.ReferenceManagementEnabledProperty.Value Then
                handleChanges = Me.IsGroupDefinitionTypeRelevant(e.GroupDefinition)
            End If

            If Not handleChanges Then
                Return
            End If

            Me.UpdateGroupDefinitionIndexCustomEnumProviderAttribute()
        End Sub

        ''' <summary>
        ''' In managed mode a matching removal only refreshes the choice list and the index is kept.
        ''' In index mode, removing the selected definition resets the index to its default and
        ''' saves it; the declared default is UnspecifiedGroupDefinitionIndex.
        ''' </summary>
        Protected Overridable Sub OnGroupDefinitionRemoved(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionEventArgs)
            If Me.ReferenceManagementEnabledProperty.Value Then
                If Me.IsGroupDefinitionTypeRelevant(e.GroupDefinition) Then
                    Me.UpdateGroupDefinitionIndexCustomEnumProviderAttribute()
                End If
            Else
                If Me.IsGroupDefinitionSelected(e.GroupDefinition) Then
                    'Reset index 
                    Me.ReferenceIndexProperty.ResetToDefault()
                    Me.ReferenceIndexProperty.Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only changes that altered a value are looked at. ManualChange is raised during the
        ''' reaction and always cleared afterwards.
        ''' </summary>
        Protected Overridable Sub OnGroupDefinitionPropertyChanged(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionPropertyChangedEventArgs)
            If Not e.RootEvent.ValueChanged Then
                Return
            End If

            Me.ManualChange = True

            Try
                ' The changed property is compared by reference with the definition's Name
                ' property. Any other property is ignored.
                Select Case e.RootEvent.Property Is e.GroupDefinition.Name
                    Case True
                        Me.OnGroupDefinitionNameChanged(e)
                End Select

            Finally
                Me.ManualChange = False
            End Try
        End Sub

        ''' <summary>
        ''' Managed mode reacts to any definition of the held type. Index mode reacts only to the
        ''' selected definition.
        ''' </summary>
        Private Sub OnGroupDefinitionNameChanged(ByVal e As SmartSenseGroupDefinitionPropertyChangedEventArgs)
            Dim handleChanges As Boolean = False

            If Me.ReferenceManagementEnabledProperty.Value Then
                handleChanges = Me.IsGroupDefinitionTypeRelevant(e.GroupDefinition)
            Else
                handleChanges = Me.IsGroupDefinitionSelected(e.GroupDefinition)
            End If

            If Not handleChanges Then
                Return
            End If

            Me.UpdateGroupDefinitionIndexCustomEnumProviderAttribute()

        End Sub

        ''' <summary>
        ''' Determines if the GroupDefinitionType is relevant for current instance.
        ''' </summary>
        ''' <param name="groupDefinition"></param>
        Private Function IsGroupDefinitionTypeRelevant(ByVal groupDefinition As SmartSenseGroupDefinition) As Boolean
            'Checks for the group definition type.
            If groupDefinition Is Nothing Then
                Return False
            End If
            ' Subtypes of GroupDefinitionType count as relevant.
            Return Me.GroupDefinitionType.IsInstanceOfType(groupDefinition)
        End Function

        ''' <summary>
        ''' Determines if the GroupDefinition is selected by current instance or not.
        ''' </summary>
        ''' <param name="groupDefinition"></param>
        Private Function IsGroupDefinitionSelected(ByVal groupDefinition As SmartSenseGroupDefinition) As Boolean
            ' Both the type and the index are compared.
            If groupDefinition Is Nothing Then
                Return False
            End If

            'Checks for the group definition type and index.
            Return Me.IsGroupDefinitionTypeRelevant(groupDefinition) AndAlso Me.ReferenceIndexProperty.Value = groupDefinition.Index

        End Function

#End Region

        ''' <summary>
        ''' Overridden in holders that know their owner directly.
        ''' </summary>
        Protected Overridable Function GetUserEntityName() As String
            Dim entity As ISmartSenseEntity = Me.NearestOwner(Of ISmartSenseEntity)()

            If Not entity Is Nothing Then
                Return entity.Name
            End If
            Return String.Empty
        End Function

        Private Function ISmartSenseReferenceHolder_GetReference() As Object Implements ISmartSenseReferenceHolder.GetReference
            Return Me.GetGroupDefinition()
        End Function

        ''' <summary>
        ''' Gets the referenced group definition.
        ''' </summary>
        ''' <returns>A value.</returns>
        Public Function GetGroupDefinition() As SmartSenseGroupDefinition Implements ISmartSenseGroupDefinitionUser.GetGroupDefinition
            ' Nothing in index mode even when an index is set. Only the manager resolves an index
            ' to a definition.
            If Me.GroupDefinitionManager Is Nothing Then
                Return Nothing
            End If

            If Not Me.ReferenceManagementEnabledProperty.Value Then
                Return Nothing
            End If

            If Me.ReferenceIndexProperty.Value = UnspecifiedGroupDefinitionIndex Then
                Return Nothing
            End If

            Return Me.GroupDefinitionManager.GetGroupDefinition(Me.GroupDefinitionType, Me.ReferenceIndexProperty.Value)
        End Function

        ''' <summary>
        ''' Called by name through the CustomEnumProvider attribute. Lists the manager's definitions
        ''' of the held type. In index mode, or without a manager, a current value missing from the
        ''' list is added so it stays displayable. For example, index 5 with no manager gives one
        ''' entry, 5 with a blank label. Index -1 gives "&lt;No value&gt;".
        ''' </summary>
        Protected Function OnQueryGroupDefinitionEnumeration(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim enumMembers As New List(Of PropertyEnumMember)()
            Dim containSelectedGroupDefinition As Boolean = False

            If Not Me.GroupDefinitionManager Is Nothing Then

                'Adds the relevant group definitions to the list.
                For Each groupDefinition As SmartSenseGroupDefinition In Me.GroupDefinitionManager.GetGroupDefinitions(Me.GroupDefinitionType)
                    If Me.IsGroupDefinitionTypeRelevant(groupDefinition) Then
                        enumMembers.Add(New PropertyEnumMember(groupDefinition.Index, groupDefinition.Name.Value))

                        'The enumeration will contain the selected group definition, even it is unspecified.
                        If Me.ReferenceIndexProperty.Value = groupDefinition.Index Then
                            containSelectedGroupDefinition = True
                        End If
                    End If
                Next
            End If

            If Not ReferenceManagementEnabledProperty.Value OrElse Me.GroupDefinitionManager Is Nothing Then
                If Not containSelectedGroupDefinition Then
                    If Not ReferenceIndexProperty.Value = UnspecifiedGroupDefinitionIndex Then
                        enumMembers.Add(New PropertyEnumMember(ReferenceIndexProperty.Value, " "))
                    Else
                        enumMembers.Add(New PropertyEnumMember(UnspecifiedGroupDefinitionIndex, "<No value>"))
                    End If
                End If
            End If

            Return enumMembers
        End Function

        ''' <summary>
        ''' Checked in order: own changes, unchanged values, then deserialization. Each of these is
        ''' skipped.
        ''' </summary>
        Private Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            'Evaluate if a change of the property must be ignored in this component.
            'Exemple : during deserialization process or if change is initiated manually by the component.
            If Me.ManualChange Then
                Return False
            End If

            ' Object.Equals compares boxed values and accepts Nothing.
            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            If Me.InDeserializationProcess Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' The base handler always runs, even when the change is ignored here.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If Me.ShouldHandleChange(e) Then
                Me.ManualChange = True
                Try
                    Select Case True
                        Case e.Property Is Me.ReferenceIndexProperty
                            Me.OnGroupDefinitionIndexChanged(e)
                        Case e.Property Is Me.ReferenceManagementEnabledProperty
                            Me.OnGroupDefinitionManagementEnabledChanged(e)
                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Called when the reference managed by this component changes. Calls the Release and Acquire of the referenced group definition.
        ''' </summary>
        ''' <param name="e"></param>
        Private Sub OnGroupDefinitionIndexChanged(ByVal e As PropertyValueChangedEventArgs)
            ' In index mode, or without a manager, the index changes without touching the manager.
            If Not Me.ReferenceManagementEnabledProperty.Value Then
                Return
            End If

            If Me.GroupDefinitionManager Is Nothing Then
                Return
            End If

            ' Release before acquire. For example, 2 to 5 releases 2 and acquires 5, while -1 to 5
            ' only acquires 5.
            If e.OldValue <> UnspecifiedGroupDefinitionIndex Then
                Me.GroupDefinitionManager.ReleaseGroupDefinition(Me.GroupDefinitionType, e.OldValue, Me)
            End If

            If e.NewValue <> UnspecifiedGroupDefinitionIndex Then
                Me.GroupDefinitionManager.AcquireGroupDefinition(Me.GroupDefinitionType, e.NewValue, Me)
            End If
        End Sub

        ''' <summary>
        ''' Called when the GroupDefinitionManagementEnabled property ownered by this component is changed.
        ''' </summary>
        ''' <param name="e"></param>
        Private Sub OnGroupDefinitionManagementEnabledChanged(ByVal e As PropertyValueChangedEventArgs)
            ' The property already holds its new value. True means management was just switched
            ' on, so the current index is acquired; False means it was switched off, so the index
            ' is released.
            If Not Me.GroupDefinitionManager Is Nothing AndAlso Me.ReferenceIndexProperty.Value <> UnspecifiedGroupDefinitionIndex Then
                If Me.ReferenceManagementEnabledProperty.Value Then
                    'We switched from index value management to manager value management.
                    Me.GroupDefinitionManager.AcquireGroupDefinition(Me.GroupDefinitionType, Me.ReferenceIndexProperty.Value, Me)
                Else
                    'We switched from manager value management to index value management.
                    Me.GroupDefinitionManager.ReleaseGroupDefinition(Me.GroupDefinitionType, Me.ReferenceIndexProperty.Value, Me)
                End If
            End If

            Me.UpdateGroupDefinitionIndexCustomEnumProviderAttribute()
        End Sub

        Private Sub UpdateGroupDefinitionIndexCustomEnumProviderAttribute()
            ' The choice list is marked refreshable only in managed mode with a manager present.
            Dim refreshPossible As Boolean = Me.ReferenceManagementEnabledProperty.Value AndAlso (Not Me.GroupDefinitionManager Is Nothing)

            Me.ReferenceIndexProperty.AddAttribute(New CustomEnumProviderAttribute(SmartSenseGroupDefinitionHolder.GroupDefinitionQueryEnumerationMethod, False, refreshPossible))
        End Sub

#End Region


    End Class

End Namespace
