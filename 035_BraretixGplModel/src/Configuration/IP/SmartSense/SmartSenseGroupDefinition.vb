' Models a SmartSense group definition that becomes live only once it is attached to a manager
' with a device platform. SetGroupDefinitionManager attaches it and releases ownership held under
' a previous manager. SetupGroupDefinition then runs a one-time setup that takes ownership and
' picks up the common resource's value manager. Changes to the users collection become
' UserAdded/UserRemoved events, which are also forwarded to the manager. The configuration CRC is
' taken over the definition's XML form while a scope monitor flags the computation. Auto values
' created for holders are recorded with their index and CRC so they can be handed back for
' removal.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Base of the group definitions (lights, sunblinds) held by a <see cref="SmartSenseGroupDefinitionManager"/>.
    ''' A definition is known by its type and index, keeps its users, and records the auto values it
    ''' creates for the value holders of its groups, so they can be removed again.
    ''' </summary>
    <Serializable>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(SmartSenseGroupDefinitionXmlWriter))>
    Public MustInherit Class SmartSenseGroupDefinition

        Inherits SmartSenseComponentEntity
        Implements ISmartSenseValueHolderContainer
        Implements ISmartSenseConfigurationCrcDataProvider

#Region "Properties"

        ''' <summary>
        ''' Serialized under the XML element name Index, and changed afterwards only through
        ''' ChangeIndex, which stores the new value as given.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("Index")>
        Private m_Index As Integer
        Public ReadOnly Property Index As Integer
            Get
                Return m_Index
            End Get
        End Property

        ''' <summary>
        ''' Set by TakeOwnership and cleared by ReleaseOwnership, so the WithEvents handlers below
        ''' follow whichever manager is current. A deserialized definition has none until it takes
        ''' ownership again.
        ''' </summary>
        <NonSerialized>
        Private WithEvents m_ValueManager As SmartSenseValueManager
        Public ReadOnly Property ValueManager As SmartSenseValueManager
            Get
                Return m_ValueManager
            End Get
        End Property

        ''' <summary>
        ''' Nothing after deserialization until SetGroupDefinitionManager is called. Every use below
        ''' goes through ?., so a detached definition skips the manager's work instead of throwing.
        ''' </summary>
        <NonSerialized>
        Private m_GroupDefinitionManager As SmartSenseGroupDefinitionManager
        Public ReadOnly Property GroupDefinitionManager As SmartSenseGroupDefinitionManager
            Get
                Return m_GroupDefinitionManager
            End Get
        End Property

        ''' <summary>
        ''' Not serialized and recreated in both constructors. Its Inserted and Removed events drive
        ''' UserAdded and UserRemoved.
        ''' </summary>
        <NonSerialized>
        Private WithEvents m_Users As SmartSenseGroupDefinitionUserCollection
        Public ReadOnly Property Users As SmartSenseGroupDefinitionUserCollection
            Get
                Return m_Users
            End Get
        End Property

        ''' <summary>
        ''' Guards SetupGroupDefinition so it runs once per instance. It is not serialized, so a
        ''' deserialized definition can be set up again.
        ''' </summary>
        <NonSerialized>
        Private m_Initialized As Boolean

        ''' <summary>
        ''' Created in both constructors because it is not serialized. It marks when
        ''' GetConfigurationCrcData is writing XML.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataXmlWrittingMonitor As ConcurrentExecutionScopeMonitor

        ''' <summary>
        ''' Lets code that runs during the XML write tell whether that write is part of a CRC
        ''' computation.
        ''' </summary>
        Public ReadOnly Property IsComputingConfigurationCrcData As Boolean Implements ISmartSenseConfigurationCrcDataProvider.IsComputingConfigurationCrcData
            Get
                Return m_ConfigurationDataXmlWrittingMonitor.CurrentlyWithinScope
            End Get
        End Property

        ''' <summary>
        ''' Associates value holders with the auto values created for them.
        ''' </summary>
        <NonSerialized()>
        Private m_ValueHolderAutoValueRegistrationInfos As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)
        ''' <summary>
        ''' The dictionary is created lazily because the field is not serialized and neither
        ''' constructor creates it, so this property never returns Nothing.
        ''' </summary>
        Protected ReadOnly Property ValueHolderAutoValueRegistrationInfos As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)
            Get
                If (Me.m_ValueHolderAutoValueRegistrationInfos Is Nothing) Then
                    Me.m_ValueHolderAutoValueRegistrationInfos = New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)
                End If
                Return Me.m_ValueHolderAutoValueRegistrationInfos
            End Get
        End Property

#End Region

#Region "Events"

        Public Event UserAdded(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionUserAddedEventArgs)
        Public Event UserRemoved(ByVal sender As Object, ByVal e As SmartSenseGroupDefinitionUserRemovedEventArgs)

#End Region

#Region "Initialization"

        ''' <summary>
        ''' The definition starts with an empty name, then saves the default name as its committed
        ''' value. GetDefaultName is overridable and is called from this constructor, so an override
        ''' runs before the derived class's own field initializers and constructor body.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(String.Empty)

            m_Index = index
            m_Users = New SmartSenseGroupDefinitionUserCollection(Me)
            m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor()
            Me.Name.Value = GetDefaultName()
            Me.Name.Save()
        End Sub

        ''' <summary>
        ''' Restores serialized state through the base, then recreates the users collection and the
        ''' scope monitor. The manager, the value manager and the auto-value records stay unset.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                          ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            m_Users = New SmartSenseGroupDefinitionUserCollection(Me)
            m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Runs the setup again, which has an effect only if setup has not happened yet and the
        ''' manager now has a device platform.
        ''' </summary>
        Public Overridable Sub ChangeDevicePlatform(ByVal newPlatform As Platform)
            SetupGroupDefinition()
        End Sub

        ''' <summary>
        ''' Runs once, after a manager with a device platform is attached.
        ''' </summary>
        Public Sub SetupGroupDefinition()
            ' Example: with a manager whose DevicePlatform is Nothing, the call does nothing and
            ' m_Initialized stays False. A call made after the platform is set then runs the
            ' setup.
            If Not m_Initialized AndAlso GroupDefinitionManager?.DevicePlatform IsNot Nothing Then
                ' The flag is set before the setup runs, so a re-entrant call during setup does
                ' not run it twice.
                m_Initialized = True
                InternalSetupGroupDefinition()
            End If
        End Sub

        Protected Overridable Sub InternalSetupGroupDefinition()
            ' Taking ownership also picks up the value manager; the definition is then saved.
            TakeOwnership()
            Save()
        End Sub

        Public Sub SetGroupDefinitionManager(ByVal manager As SmartSenseGroupDefinitionManager, ByVal setupGroupDefinition As Boolean)
            If m_GroupDefinitionManager IsNot manager Then
                ' Ownership under the old manager is released only when ownership management is
                ' enabled. Passing the same manager skips this block, but setup can still be
                ' requested.
                If m_GroupDefinitionManager IsNot Nothing AndAlso OwnershipManagementEnabled Then
                    ReleaseOwnership()
                End If

                m_GroupDefinitionManager = manager
            End If

            If setupGroupDefinition Then
                Me.SetupGroupDefinition()
            End If
        End Sub

        Public Sub ChangeIndex(ByVal newIndex As Integer)
            m_Index = newIndex
        End Sub

        Protected Overrides Sub TakeOwnership()
            MyBase.TakeOwnership()
            ' If there is no manager or no common resource, the value manager stays Nothing.
            m_ValueManager = GroupDefinitionManager?.CommonResource?.ValueManager
        End Sub

        Protected Overrides Sub ReleaseOwnership()
            MyBase.ReleaseOwnership()
            m_ValueManager = Nothing
        End Sub

        Public Overrides Function GetCommonResource() As SmartSenseCommonResource
            Return GroupDefinitionManager?.CommonResource
        End Function

        Protected Overridable Function GetDefaultName() As String
            Return "Group Definition"
        End Function

        ''' <summary>
        ''' Gets the type of the groups this definition holds.
        ''' </summary>
        Public MustOverride Function GetGroupType() As Type

        ''' <summary>
        ''' Gets the groups this definition holds.
        ''' </summary>
        Public MustOverride Function GetGroups() As List(Of SmartSenseGroup)

        ''' <summary>
        ''' Gets the value holders of the groups with the value each one currently refers to.
        ''' </summary>
        Protected Overridable Function GetGroupsValueHolderValues() As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseValue)
            Return New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseValue)
        End Function

        Protected Overridable Sub UpdateConfigurationAttributes()
            ' Nothing to do by default.
        End Sub

        Protected Overridable Sub OnValueUserAdded(ByVal sender As Object, ByVal e As SmartSenseValueUserAddedEventArgs) Handles m_ValueManager.ValueUserAdded
            ' Nothing to do
        End Sub

        Protected Overridable Sub OnValueUserRemoved(ByVal sender As Object, ByVal e As SmartSenseValueUserRemovedEventArgs) Handles m_ValueManager.ValueUserRemoved
            ' Nothing to do
        End Sub

        Private Sub m_Users_OnInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ISmartSenseGroupDefinitionUser)) Handles m_Users.Inserted
            ' The third argument is True when this insertion took the collection from empty to a
            ' single user.
            OnUserAdded(New SmartSenseGroupDefinitionUserAddedEventArgs(Me, e.Element, m_Users.Count = 1))
        End Sub

        Private Sub m_Users_OnRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ISmartSenseGroupDefinitionUser)) Handles m_Users.Removed
            ' The third argument is True when this removal left no users.
            OnUserRemoved(New SmartSenseGroupDefinitionUserRemovedEventArgs(Me, e.Element, m_Users.Count = 0))
        End Sub

        Protected Overridable Sub OnUserAdded(ByVal e As SmartSenseGroupDefinitionUserAddedEventArgs)
            ' Local subscribers are notified first, then the manager if one is attached.
            RaiseEvent UserAdded(Me, e)
            GroupDefinitionManager?.NotifyGroupDefinitionUserAdded(e)
        End Sub

        Protected Overridable Sub OnUserRemoved(ByVal e As SmartSenseGroupDefinitionUserRemovedEventArgs)
            RaiseEvent UserRemoved(Me, e)
            GroupDefinitionManager?.NotifyGroupDefinitionUserRemoved(e)
        End Sub

        Public Function GetValueHolders(ByVal includeIndirect As Boolean) As List(Of SmartSenseValueHolder) Implements ISmartSenseValueHolderContainer.GetValueHolders
            ' Collects the value holders found among this object's property containers through the
            ' helper and returns them as a new list.
            Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseValueHolder)(Me, True).ToList()
        End Function

        Public Function GetConfigurationCrcData() As String Implements ISmartSenseConfigurationCrcDataProvider.GetConfigurationCrcData
            ' The Using scope ends even on an exception, so IsComputingConfigurationCrcData
            ' reports True only while the document is being written.
            Using New ConcurrentExecutionScope(m_ConfigurationDataXmlWrittingMonitor)
                Dim document As New System.Xml.XmlDocument()
                ' The CRC data is this definition's own XML form, so any change to what gets
                ' written changes the CRC.
                ObjectXmlHelper.WriteToXmlNode(Me, document)

                Return document.InnerXml
            End Using
        End Function

        ''' <summary>
        ''' Computes a CRC32 over the UTF-8 bytes of the configuration XML.
        ''' </summary>
        Public Function ComputeConfigurationCrc() As UInteger
            ' The UTF-8 bytes of that XML are hashed, so identical XML always gives the same CRC.
            Dim binaryData As Byte() = System.Text.Encoding.UTF8.GetBytes(GetConfigurationCrcData())

            Dim crc32 As New Braretix.Shared.Encryption.CRC32()
            Dim hash As Byte() = crc32.ComputeHash(binaryData)

            ' BinaryConverter turns the hash bytes into the UInteger result, and its byte order
            ' decides the value.
            Return BinaryConverter.ToUInt32(hash)
        End Function

        Public Overrides Function ToString() As String
            Return Name.Value
        End Function

#End Region

#Region "Auto Values"

        ''' <summary>
        ''' Returns -1 for a Nothing holder or for a holder without a recorded auto value.
        ''' </summary>
        Protected Function GetValueHolderAutoValueRegistrationInfosIndex(valueHolder As SmartSenseEntityValueHolder) As Integer
            If valueHolder Is Nothing OrElse Not Me.ValueHolderAutoValueRegistrationInfos.ContainsKey(valueHolder) Then
                Return -1
            End If
            Return Me.ValueHolderAutoValueRegistrationInfos(valueHolder).ValueIndex
        End Function

        ''' <summary>
        ''' Returns Nothing in the same cases, so callers can tell a missing record apart from any
        ''' real CRC.
        ''' </summary>
        Protected Function GetValueHolderAutoValueRegistrationInfosCrc(valueHolder As SmartSenseEntityValueHolder) As UInteger?
            If valueHolder Is Nothing OrElse Not Me.ValueHolderAutoValueRegistrationInfos.ContainsKey(valueHolder) Then
                Return Nothing
            End If
            Return Me.ValueHolderAutoValueRegistrationInfos(valueHolder).ValueCrc
        End Function

        ''' <summary>
        ''' Creates a value through the holder, gives it a unique name, points the holder at it and
        ''' records it as this holder's auto value.
        ''' </summary>
        Protected Sub CreateAndRegisterAutoValue(valueName As String, valueHolder As SmartSenseValueHolder)
            Dim autoValue = valueHolder.CreateValue()
            ' A holder that creates no value leaves everything unchanged and records nothing.
            If autoValue Is Nothing Then
                Return
            End If

            ' The holder's value manager must be set here, because it is dereferenced to make the
            ' name unique among existing values.
            autoValue.Name.Value = valueHolder.ValueManager.GetUniqueValueName(valueName)
            autoValue.Save()

            ' The holder is pointed at the new value by index and saved before the registration is
            ' recorded.
            valueHolder.ReferenceIndexProperty.Value = autoValue.Index
            valueHolder.Save()

            Dim entityValueHolder = TryCast(valueHolder, SmartSenseEntityValueHolder)
            If entityValueHolder IsNot Nothing Then
                ' Only entity value holders are recorded, and an earlier record for the same
                ' holder is replaced. The CRC is taken right after creation, so it describes the
                ' value as created.
                Me.ValueHolderAutoValueRegistrationInfos(entityValueHolder) = New SmartSenseAutoValueRegistrationInfo(autoValue.Index, autoValue.ComputeConfigurationCrc())
            End If
        End Sub

        ''' <summary>
        ''' Drops the holder's registration and removes the value when nothing uses it and it is
        ''' still as created.
        ''' </summary>
        Protected Function TryRemoveAndUnregisterAutoValue(valueIndex As Integer, valueHolder As SmartSenseValueHolder) As Boolean
            If valueHolder Is Nothing Then
                Return False
            End If

            Dim entityValueHolder = TryCast(valueHolder, SmartSenseEntityValueHolder)
            ' The CRC is read before the record is removed, and it is Nothing for a holder without
            ' a record.
            Dim crc = Me.GetValueHolderAutoValueRegistrationInfosCrc(entityValueHolder)
            If entityValueHolder IsNot Nothing Then
                ' The record is dropped even when the value is then kept or the holder has no
                ' value manager.
                Me.ValueHolderAutoValueRegistrationInfos.Remove(entityValueHolder)
            End If

            If valueHolder.ValueManager Is Nothing Then
                Return False
            End If

            ' The value manager decides whether the value is removed, given its index and the
            ' recorded CRC or Nothing.
            Return valueHolder.ValueManager.TryRemoveAutoValueIfUnused(valueIndex, crc)
        End Function

#End Region

    End Class

End Namespace
