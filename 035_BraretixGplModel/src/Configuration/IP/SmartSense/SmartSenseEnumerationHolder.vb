' Links a configuration component to one project enumeration through a persisted full key, and
' keeps a display name and an XML copy of that enumeration in step with it. RefreshEnumeration is
' the central path: it registers the key with the smart sense enumeration manager, looks the
' enumeration up, copies its name and serialized XML, and subscribes to the manager that owns it.
' Manager events and edits of the key both lead back to RefreshEnumeration, and a batch update is
' collapsed into a single refresh when it finishes. Nothing happens until the holder sits under an
' owner that supplies a resource manager with a project.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
    <Serializable()>
    Public Class SmartSenseEnumerationHolder
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' Set while a key change is being handled, so that property writes made during that
        ''' handling are not handled again by OnPropertyChanged.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Records that at least one add, change or remove event arrived while the sending manager
        ''' was in a batch update. It is cleared when a batch starts and read when the batch
        ''' finishes.
        ''' </summary>
        <NonSerialized()>
        Private m_BatchUpdateOccurs As Boolean = False

        ''' <summary>
        ''' The manager whose events this holder listens to. It is not serialized, so after
        ''' deserialization it is Nothing and no handlers are attached until RefreshEnumeration runs
        ''' again.
        ''' </summary>
        <NonSerialized()>
        Private m_EnumerationManager As IEnumerationManager

#Region "Properties"

        <Browsable(False)>
        <SerializableProperty(False)>
        <Operational(False)>
        <XmlVisible(False)>
        Public Overloads Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' The only one of the three properties without SerializableProperty(False), so it is the
        ''' persisted link; AcquireEnumeration rebuilds the name and XML from it.
        ''' </summary>
        <Browsable(False)>
        <Category("Configuration"), DefaultValue("")>
        Public ReadOnly Property EnumerationFullKey As GenericProperty(Of String)
            Get
                Return Properties("EnumerationFullKey")
            End Get
        End Property

        ''' <summary>
        ''' Checked by OnValidateEnumeration, which rejects any value while the full key is empty
        ''' and a project is reachable.
        ''' </summary>
        <Category("Configuration"), DisplayName("Enumeration"), DefaultValue("")>
        <CustomValidator("OnValidateEnumeration")>
        <SerializableProperty(False)>
        <Cancellable(False)>
        Public ReadOnly Property EnumerationName As GenericProperty(Of String)
            Get
                Return Properties("EnumerationName")
            End Get
        End Property

        <Browsable(False), DefaultValue("")>
        <SerializableProperty(False)>
        <Cancellable(False)>
        <SearchableProperty(False)>
        Public ReadOnly Property EnumerationXml As GenericProperty(Of String)
            Get
                Return Properties("EnumerationXml")
            End Get
        End Property

        Protected Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(value As Boolean)
                m_ManualChange = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing when no resource manager is found, which makes GetEnumeration,
        ''' RefreshEnumeration and validation do nothing.
        ''' </summary>
        Private ReadOnly Property Project As Project
            Get
                Return Me.ResourceManager?.Project
            End Get
        End Property

        Private ReadOnly Property ResourceManager As ResourceManager
            Get
                ' Walks up the ownership chain to the nearest owner implementing
                ' IResourceManagerProvider; returns Nothing while the holder has no such owner.
                Return Me.NearestOwner(Of IResourceManagerProvider)()?.ResourceManager
            End Get
        End Property

#End Region

#Region "Construction"

        Public Sub New()

        End Sub

        Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Component"

        ''' <summary>
        ''' Registers the three string properties under the exact names that the property getters
        ''' look up, so those names must match.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of String)(Me, "EnumerationFullKey"))
            AddProperty(New GenericProperty(Of String)(Me, "EnumerationName"))
            AddProperty(New GenericProperty(Of String)(Me, "EnumerationXml"))

            ' Make sure the enumeration name and xml definition will not be cleared if 
            ' the enumaration full key is not found when instantiating a clone of an instance.
            ' (If a clone for a smart sense configuration is created, the enumerations of the
            ' destination project manager will be populated including those from the source project,
            ' thus the keys of the enumerations in the destination project manager will be the same
            ' as those in the smart sense configuration of source project; If a clone for project,
            ' all enumerations in new create project does not contain those from the source project)
            EnumerationName.KeepDefaultOnClone = True

            Save()
        End Sub

        ''' <summary>
        ''' Resolves the stored key against whatever project is reachable at call time; it does
        ''' nothing while no owner with a project exists.
        ''' </summary>
        Public Overridable Sub SetupComponent()
            Me.RefreshEnumeration()
        End Sub

        ''' <summary>
        ''' Returns Nothing without a project; otherwise EnumerationHelper looks up the stored full
        ''' key, and that lookup may also return Nothing.
        ''' </summary>
        Public Function GetEnumeration() As Enumeration
            If (Project Is Nothing) Then Return Nothing
            Return EnumerationHelper.GetEnumeration(Project, EnumerationFullKey.Value)
        End Function

        Private Sub SetEnumerationManager(enumerationManager As IEnumerationManager)
            ' The identity check keeps the same manager from being subscribed twice, which would
            ' run every handler twice.
            If (Me.m_EnumerationManager Is enumerationManager) Then Return

            Dim previousManager = Me.m_EnumerationManager
            Me.m_EnumerationManager = enumerationManager
            OnEnumerationManagerChanged(previousManager, enumerationManager)
        End Sub

        ''' <summary>
        ''' Handlers come off the old manager before they go onto the new one, so at most one
        ''' manager drives this holder. Either side may be Nothing, as when the key is cleared.
        ''' </summary>
        Protected Overridable Sub OnEnumerationManagerChanged(oldEnumerationManager As IEnumerationManager, newEnumerationManager As IEnumerationManager)
            If (oldEnumerationManager IsNot Nothing) Then
                UnregisterEnumerationManagerEventHandlers(oldEnumerationManager)
            End If

            If (newEnumerationManager IsNot Nothing) Then
                RegisterEnumerationManagerEventHandlers(newEnumerationManager)
            End If
        End Sub

        ''' <summary>
        ''' Subscribes only to the event groups the manager implements; a manager that implements
        ''' neither interface is stored but raises nothing here.
        ''' </summary>
        Private Sub RegisterEnumerationManagerEventHandlers(enumerationManager As IEnumerationManager)

            If (TypeOf enumerationManager Is IBatchUpdatable) Then
                AddHandler CType(enumerationManager, IBatchUpdatable).BatchUpdateStarted, AddressOf OnEnumerationManagerBatchUpdateStarted
                AddHandler CType(enumerationManager, IBatchUpdatable).BatchUpdateFinished, AddressOf OnEnumerationManagerBatchUpdateFinished
            End If

            If (TypeOf enumerationManager Is INotifyEnumerationsChanged) Then
                AddHandler CType(enumerationManager, INotifyEnumerationsChanged).EnumerationAdded, AddressOf OnEnumerationAdded
                AddHandler CType(enumerationManager, INotifyEnumerationsChanged).EnumerationChanged, AddressOf OnEnumerationChanged
                AddHandler CType(enumerationManager, INotifyEnumerationsChanged).EnumerationRemoved, AddressOf OnEnumerationRemoved
            End If

        End Sub

        Private Sub UnregisterEnumerationManagerEventHandlers(enumerationManager As IEnumerationManager)

            If (TypeOf enumerationManager Is IBatchUpdatable) Then
                RemoveHandler CType(enumerationManager, IBatchUpdatable).BatchUpdateStarted, AddressOf OnEnumerationManagerBatchUpdateStarted
                RemoveHandler CType(enumerationManager, IBatchUpdatable).BatchUpdateFinished, AddressOf OnEnumerationManagerBatchUpdateFinished
            End If

            If (TypeOf enumerationManager Is INotifyEnumerationsChanged) Then
                RemoveHandler CType(enumerationManager, INotifyEnumerationsChanged).EnumerationAdded, AddressOf OnEnumerationAdded
                RemoveHandler CType(enumerationManager, INotifyEnumerationsChanged).EnumerationChanged, AddressOf OnEnumerationChanged
                RemoveHandler CType(enumerationManager, INotifyEnumerationsChanged).EnumerationRemoved, AddressOf OnEnumerationRemoved
            End If

        End Sub

        Protected Overridable Sub OnEnumerationAdded(sender As Object, e As EnumerationEventArgs)

            ' During a batch the event is only noted, whatever enumeration it concerns, and the
            ' refresh waits for OnEnumerationManagerBatchUpdateFinished.
            If (TypeOf sender Is IBatchUpdatable AndAlso CType(sender, IBatchUpdatable).InUpdate) Then
                m_BatchUpdateOccurs = True
            Else
                ' Outside a batch, only events for this holder's own enumeration matter: the
                ' manager key and the enumeration key are combined into a full key and compared
                ' with the stored one.
                If (EnumerationFullKey.Value = EnumerationHelper.GetEnumerationFullKey(e.Enumeration.ManagerKey, e.Enumeration.Key)) Then
                    Me.RefreshEnumeration()
                End If
            End If

        End Sub

        Protected Overridable Sub OnEnumerationChanged(sender As Object, e As EnumerationEventArgs)

            If (TypeOf sender Is IBatchUpdatable AndAlso CType(sender, IBatchUpdatable).InUpdate) Then
                m_BatchUpdateOccurs = True
            Else
                If (EnumerationFullKey.Value = EnumerationHelper.GetEnumerationFullKey(e.Enumeration.ManagerKey, e.Enumeration.Key)) Then
                    Me.RefreshEnumeration()
                End If
            End If

        End Sub

        Protected Overridable Sub OnEnumerationRemoved(sender As Object, e As EnumerationEventArgs)

            If (TypeOf sender Is IBatchUpdatable AndAlso CType(sender, IBatchUpdatable).InUpdate) Then
                m_BatchUpdateOccurs = True
            Else
                ' For a removed enumeration the refresh finds nothing under the key, so
                ' AcquireEnumeration clears the key, the name and the XML.
                If (EnumerationFullKey.Value = EnumerationHelper.GetEnumerationFullKey(e.Enumeration.ManagerKey, e.Enumeration.Key)) Then
                    Me.RefreshEnumeration()
                End If
            End If

        End Sub

        Protected Overridable Sub OnEnumerationManagerBatchUpdateStarted(sender As Object, e As EventArgs)

            ' Starting a batch discards any earlier flag, so only events inside this batch count.
            m_BatchUpdateOccurs = False

        End Sub

        Protected Overridable Sub OnEnumerationManagerBatchUpdateFinished(sender As Object, e As EventArgs)

            ' Example: three enumerations added during one batch set the flag three times but
            ' cause one RefreshEnumeration here, and a batch with no events causes none.
            If (m_BatchUpdateOccurs) Then
                m_BatchUpdateOccurs = False
                Me.RefreshEnumeration()
            End If

        End Sub

        ''' <summary>
        ''' Reaches the smart sense manager through the common resource of the current resource
        ''' manager; returns Nothing when no common resource comes back.
        ''' </summary>
        Private Function GetSmartSenseEnumerationManager() As SmartSenseEnumerationManager
            Dim smartsenseCommonResource = Global.Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseCommonResource.GetSmartSenseCommonResource(ResourceManager)
            If (smartsenseCommonResource Is Nothing) Then Return Nothing
            Return smartsenseCommonResource.EnumerationManager
        End Function

        ''' <summary>
        ''' Makes sure the smart sense manager has an entry for the stored key. It does nothing for
        ''' an empty key, a missing manager or a key already present, so repeated refreshes add no
        ''' duplicates.
        ''' </summary>
        Private Sub RegisterSmartSenseEnumeration()

            If (String.IsNullOrEmpty(EnumerationFullKey.Value)) Then Return
            Dim smartsenseEnumerationManager = GetSmartSenseEnumerationManager()
            If (smartsenseEnumerationManager Is Nothing) Then Return

            If (smartsenseEnumerationManager.EnumerationExists(EnumerationFullKey.Value)) Then
                Return
            End If

            smartsenseEnumerationManager.AddEnumeration(EnumerationFullKey.Value)

        End Sub

        ''' <summary>
        ''' Skips writes made while a change is already being handled, writes that leave the value
        ''' equal (for example an empty key set to empty again), and writes during deserialization.
        ''' </summary>
        Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If Me.ManualChange Then Return False
            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then Return False
            If Me.InDeserializationProcess Then Return False
            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

            If (Me.ShouldHandleChange(e)) Then
                ' Set before handling, so that writes made by the refresh, such as clearing an
                ' unknown key, are not handled a second time; Finally resets it even if the
                ' refresh throws.
                Me.ManualChange = True
                Try
                    ' Only a change of EnumerationFullKey triggers work, because the name and XML
                    ' are outputs of the refresh.
                    Select Case (e.Property Is Me.EnumerationFullKey)
                        Case True
                            Me.OnEnumerationFullKeyChange(e)
                        Case False
                            '  Do nothing
                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)

        End Sub

        Private Sub OnEnumerationFullKeyChange(e As PropertyValueChangedEventArgs)

            Me.RefreshEnumeration()

        End Sub

        Public Sub RefreshEnumeration()
            If (Project Is Nothing) Then Return
            Me.RegisterSmartSenseEnumeration()
            Me.AcquireEnumeration()
        End Sub

        Private Sub AcquireEnumeration()

            ' An empty key detaches from any manager and clears the name and XML, which leaves the
            ' holder unset.
            If (String.IsNullOrEmpty(EnumerationFullKey.Value)) Then
                Me.SetEnumerationManager(Nothing)
                Me.SetEnumerationName(String.Empty)
                Me.SetEnumerationXml(String.Empty)
                Return
            End If

            Dim enumeration = Me.GetEnumeration()
            If (enumeration Is Nothing) Then
                ' Enumeration does not exist
                ' Set Enumeration Full Key property value to Empty, otherwise it will be invalid
                EnumerationFullKey.Value = String.Empty
                ' With the key now empty, this call takes the empty-key branch, so an unknown key
                ' ends with no manager subscription and an empty name and XML.
                Me.AcquireEnumeration()
                Return
            End If

            ' Subscribes to the manager that owns the enumeration found, so later add, change or
            ' remove events for it reach this holder.
            Me.SetEnumerationManager(EnumerationHelper.GetEnumerationManager(Project, enumeration.ManagerKey))
            Me.SetEnumerationName(enumeration.Name)
            Me.SetEnumerationXml(enumeration.GetSerializationXml())

        End Sub

        Private Sub SetEnumerationName(enumerationName As String)
            ' OnValidateEnumeration throws whenever a project is reachable and the key is empty,
            ' which is exactly the state when the name is being cleared.
            If (String.IsNullOrEmpty(enumerationName)) Then
                '  Remove the custom validator to avoid any exception in BeginEdit
                '  (Exception: Specified enumerations don't exist)
                Me.EnumerationName.RemoveAttribute(Of CustomValidatorAttribute)()
                Me.EnumerationName.Value = enumerationName
                '  Reset the custom validator
                Me.EnumerationName.AddAttribute(New CustomValidatorAttribute(AddressOf OnValidateEnumeration))
            Else
                Me.EnumerationName.Value = enumerationName
            End If
        End Sub

        Private Sub SetEnumerationXml(enumerationXml As String)
            Me.EnumerationXml.Value = enumerationXml
        End Sub

        Private Function OnValidateEnumeration(prop As ObjectProperty, value As Object) As Object
            If (Me.Project Is Nothing) Then Return value
            If (String.IsNullOrEmpty(EnumerationFullKey.Value)) Then
                Throw New ArgumentException("Enumeration can't be empty.")
            End If

            Return value
        End Function

#End Region

    End Class
End Namespace
