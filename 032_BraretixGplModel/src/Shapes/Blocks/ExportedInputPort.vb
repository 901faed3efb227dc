' Models an exported input port whose connection rule (automatic, optional with a fallback value,
' or mandatory) decides whether it must be linked and what default value it supplies.
' ConnectionType and OptionalValue together rebuild the non-serialized default value, both in
' their setters and again in SetObjectData, so those two stored values are its only persisted
' source. On user-customizable composite blocks the port listens to its block's incoming-link list
' and to the source block of its current incoming link. It copies that source port's format
' whenever a link arrives or the format changes. Handler wiring is redone whenever the owning
' block changes and, for deserialized ports, only in a callback registered with the
' deserialization context.
Imports System.ComponentModel
Imports System.Configuration
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Collections.Generic
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.ComponentModel
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks
    <Serializable>
    Public Class ExportedInputPort
        Inherits ExportedPort

        ''' <summary>
        ''' The one field here not marked NonSerialized, stored under the element name given by the
        ''' attribute; it changes only through ChangePriority.
        ''' </summary>
        <XmlElementName("Pri")>
        Private m_Priority As Integer

        ''' <summary>
        ''' Never stored: the ConnectionType setter, the OptionalValue setter and SetObjectData
        ''' rebuild it from m_OptionalValue when the type is Optional, and the ConnectionType setter
        ''' clears it for any other type; the DefaultValue setter can still assign it directly.
        ''' </summary>
        <NonSerialized()>
        Private m_DefaultValue As DefaultValueInfo

        <NonSerialized()>
        Private m_CanUseDefaultValue As Boolean = False

        ''' <summary>
        ''' Created on first read of Configuration; HasConfiguration reports whether that has
        ''' happened yet.
        ''' </summary>
        <NonSerialized()>
        Private m_Configuration As InputPortConfiguration

        <NonSerialized()>
        Private m_ConnectionType As ExportedInputConnectionType

        ''' <summary>
        ''' Kept as Single and widened with CDbl whenever a DefaultValueInfo is built from it.
        ''' </summary>
        <NonSerialized()>
        Private m_OptionalValue As Single

        Public Overrides ReadOnly Property Priority() As Integer
            Get
                Return m_Priority
            End Get
        End Property

        Public Overrides Property InitialValue() As Double
            Get
                Return 0
            End Get
            Set(ByVal value As Double)
            End Set
        End Property

        Public Overrides ReadOnly Property MustBeConnected() As Boolean
            Get
                ' Checks run in order and the first match wins: a base requirement or a Mandatory
                ' type gives True; an active default value then gives False; otherwise the port
                ' must be linked if any link leaving it ends on an ExportedOutputPort or on a port
                ' that itself must be connected. An Automatic port with no outgoing links
                ' therefore returns False.
                If MyBase.MustBeConnected OrElse Me.ConnectionType = ExportedInputConnectionType.Mandatory Then Return True
                If m_DefaultValue IsNot Nothing AndAlso m_DefaultValue.IsActive() Then Return False
                For Each link As Link In Me.GetOutgoingLinks()
                    If TypeOf link.ToPort Is ExportedOutputPort Then
                        Return True
                    End If
                    If link.ToPort.MustBeConnected Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        Public Overrides Property Format() As PortFormat
            Get
                ' The format mirrors the source port of the incoming link when there is one, and
                ' the setter writes to that source port as well as to this port's own format, so
                ' both ends stay equal; with no incoming link only the base format is used.
                Dim link As Link = Me.GetIncomingLink()
                If link IsNot Nothing Then
                    Return link.FromPort.Format
                End If
                Return MyBase.Format
            End Get
            Set(ByVal value As PortFormat)
                Dim link As Link = Me.GetIncomingLink()
                If link IsNot Nothing Then
                    link.FromPort.Format = value
                End If
                MyBase.Format = value
            End Set
        End Property

        Public Overrides Property DefaultValue() As DefaultValueInfo
            Get
                Return m_DefaultValue
            End Get
            Set(ByVal value As DefaultValueInfo)
                m_DefaultValue = value
            End Set
        End Property

        <DCCategory("General_CategoryAttribute_Design")>
        <Description("The type of connection to allow on the port. Automatic lets the system determine whether the port has to be linked, Optional allows the port to be disconnected and use OptionalValue instead and Mandatory forces the port to be linked.")>
        <RefreshProperties(RefreshProperties.All), DefaultValue(GetType(ExportedInputConnectionType), "Automatic")>
        Public Property ConnectionType() As ExportedInputConnectionType
            Get
                Return m_ConnectionType
            End Get
            Set(ByVal value As ExportedInputConnectionType)
                m_ConnectionType = value
                ' Switching to Optional builds a fresh default from the current OptionalValue; any
                ' other type drops the default, which lets MustBeConnected fall through to its
                ' link checks.
                If m_ConnectionType = ExportedInputConnectionType.Optional Then
                    m_DefaultValue = New DefaultValueInfo(CDbl(m_OptionalValue))
                Else
                    m_DefaultValue = Nothing
                End If
                ' The block is told the port's current visibility after every change of connection
                ' type, even when Visible itself did not change.
                If Block IsNot Nothing Then
                    Me.Block.NotifyPortVisibilityChanged(Me, CType(IIf(Me.Visible, PortVisibilityChange.PortShown, PortVisibilityChange.PortHidden), PortVisibilityChange))
                End If
            End Set
        End Property

        <DCCategory("General_CategoryAttribute_Design")>
        <Description("The value to use when the port is disconnected and ConnectionType is set to Optional."),
        DynamicReadOnly("IsOptionalValueReadOnly"), DefaultValue(0.0F), TypeConverter(GetType(SingleValueConverter))>
        Public Property OptionalValue() As Single
            Get
                Return m_OptionalValue
            End Get
            Set(ByVal value As Single)
                ' When the port sits in a block whose project has a device platform, the value is
                ' replaced by whatever that platform's ValidateValue returns; detached ports, such
                ' as fresh clones, keep the raw value.
                If Me.Block IsNot Nothing AndAlso Me.Block.Project IsNot Nothing AndAlso Me.Block.Project.DevicePlatform IsNot Nothing Then
                    value = Me.Block.Project.DevicePlatform.ValidateValue(value)
                End If
                m_OptionalValue = value
                ' The default is refreshed only for Optional ports; for other types the value is
                ' just stored and used if the type later switches to Optional.
                If Me.ConnectionType = ExportedInputConnectionType.Optional Then
                    m_DefaultValue = New DefaultValueInfo(CDbl(m_OptionalValue))
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property Configuration() As PortConfiguration
            Get
                If m_Configuration Is Nothing Then
                    m_Configuration = New InputPortConfiguration(Me)
                End If
                Return m_Configuration
            End Get
        End Property

        Sub New(ByVal block As Block, ByVal name As String, ByVal type As PortType)
            MyBase.New(block, name, type)
            ' Unlike the deserialization constructor, this one attaches handlers at once.
            m_ConnectionType = ExportedInputConnectionType.Automatic
            Me.AddEventHandlers()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Handler wiring and format sync are deferred to the callback registered with the
            ' deserialization context rather than run here; with any other context this
            ' constructor attaches no handlers.
            If TypeOf context.Context Is DeserializationStreamingContext Then
                DirectCast(context.Context, DeserializationStreamingContext).RegisterDeserializationProcessCompletedCallback(New Action(Of DeserializationStreamingContext)(AddressOf OnDeserializationProcessCompleted))
            End If
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub New()
            ' Builds a detached numeric port with no block, so no handlers are attached.
            MyBase.New(Nothing, "ExportedInputPort", PortType.Numeric)
            m_ConnectionType = ExportedInputConnectionType.Automatic
        End Sub

        Private Sub AddEventHandlers()
            ' Only ports of user-customizable composite blocks track format changes. Besides the
            ' link-list events, it subscribes to the source block of a link that is already
            ' present, because no Inserted event will be raised for that link.
            If Me.Block IsNot Nothing AndAlso TypeOf Me.Block Is CompositeBlock AndAlso DirectCast(Me.Block, CompositeBlock).UserCustomizable Then
                AddHandler Me.Block.IncomingLinks.Inserted, AddressOf OnBlockIncomingLinkCreated
                AddHandler Me.Block.IncomingLinks.Removed, AddressOf OnBlockIncomingLinkRemoved
                Dim link As Link = Me.GetIncomingLink()
                If link IsNot Nothing Then
                    AddHandler link.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
                End If
            End If
        End Sub

        Private Sub RemoveEventHandlers()
            ' Mirrors AddEventHandlers under the same condition, so it must run while Block still
            ' refers to the block the handlers were attached to.
            If Me.Block IsNot Nothing AndAlso TypeOf Me.Block Is CompositeBlock AndAlso DirectCast(Me.Block, CompositeBlock).UserCustomizable Then
                Dim link As Link = Me.GetIncomingLink()
                If link IsNot Nothing Then
                    RemoveHandler link.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
                End If
                RemoveHandler Me.Block.IncomingLinks.Inserted, AddressOf OnBlockIncomingLinkCreated
                RemoveHandler Me.Block.IncomingLinks.Removed, AddressOf OnBlockIncomingLinkRemoved
            End If
        End Sub

        Protected Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            ' Once deserialization has completed, the port attaches its handlers and takes the
            ' format of its incoming link's source, as OnBlockIncomingLinkCreated does for a link
            ' added later.
            Me.AddEventHandlers()

            Dim link As Link = Me.GetIncomingLink()
            If link IsNot Nothing Then
                Me.SetFormatFromIncomingBlockPortFormat(link.FromPort)
            End If
        End Sub

        '''<summary>
        '''Returns the list of links that comes out of this port.
        '''</summary>
        Public Overrides Function GetOutgoingLinks() As LinkCollection
            ' Filters the block's outgoing links to those starting at this port; the result is a
            ' new collection, empty when the port has no block.
            Dim links As New LinkCollection()
            If Me.Block IsNot Nothing Then
                For Each link As Link In Me.Block.OutgoingLinks
                    If link.FromPort Is Me Then
                        links.Add(link)
                    End If
                Next
            End If
            Return links
        End Function

        '''<summary>
        '''Returns the link attached to this port
        '''</summary>
        '''<returns>If an incoming LINK attached to The Input port is found, it is returned
        ''' otherwise, a NULL is returned.</returns> 
        Public Overrides Function GetIncomingLink() As Link
            ' Returns the first link in the block's incoming list that ends on this port, so at
            ' most one incoming link is ever reported.
            If Me.Block IsNot Nothing Then
                For Each link As Link In Me.Block.IncomingLinks
                    If link.ToPort Is Me Then
                        Return link
                    End If
                Next
            End If
            Return Nothing
        End Function

        Friend Overrides Sub SetBlock(ByVal block As Block)
            ' Handlers are detached from the old block before the switch and attached to the new
            ' one after; skipping the first step would leave the old block's events calling into
            ' this port.
            Me.RemoveEventHandlers()

            MyBase.SetBlock(block)

            Me.AddEventHandlers()
        End Sub

        Friend Sub ChangePriority(ByVal priority As Integer)
            m_Priority = priority
        End Sub

        Public Overrides Sub Remove()
            ' A port with no block is left as is; otherwise its handlers are detached before it
            ' leaves the block's InputPorts.
            If Me.Block IsNot Nothing Then
                Me.RemoveEventHandlers()
                Me.Block.InputPorts.Remove(Me)
            End If
        End Sub

        Public Overrides Function HasExternalConnections() As Boolean
            Return Me.IsConnectedAsInput()
        End Function

        Public Overrides Function CanUseDefaultValue() As Boolean
            Return m_CanUseDefaultValue
        End Function

        Public Overrides Function CopyTo(ByVal block As Block) As IPort
            ' Only composite blocks can receive a copy; any other target yields Nothing. The copy
            ' gets a name unique among the target's input ports, and its OptionalValue passes
            ' through the setter, so the target's device platform validates it. Setting
            ' ConnectionType and then OptionalValue leaves an Optional copy with a default built
            ' from the copied value.
            Dim targetBlock As CompositeBlock = TryCast(block, CompositeBlock)
            If targetBlock Is Nothing Then Return Nothing
            Dim name As String = targetBlock.InputPorts.GetUniquePortName(Me.Name)
            Dim exportedInputPort As ExportedInputPort = targetBlock.CreateExportedInput(name, Me.Type, Me.Location)
            exportedInputPort.Width = Me.Width
            exportedInputPort.ConnectionType = Me.ConnectionType
            exportedInputPort.OptionalValue = Me.OptionalValue
            Return exportedInputPort
        End Function

        Public Overrides Function Clone() As IPort
            ' The clone has no block, so its Format setter only sets its own format and no
            ' handlers are attached. Because ConnectionType and OptionalValue are assigned last,
            ' their setters decide the clone's final default value.
            Dim clonedPort As New ExportedInputPort(Nothing, Me.Name, Me.Type)
            If Me.Format IsNot Nothing Then
                clonedPort.Format = Me.Format.Clone()
            End If
            If Me.DefaultValue IsNot Nothing Then
                clonedPort.DefaultValue = Me.DefaultValue.Clone()
            End If
            clonedPort.Bounds = New Rectangle(Me.Bounds.Location, Me.Bounds.Size)
            clonedPort.SetIsPrimary(Me.IsPrimary)
            clonedPort.SetMustBeConnected(Me.MustBeConnected)
            clonedPort.SetProgramOnly(Me.ProgramOnly)
            clonedPort.Visible = Me.Visible
            clonedPort.ConnectionType = Me.ConnectionType
            clonedPort.OptionalValue = Me.OptionalValue
            Return clonedPort
        End Function

        Public Overrides Function HasConfiguration() As Boolean
            Return Me.m_Configuration IsNot Nothing
        End Function

        Public Overrides Function IsNameAlreadyInUse(ByVal name As String) As Boolean
            ' Without a block no name clashes. A port found under the name counts as a clash only
            ' if it is a different port, so keeping the current name is allowed.
            If Me.Block Is Nothing Then
                Return False
            Else
                Dim port As ExportedInputPort = DirectCast(Me.Block.InputPorts.Item(name), ExportedInputPort)
                Return port IsNot Nothing AndAlso port IsNot Me
            End If
        End Function

        Private Sub OnBlockIncomingLinkCreated(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
            ' The event is raised for every link added to the block, so only links ending on this
            ' port are handled: the port subscribes to the new source block's format changes and
            ' copies its format at once.
            If e.Element.ToPort Is Me AndAlso TypeOf Me.Block Is CompositeBlock AndAlso DirectCast(Me.Block, CompositeBlock).UserCustomizable Then
                AddHandler e.Element.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
                Me.SetFormatFromIncomingBlockPortFormat(e.Element.FromPort)
            End If
        End Sub

        Private Sub OnBlockIncomingLinkRemoved(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
            If e.Element.ToPort Is Me AndAlso TypeOf Me.Block Is CompositeBlock AndAlso DirectCast(Me.Block, CompositeBlock).UserCustomizable Then
                RemoveHandler e.Element.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
            End If
        End Sub

        Private Sub OnIncomingBlockPortFormatChanged(ByVal sender As Object, ByVal e As PortFormatChangedEventArgs)
            ' The event may concern any port of the source block;
            ' SetFormatFromIncomingBlockPortFormat checks that it is this port's actual source
            ' before copying.
            If TypeOf Me.Block Is CompositeBlock AndAlso DirectCast(Me.Block, CompositeBlock).UserCustomizable Then
                SetFormatFromIncomingBlockPortFormat(e.Port)
            End If
        End Sub

        Private Sub SetFormatFromIncomingBlockPortFormat(fromPort As IPort)
            Dim incomingLink As Link = Me.GetIncomingLink()
            ' Copies the format only when fromPort is the source of the current incoming link and
            ' the block is still a user-customizable composite, so events from a block that no
            ' longer feeds this port change nothing.
            If incomingLink IsNot Nothing AndAlso incomingLink.FromPort Is fromPort AndAlso TypeOf Me.Block Is CompositeBlock AndAlso DirectCast(Me.Block, CompositeBlock).UserCustomizable Then
                Me.Format = fromPort.Format
            End If
        End Sub

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            ' DefaultValue is not written; SetObjectData rebuilds it from these two values.
            info.AddValue("CT", CInt(m_ConnectionType))
            info.AddValue("OV", m_OptionalValue)
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)

            ' A missing connection type falls back to Automatic. The optional value is read as a
            ' string and parsed, and the field is left as is when the lookup reports failure.
            SerializationTools.TryGetElementInSerializationInfo(info, "CT", m_ConnectionType, ExportedInputConnectionType.Automatic)
            Dim s As String = String.Empty
            If SerializationTools.TryGetElementInSerializationInfo(info, "OV", s, 0.0F) Then
                m_OptionalValue = CSng(NumberTools.ParseDouble(s))
            End If

            ' Rebuilds the non-serialized default the same way the ConnectionType setter does, but
            ' without notifying the block.
            If ConnectionType = ExportedInputConnectionType.Optional Then
                m_DefaultValue = New DefaultValueInfo(CDbl(OptionalValue))
            End If
        End Sub

        Private Function IsOptionalValueReadOnly() As Boolean
            ' The DynamicReadOnly attribute on OptionalValue names this method, so that property
            ' is editable only while ConnectionType is Optional.
            Return Me.ConnectionType <> ExportedInputConnectionType.Optional
        End Function

        Public Overrides Function IsConnectedPhysically() As Boolean
            Return IsConnectedPhysicallyAsInput(True)
        End Function
        Public Function IsConnectedPhysicallyAsInput(considerDefaultValueAsPhysicalLink As Boolean) As Boolean
            ' With the flag set, an Optional port counts as connected even with no link. Otherwise
            ' the incoming link decides: a link from another ExportedInputPort is followed
            ' recursively, always with the flag set, and any other source counts as connected. For
            ' example, if an unlinked Optional port A feeds port B,
            ' B.IsConnectedPhysicallyAsInput(False) returns True through A.
            If considerDefaultValueAsPhysicalLink AndAlso Me.ConnectionType = ExportedInputConnectionType.Optional Then Return True
            Dim incomingLink As Link = GetIncomingLink()
            If incomingLink Is Nothing Then Return False
            If TypeOf incomingLink.FromPort Is ExportedInputPort Then
                Return DirectCast(incomingLink.FromPort, ExportedInputPort).IsConnectedPhysicallyAsInput(True)
            End If
            Return True
        End Function
    End Class
End Namespace
