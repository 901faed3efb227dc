Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks

    ''' <summary>
    ''' Specifies a block shape.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class Block
        Inherits Shape
        Implements IResourceUser

#Region "Actual port collection"

        ''' <summary>
        ''' Holds the input ports for this block.
        ''' </summary>
        <NonSerialized()> _
        Private m_InputPorts As PortCollection

        ''' <summary>
        ''' Holds the output ports for this block.
        ''' </summary>
        <NonSerialized()> _
        Private m_OutputPorts As PortCollection

#End Region

        ''' <summary>
        ''' Holds the incoming link information of this block.
        ''' </summary>
        <NonSerialized()> _
        Private m_IncomingLinks As LinkCollection

        ''' <summary>
        ''' Holds the outgoing links informatino of this block.
        ''' </summary>
        <NonSerialized()> _
        Private m_OutgoingLinks As LinkCollection

        ''' <summary>
        ''' Visibility strings loaded for a dynamic I/O block before its ports exist; Nothing means
        ''' none is pending. AssignResources applies and clears them.
        ''' </summary>
        <NonSerialized()> _
        Private m_TemporaryInputVisibility As String

        <NonSerialized()> _
        Private m_TemporaryOutputVisibility As String

        ''' <summary>
        ''' Represents the state of some of type or property of the block (CV pin state, format, etc.) at the time of the last 
        ''' processing of a device platform change. This is only set while such a change is in progress and is set back to
        ''' null the moment all affect property are properly mapped after a build and all relevant affectation is performed.
        ''' </summary>
        <NonSerialized()> _
        Protected m_BlockState As BlockState

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Links, formats and visibility are not read here but in OnAfterDeserialization.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Friend Overrides Sub SetDocument(ByVal document As IDrawingDocument)
            MyBase.SetDocument(document)

            ' Blocks that convert measurements take the project's measurement system each time
            ' they are placed in a document that has a project.
            If Me.Project IsNot Nothing AndAlso TypeOf Me Is IMeasurementConvertible Then
                DirectCast(Me, IMeasurementConvertible).MeasurementSystem = Me.Project.MeasurementSystem
            End If
        End Sub

#Region "Blocks linking"

        ''' <summary>
        ''' Gets a collection of input ports.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property InputPorts() As PortCollection
            Get
                If m_InputPorts Is Nothing Then
                    'Create the collection if necessary.
                    m_InputPorts = New PortCollection()
                End If

                Return m_InputPorts
            End Get
        End Property

        ''' <summary>
        ''' Gets a collection of output ports.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property OutputPorts() As PortCollection
            Get
                If m_OutputPorts Is Nothing Then
                    'Create the collection if necessary.
                    m_OutputPorts = New PortCollection()
                End If

                Return m_OutputPorts
            End Get
        End Property

        ''' <summary>
        ''' Gets the incoming links.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property IncomingLinks() As LinkCollection
            Get
                If m_IncomingLinks Is Nothing Then
                    'Create the collection if necessary.
                    m_IncomingLinks = New LinkCollection()

                    ' Handlers are attached only when the collection is created here. The field is
                    ' not serialized, so OnAfterDeserialization wires a replaced collection
                    ' itself.
                    AddHandler m_IncomingLinks.Inserted, AddressOf Me.IncomingLinks_Created
                    AddHandler m_IncomingLinks.Removed, AddressOf Me.IncomingLink_Removed
                End If

                Return m_IncomingLinks
            End Get
        End Property

        ''' <summary>
        ''' Gets the outgoing links.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property OutgoingLinks() As LinkCollection
            Get
                If m_OutgoingLinks Is Nothing Then
                    'Create the collection if necessary.
                    m_OutgoingLinks = New LinkCollection()

                    AddHandler m_OutgoingLinks.Inserted, AddressOf Me.OnOutgoingLinkInserted
                    AddHandler m_OutgoingLinks.Removed, AddressOf Me.OnOutgoingLinkRemoved
                    ' Removing lets OnLinkRemoving cancel a removal before it happens.
                    AddHandler m_OutgoingLinks.Removing, AddressOf Me.OnOutgoingLinkRemoving
                End If

                Return m_OutgoingLinks
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that specifies if this block is a root block or not.
        ''' </summary>
        ''' <value>A boolean.</value>
        <Browsable(False)> _
        Public Overridable ReadOnly Property IsRoot() As Boolean
            Get
                ' Reads the field, not the getter, so asking does not create the collection and
                ' attach handlers. Only physical input connections count, so a block fed only by
                ' other links is still a root.
                Return m_IncomingLinks Is Nothing OrElse m_IncomingLinks.NumberOfPhysicalInputConnections = 0
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that specifies if this block is an end point block or not.
        ''' </summary>
        <Browsable(False)> _
        Public Overridable ReadOnly Property IsEndPoint() As Boolean
            Get
                ' Unlike IsRoot, any outgoing link counts here, physical or not.
                Return m_OutgoingLinks Is Nothing OrElse m_OutgoingLinks.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates if the connections being made within this block are valid.
        ''' </summary>
        ''' <value>There are valid connections if all required ports are physically connected.</value>
        <Browsable(False)> _
        Public ReadOnly Property IsConnectionsValid() As Boolean
            Get
                ' Only ports flagged MustBeConnected are checked, so a block with none is always
                ' valid.
                For Each inputPort As IInputPort In Me.InputPorts
                    If (inputPort.MustBeConnected AndAlso Not inputPort.IsConnected()) Then
                        Return False
                    End If
                Next

                For Each outputPort As IOutputPort In Me.OutputPorts
                    If (outputPort.MustBeConnected AndAlso Not outputPort.IsConnected()) Then
                        Return False
                    End If
                Next

                'All requires ports are connected.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that specifies if an automatic debug point can be generated for this block.
        ''' </summary>
        <Browsable(False)> _
        Public Overridable Property CanGenerateAutomaticDebugPoint() As Boolean
            Get
                ' Inside a composite block the composite's answer is used. The setter ignores its
                ' value.
                If TypeOf Me.Document Is CompositeBlock Then
                    Return DirectCast(Me.Document, CompositeBlock).CanGenerateAutomaticDebugPoint
                Else
                    Return True
                End If
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Gets the full name path of this block.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides ReadOnly Property NamePath() As String
            Get
                ' Nested blocks chain their parents' paths, e.g. "Main/Sub/Block1". A block
                ' without a document has an empty path.
                If TypeOf Me.Document Is CompositeBlock Then
                    Return DirectCast(Me.Document, CompositeBlock).NamePath & "/" & Me.Name
                ElseIf Me.Document Is Nothing Then
                    Return String.Empty
                Else
                    Return Me.Document.Name & "/" & Me.Name
                End If
            End Get
        End Property

        <DCDescription("Block_Width_DescriptionAttribute")> _
        <Browsable(True)> _
        <DCCategory("General_CategoryAttribute_Layout")> _
        Public Overrides Property Width() As Integer
            Get
                Return MyBase.Width
            End Get
            Set(ByVal value As Integer)
                MyBase.Width = value
            End Set
        End Property

        <Browsable(False)> _
        Public Overrides Property Size() As Size
            Get
                Return MyBase.Size
            End Get
            Set(ByVal value As Size)
                MyBase.Size = value
            End Set
        End Property

        Public Overrides Property Bounds() As Rectangle
            Get
                Return MyBase.Bounds
            End Get
            Set(ByVal value As Rectangle)
                ' Width must lie between 24 and 1000, both included; height is not checked here.
                If value.Width < 24 OrElse value.Width > 1000 Then
                    Throw New ArgumentException(String.Format(My.Resources.Model_Strings.Shape_Bounds_WidthError, 24, 1000))
                End If

                MyBase.Bounds = value
            End Set
        End Property

        ''' <summary>
        ''' Gets a value that specifies if this block requires at least one connection.
        ''' </summary>
        <Browsable(False)> _
        Public Overridable ReadOnly Property RequiresAtLeastOneConnection() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Creates a link between two blocks.
        ''' </summary>
        ''' <param name="fromPort">The output port from which the link is created.</param>
        ''' <param name="toPort">The input port from which the link is destined.</param>
        ''' <returns>True if the link is properly created, false otherwise.</returns>
        Public Shared Function CreateLink(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort) As Boolean
            Return CreateLink(fromPort, toPort, LinkCreationOptions.Default)
        End Function

        ''' <summary>
        ''' Creates a link between two ports taken from port collections (Option Strict On callers).
        ''' </summary>
        Public Shared Function CreateLink(ByVal fromPort As IPort, ByVal toPort As IPort) As Boolean
            Return CreateLink(DirectCast(fromPort, IOutputPort), DirectCast(toPort, IInputPort), LinkCreationOptions.Default)
        End Function

        ''' <summary>
        ''' Creates a link between two blocks.
        ''' </summary>
        ''' <param name="fromPort">The output port from which the link is created.</param>
        ''' <param name="toPort">The input port from which the link is destined.</param>
        ''' <param name="options">Defines some overridables acception rules.</param>
        ''' <returns>True if the link is properly created, false otherwise.</returns>
        Public Shared Function CreateLink(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort, ByVal options As LinkCreationOptions) As Boolean
            ' With either port missing nothing is validated and no link is made.
            If (fromPort Is Nothing OrElse toPort Is Nothing) Then
                Return False
            End If

            ' Both ends must accept. The source block checks the output side, and the destination
            ' block checks the input side, including whether the input is already taken.
            If (fromPort.Block.CanLinkTo(fromPort, toPort, options) AndAlso toPort.Block.CanLinkFrom(fromPort, toPort, options)) Then
                '- linking from the red side of a bmt : visible
                '- linking from the black side of a bmt only when redside needed or when linking on redside
                'Force to be visible when just linked.
                If TypeOf fromPort IsNot ExportedInputPort Then
                    ' An ordinary output port always becomes visible when linked. An exported
                    ' input port is shown only when the target must be connected or is itself an
                    ' exported output port.
                    fromPort.Visible = True
                Else
                    If TypeOf fromPort Is ExportedInputPort Then

                        If toPort.MustBeConnected OrElse TypeOf toPort Is ExportedOutputPort Then
                            fromPort.Visible = True
                        End If
                    End If
                End If

                ' The destination input is always shown.
                toPort.Visible = True

                ' The incoming side is registered before the outgoing side. Each block raises
                ' LinkCreating on its own, so a cancelling handler affects only that block's list,
                ' and the result stays True once validation passed.
                Dim newLink As New Link(fromPort, toPort)

                'Inform the destination block.
                toPort.Block.CreateIncomingLink(newLink)

                'Inform the from block.
                fromPort.Block.CreateOutgoingLink(newLink)

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Creates an outgoing link from this block.
        ''' </summary>
        ''' <param name="link"></param>
        Protected Overridable Sub CreateOutgoingLink(ByVal link As Link)
            'Call the event handler.
            Dim e As New LinkCreatingEventArgs(link)
            RaiseEvent LinkCreating(Me, e)

            'Did it pass?
            If Not (e.Cancel) Then
                ' Same lock that InternalGetFurthestBlock holds while iterating this list.
                SyncLock OutgoingLinks

                    'Add the link to the output links.
                    OutgoingLinks.Add(link)
                End SyncLock
            End If
        End Sub

        ''' <summary>
        ''' Creates an incoming link from this block.
        ''' </summary>
        ''' <param name="link"></param>
        Protected Overridable Sub CreateIncomingLink(ByVal link As Link)
            'Call the event handler.
            Dim e As New LinkCreatingEventArgs(link)
            RaiseEvent LinkCreating(Me, e)

            'Did it pass?
            If Not (e.Cancel) Then
                'Link The port to this block.
                Me.IncomingLinks.Add(link)
            End If
        End Sub

        ''' <summary>
        ''' Clears any links to the block, only keeps links to root input and output port.
        ''' </summary>
        ''' <remarks>This is not done through the link-port communication channel because other operation in progress might
        ''' thread unsafe otherwise. This method should probably be called only when the project lock is already held.</remarks>
        Friend Sub ClearLinks()
            'Trigger link deletion for link to this block.
            'Keep the links related to bmt
            For i As Integer = Me.IncomingLinks.Count - 1 To 0 Step -1
                ' Counting down keeps the unvisited indexes valid if Delete takes the link out of
                ' this list. Links on exported ports are kept.
                If Not (TypeOf (Me.IncomingLinks(i).ToPort) Is ExportedOutputPort) Then
                    Me.IncomingLinks(i).Delete()
                End If
            Next

            ' Same rule for outgoing links: exported input ports keep theirs.
            For i As Integer = Me.OutgoingLinks.Count - 1 To 0 Step -1
                If Not (TypeOf (Me.OutgoingLinks(i).FromPort) Is ExportedInputPort) Then
                    Me.OutgoingLinks(i).Delete()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes the shape from the document.
        ''' This injects inverse command to delete all links.
        ''' </summary>
        Public Overrides Sub Remove(ByVal undoCommand As CompositeCommand)
            'Add the inverse command to the composite command.
            If (undoCommand IsNot Nothing) Then
                ' Only links whose end lies on this block are recorded, and links on exported
                ' ports are skipped, as in ClearLinks.
                For Each currentLink As Link In Me.IncomingLinks
                    'Add the inverse command to the composite command.
                    If (currentLink.ToPort.Block Is Me AndAlso Not (TypeOf currentLink.ToPort Is ExportedOutputPort)) Then
                        undoCommand.Commands.Add(New Commands.DeleteLink(currentLink))
                    End If
                Next

                'Generate the remove commands for each outgoing link.
                For Each currentLink As Link In Me.OutgoingLinks
                    'Add the inverse command to the composite command.
                    If (currentLink.FromPort.Block Is Me AndAlso Not (TypeOf currentLink.FromPort Is ExportedInputPort)) Then
                        undoCommand.Commands.Add(New Commands.DeleteLink(currentLink))
                    End If
                Next
            End If

            'Perform the remove
            MyBase.Remove(undoCommand)
        End Sub

        ''' <summary>
        ''' Specifies if this block can link from a given input port.
        ''' </summary>
        ''' <param name="fromPort"></param>
        ''' <param name="toPort"></param>
        ''' <param name="options">Defines overridable accepption rules.</param>
        ''' <returns>True if it can be linked.</returns>
        Public Overridable Function CanLinkFrom(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort, ByVal options As LinkCreationOptions) As Boolean

            'Check accepted link options.
            If ((fromPort.ProgramOnly AndAlso Not options.AllowLinkFromProgramOnlyPort) OrElse _
                (toPort.ProgramOnly AndAlso Not options.AllowLinkToProgramOnlyPort)) Then
                Return False
            End If

            'Does this link already exist.
            If (Me.IncomingLinks.Contains(fromPort, toPort)) Then
                Return False
            End If

            'Is the port from this block.
            If (Not Me.InputPorts.Contains(toPort)) Then
                Return False
            End If

            'Is it already connected?
            If (toPort.IsConnected()) Then
                Return False
            End If

            ' Reached only for a free input of this block, so a link made through here never gives
            ' an input a second link.
            Return True
        End Function

        ''' <summary>
        ''' Specifies if this object can link to a given pin.
        ''' </summary>
        ''' <param name="fromPort"></param>
        ''' <param name="toPort"></param>
        ''' <param name="options">Defines overridables acceptation rules.</param>
        ''' <returns>True if it can be linked.</returns>
        Public Overridable Function CanLinkTo(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort, ByVal options As LinkCreationOptions) As Boolean
            'Check accepted link options.
            If ((fromPort.ProgramOnly AndAlso Not options.AllowLinkFromProgramOnlyPort) OrElse _
                (toPort.ProgramOnly AndAlso Not options.AllowLinkToProgramOnlyPort)) Then
                Return False
            End If

            'Does this link already exist.
            If (Me.OutgoingLinks.Contains(fromPort, toPort)) Then
                Return False
            End If

            'Is the port from this block.
            If (Not Me.OutputPorts.Contains(fromPort)) Then
                Return False
            End If

            ' No connected check on the output side, so one output may feed several inputs.
            Return True
        End Function

        ''' <summary>
        ''' Notifies on creation of incoming links.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub IncomingLinks_Created(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
            Me.OnIncomingLinkCreated(New LinkCreatedEventArgs(e.Element))
        End Sub

        ''' <summary>
        ''' Notifies on removal of incoming links.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub IncomingLink_Removed(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
            Me.OnIncomingLinkRemoved(New LinkRemovedEventArgs(e.Element))
        End Sub

        Protected Overridable Sub OnIncomingLinkCreated(ByVal e As LinkCreatedEventArgs)
        End Sub

        Protected Overridable Sub OnIncomingLinkRemoved(ByVal e As LinkRemovedEventArgs)
        End Sub

        Private Sub OnOutgoingLinkInserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
            Me.OnLinkCreated(New LinkCreatedEventArgs(e.Element))
        End Sub

        Private Sub OnOutgoingLinkRemoving(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of Link))
            Dim e1 As New LinkRemovingEventArgs(e.Element)

            Me.OnLinkRemoving(e1)
            ' The flag is copied back so a LinkRemoving handler can stop the collection from
            ' removing the link.
            e.Cancel = e1.Cancel
        End Sub

        Private Sub OnOutgoingLinkRemoved(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
            Me.OnLinkRemoved(New LinkRemovedEventArgs(e.Element))
        End Sub

        ''' <summary>
        ''' Raised when an incoming link is first created for this block.
        ''' </summary>
        Public Event LinkCreating(ByVal sender As Object, ByVal e As LinkCreatingEventArgs)

        ''' <summary>
        ''' Raised when a link is created in the outgoing links collection.
        ''' </summary>
        Public Event LinkCreated(ByVal sender As Object, ByVal e As LinkCreatedEventArgs)

        ''' <summary>
        ''' Raised when a link is about to be removed from the outgoing links collection.
        ''' </summary>
        Public Event LinkRemoving(ByVal sender As Object, ByVal e As LinkRemovingEventArgs)

        ''' <summary>
        ''' Raised when a link has been removed from the outgoing links collection.
        ''' </summary>
        Public Event LinkRemoved(ByVal sender As Object, ByVal e As LinkRemovedEventArgs)

        ''' <summary>
        ''' Notifies that incoming link were first created.
        ''' </summary>
        ''' <param name="link"></param>
        ''' <remarks>This is used after block is deserialized to measure each block level within the network.</remarks>
        Friend Sub NotifyIncomingLinkDeserialized(ByVal link As Link)
            Me.OnIncomingLinkCreated(New LinkCreatedEventArgs(link))
        End Sub

        ''' <summary>
        ''' Notifies that outgoing link were first created.
        ''' </summary>
        ''' <param name="link"></param>
        ''' <remarks>This is used after block is deserialized to measure each block level within the network.</remarks>
        Friend Sub NotifyOutgoingLinkDeserialized(ByVal link As Link)
            Me.OnLinkCreated(New LinkCreatedEventArgs(link))
        End Sub

        ''' <summary>
        ''' Raises the <see cref="LinkCreating"/> event.
        ''' </summary>
        Protected Overridable Sub OnLinkCreating(ByVal e As LinkCreatingEventArgs)
            RaiseEvent LinkCreating(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="LinkCreated"/> event.
        ''' </summary>
        Protected Overridable Sub OnLinkCreated(ByVal e As LinkCreatedEventArgs)
            ' The project is told after this block's own LinkCreated listeners.
            RaiseEvent LinkCreated(Me, e)

            If Me.Project IsNot Nothing Then
                Me.Project.OnLinkCreated(e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the <see cref="LinkRemoving"/> event.
        ''' </summary>
        Protected Overridable Sub OnLinkRemoving(ByVal e As LinkRemovingEventArgs)
            RaiseEvent LinkRemoving(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="LinkRemoved"/> event.
        ''' </summary>
        Protected Overridable Sub OnLinkRemoved(ByVal e As LinkRemovedEventArgs)
            ' Own listeners and then the project hear of the removal before any port is hidden.
            RaiseEvent LinkRemoved(Me, e)

            If Me.Project IsNot Nothing Then
                Me.Project.OnLinkRemoved(e)
            End If

            ' When either end of the removed link is program-only, the ToPort is reported hidden.
            ' That deletes its remaining physical links and raises PortsChanged. In the first case
            ' this block reports it, in the second the ToPort's block does.
            If (e.Link.FromPort IsNot Nothing AndAlso e.Link.FromPort.ProgramOnly) Then
                Me.NotifyPortVisibilityChanged(e.Link.ToPort, PortVisibilityChange.PortHidden)
            End If
            If (e.Link.ToPort IsNot Nothing AndAlso e.Link.ToPort.ProgramOnly) Then
                e.Link.ToPort.Block.NotifyPortVisibilityChanged(e.Link.ToPort, PortVisibilityChange.PortHidden)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Gets the color used to paint the block.
        ''' </summary>
        ''' <value></value>
        <Browsable(False)> _
        Public Overridable ReadOnly Property Color() As Color
            Get
                Return BlockAppearanceManager.GetBlockColor(Me.Category)
            End Get
        End Property

        ''' <summary>
        ''' Gets the category to which this block belongs to.
        ''' </summary>
        ''' <value></value>
        <Browsable(False)> _
        Public Overridable ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.NotDefined
            End Get
        End Property

        ''' <summary>
        ''' Specifies if this block is user customizable or not.
        ''' </summary>
        ''' <value></value>
        <Browsable(False)> _
        Public Overridable ReadOnly Property UserCustomizable() As Boolean
            Get
                Return False
            End Get
        End Property

#Region "IId Members"

        ''' <inheritdoc cref="IId.Description"/>
        <DCCategory("General_CategoryAttribute")> _
        <DCDescription("Shape_Description_DescriptionAttribute")> _
        <TrackProperty()> _
        Public Overrides Property Description() As String Implements IResourceUser.Description
            Get
                Return MyBase.Description
            End Get
            Set(ByVal value As String)
                MyBase.Description = value
            End Set
        End Property

        ''' <inheritdoc cref="IId.Name"/>
        <DCCategory("General_CategoryAttribute")> _
        <DCDescription("Block_Name_DescriptionAttribute")> _
        <TrackProperty()> _
        Public Overrides Property Name() As String Implements IResourceUser.Name
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Gets extra information on the block.
        ''' </summary>
        ''' <remarks>This can contain enumerations reflecting the status of the block (sunrise / sunset, etc.).</remarks>
        <Browsable(False)> _
        Public Overridable ReadOnly Property ExtraInformation() As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Defines if this block can auto assign it's input port (one to one port)
        ''' priorities.
        ''' </summary>
        <Browsable(False)> _
        Public Overridable ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
            Get
                Return True
            End Get
        End Property

#Region "Port event"

        Public Event PortsChanged(ByVal sender As Object, ByVal e As EventArgs)

        Public Event PortFormatChanged(ByVal sender As Object, ByVal e As PortFormatChangedEventArgs)

        Public Sub NotifyPortsChanged()
            Me.OnPortsChanged(EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnPortsChanged(ByVal e As EventArgs)
            RaiseEvent PortsChanged(Me, e)
        End Sub

        Protected Overridable Sub OnPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
            RaiseEvent PortFormatChanged(Me, e)
        End Sub

        Friend Sub NotifyPortFormatChanged(ByVal port As IPort, ByVal oldFormat As PortFormat, ByVal newFormat As PortFormat)
            Me.OnPortFormatChanged(New PortFormatChangedEventArgs(port, oldFormat, newFormat))
        End Sub

#End Region

        Public Overridable Function GetFurthestBlock() As Block
            Return Me.GetFurthestBlock(Nothing)
        End Function

        ''' <summary>
        ''' Gets the furthest block of this block.
        ''' </summary>
        Public Overridable Function GetFurthestBlock(ByVal knownRoutes As Dictionary(Of Block, Tuple(Of Block, Integer))) As Block

            'Try to find the furthest output block.
            If knownRoutes Is Nothing Then
                ' A fresh dictionary means nothing is cached between calls. Passing the same
                ' dictionary reuses routes, which hold only while the links they were computed
                ' from are unchanged.
                knownRoutes = New Dictionary(Of Block, Tuple(Of Block, Integer))()
            End If
            Return Me.InternalGetFurthestBlock(New List(Of Block), 0, knownRoutes)
        End Function

        ''' <summary>
        ''' Depth-first walk along physical outgoing links that returns the block at the end of the
        ''' longest chain. On entry level is this block's distance from the start. On return it
        ''' holds the distance of the furthest block found. For A→B→C, called on A with level 0, it
        ''' returns C and leaves level at 2.
        ''' </summary>
        Friend Overridable Function InternalGetFurthestBlock(ByVal blocksRead As List(Of Block), ByRef level As Integer, ByVal knownRoutes As Dictionary(Of Block, Tuple(Of Block, Integer))) As Block
            ' Kept apart because every child call overwrites level, and each sibling link must
            ' start again from this block's own depth.
            Dim currentLevel As Integer = level
            Dim furthest As Integer = level
            Dim furthestBlock As Block = Me

            ' knownRoutes stores, for each block, its furthest block and the distance to it
            ' measured from that block. A block shared by several paths is therefore walked once
            ' per dictionary.
            If knownRoutes.ContainsKey(Me) Then
                'Reuse this known route.
                Dim knownRoute As Tuple(Of Block, Integer) = knownRoutes(Me)
                ' The cached distance is relative, so it is added to whatever depth this block was
                ' reached at.
                level += knownRoute.Item2

                Return knownRoute.Item1
            Else
                'Start from the current level.
                'Scan all output link for overall cycle time.
                SyncLock OutgoingLinks
                    For Each currentLink As Link In OutgoingLinks

                        'Process only physical connections.
                        If (currentLink.IsPhysicalConnection) Then

                            'Do not consider a link to a block already visited.
                            'This will cover real cycles.
                            'Moreover, fromport is visited first to avoid fake cycle.
                            If (Not blocksRead.Contains(currentLink.ToPort.Block)) Then
                                'Process the next level.
                                level = currentLevel + 1
                                ' This block is marked visited only while its children are walked.
                                ' A link leading back to it is then skipped and real cycles end.
                                ' The check above tests the next block, not this one.
                                blocksRead.Add(Me)

                                'Find that guy.
                                Dim b As Block = currentLink.ToPort.Block.InternalGetFurthestBlock(blocksRead, level, knownRoutes)

                                'Forget this subnet before next output link is tried.
                                blocksRead.Remove(Me)

                                'Check if the actual level is further than the last one.
                                If (level > furthest) Then
                                    ' Ties keep the earlier block; only a strictly longer chain
                                    ' replaces it.
                                    furthestBlock = b
                                    furthest = level
                                End If
                            End If
                        End If
                    Next
                End SyncLock

                'Set the actual level.
                level = furthest
                ' Stored relative to this block: a furthest level of 5 reached from currentLevel 3
                ' stores 2. A route computed inside a cycle depends on which blocks were visited
                ' at that moment, and later lookups reuse it as stored.
                knownRoutes.Item(Me) = New Tuple(Of Block, Integer)(furthestBlock, furthest - currentLevel)

                Return furthestBlock
            End If
        End Function

        ''' <summary>
        ''' Writes IL and OL (links), IPV and OPV (visibility strings) and OPF (output formats);
        ''' OnAfterDeserialization reads them back.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            'Call the base serialization method.
            MyBase.GetObjectData(info, context)

            ' Empty collections are stored as Nothing, so a block without links loads with no
            ' collection and the getters create one on demand.
            If Me.m_IncomingLinks Is Nothing OrElse Me.m_IncomingLinks.Count = 0 Then
                info.AddValue("IL", Nothing, GetType(Object))
            Else
                info.AddValue("IL", Me.m_IncomingLinks)
            End If

            If Me.m_OutgoingLinks Is Nothing OrElse Me.m_OutgoingLinks.Count = 0 Then
                info.AddValue("OL", Nothing, GetType(Object))
            Else
                info.AddValue("OL", Me.m_OutgoingLinks)
            End If

            'Save port visibility strings.
            '=============================
            info.AddValue("IPV", GetPortVisibilityString(True))
            Dim formatsString As String = String.Empty
            For Each currentPort As IOutputPort In Me.OutputPorts
                If (currentPort.Format IsNot Nothing) Then
                    ' Only ports that have a format are written. A name or text containing a
                    ' double quote will not match the reading pattern.
                    formatsString &= "N=""" & currentPort.Name & """ T=""" & currentPort.Format.GetType().FullName & """ F=""" & currentPort.Format.GetTextToSerialize() & """|"
                End If
            Next
            info.AddValue("OPV", GetPortVisibilityString(False))
            ' OPF is left out when no port has a format; the reader treats the key as optional.
            If (Not String.IsNullOrEmpty(formatsString)) Then
                info.AddValue("OPF", formatsString)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds links, output port formats and port visibility from the keys written by
        ''' GetObjectData. Errors while reading formats or visibility are swallowed, so entries
        ''' after a failing one are not applied.
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
            'The base method is called first to take care of most property serialization.
            MyBase.OnAfterDeserialization(info)

            'Get the links collection.
            Dim links As LinkCollection = DirectCast(info.GetValue("IL", GetType(LinkCollection)), LinkCollection)
            ' Set to True whenever the field was replaced, even by Nothing. The handler wiring
            ' below checks the field for Nothing separately.
            Dim isIncomingLinksNew As Boolean
            If Me.m_IncomingLinks Is Nothing Then
                'No links defined so far. Simply use the one that was de-serialized.
                Me.m_IncomingLinks = links
                isIncomingLinksNew = True
            ElseIf links IsNot Nothing Then
                'Links has already be instantiated. This can happen in case of a copy paste. 
                'Copy the already defined links in the currently deserialized list and assign the 
                'incoming links for this (new iteration) shape to this c collection.
                links.AddRange(Me.m_IncomingLinks)

                'Un-subscribe from the inserted and removed event.
                RemoveHandler m_IncomingLinks.Inserted, AddressOf Me.IncomingLinks_Created
                RemoveHandler m_IncomingLinks.Removed, AddressOf Me.IncomingLink_Removed

                ' From here on the deserialized list, holding both the saved and the existing
                ' links, is the live collection. Handlers are attached to it below.
                Me.m_IncomingLinks = links
                isIncomingLinksNew = True
            End If

            'Do the same for the outgoing links.
            links = DirectCast(info.GetValue("OL", GetType(LinkCollection)), LinkCollection)
            Dim isOutgoingLinksNew As Boolean
            If Me.m_OutgoingLinks Is Nothing Then
                Me.m_OutgoingLinks = links
                isOutgoingLinksNew = True
            ElseIf links IsNot Nothing Then
                links.AddRange(Me.m_OutgoingLinks)

                RemoveHandler m_OutgoingLinks.Inserted, AddressOf Me.OnOutgoingLinkInserted
                RemoveHandler m_OutgoingLinks.Removed, AddressOf Me.OnOutgoingLinkRemoved
                RemoveHandler m_OutgoingLinks.Removing, AddressOf Me.OnOutgoingLinkRemoving

                Me.m_OutgoingLinks = links
                isOutgoingLinksNew = True
            End If

            ' A field still Nothing stays so; the getters create and wire a collection on first
            ' use.
            If (Me.m_IncomingLinks IsNot Nothing) Then
                If isIncomingLinksNew Then
                    AddHandler m_IncomingLinks.Inserted, AddressOf Me.IncomingLinks_Created
                    AddHandler m_IncomingLinks.Removed, AddressOf Me.IncomingLink_Removed
                End If
            End If

            If (Me.m_OutgoingLinks IsNot Nothing) Then
                If isOutgoingLinksNew Then
                    AddHandler m_OutgoingLinks.Inserted, AddressOf Me.OnOutgoingLinkInserted
                    AddHandler m_OutgoingLinks.Removed, AddressOf Me.OnOutgoingLinkRemoved
                    AddHandler m_OutgoingLinks.Removing, AddressOf Me.OnOutgoingLinkRemoving
                End If
            End If

            'Read format serialization.
            Try
                Dim formatsString As String = String.Empty
                If SerializationTools.TryGetElementInSerializationInfo(info, "OPF", formatsString) Then
                    ' Each entry has the form N="Out1" T="Full.Type.Name" F="text"|. The trailing
                    ' | in the pattern is an empty alternative, so Matches also returns
                    ' zero-length matches, and the check below drops them. No value can contain a
                    ' double quote and each must be non-empty, so a format whose serialized text
                    ' is empty is not restored.
                    Dim matches As MatchCollection = Regex.Matches(formatsString, "N\=""(?<PortName>[^""]+)""\s*T\=""(?<Type>[^""]+)""\s*F\=""(?<Format>[^""]+)""|")
                    For Each mat As Match In matches
                        If mat.Success AndAlso Not String.IsNullOrEmpty(mat.Value) Then
                            ApplyFormatToPort(mat)
                        End If
                    Next
                End If
            Catch ex As Exception

                'This should never occur but if the format cannot be created,
                'Don't messup, just reset to null.
            End Try

            'Read the port visibility string.
            Try
                ' A dynamic I/O block has no ports yet at this point. Its visibility strings are
                ' parked and applied by AssignResources once the ports exist. Until then
                ' GetPortVisibilityString returns them unchanged.
                If TypeOf Me Is IDynamicIOBlock AndAlso DirectCast(Me, IDynamicIOBlock).UseDynamicPortCreation Then
                    'Take note of the serialized property.
                    'Those need to be serialized only after the port of a dynamic I/O block have been created. (node and counter for example)
                    m_TemporaryInputVisibility = info.GetString("IPV")
                    m_TemporaryOutputVisibility = info.GetString("OPV")
                Else
                    'The port of the block exists already.
                    Dim portVisibilityString As String = String.Empty
                    If SerializationTools.TryGetElementInSerializationInfo(info, "IPV", portVisibilityString) Then
                        Me.ApplyVisibilityStringToPorts(portVisibilityString, True, False)
                    End If

                    Dim outputVisibilityString As String = String.Empty
                    If SerializationTools.TryGetElementInSerializationInfo(info, "OPV", outputVisibilityString) Then
                        Me.ApplyVisibilityStringToPorts(outputVisibilityString, False, False)
                    End If
                End If
            Catch ex As Exception
                'Swallow in release mode when an exception occurs.
            End Try
        End Sub

        ''' <summary>
        ''' On a dynamic I/O block a saved format may name a port not created yet, so a hidden
        ''' numeric output port is added to carry it. On other blocks a format for an unknown port
        ''' name is dropped.
        ''' </summary>
        Private Sub ApplyFormatToPort(ByVal formatRegexMatch As Match)
            Dim outputFormat As PortFormat = Me.GetPortFormat(formatRegexMatch.Groups("Type").Value, formatRegexMatch.Groups("Format").Value)
            If outputFormat IsNot Nothing Then
                Dim portName As String = formatRegexMatch.Groups("PortName").Value
                Dim outputPort As IOutputPort = DirectCast(Me.OutputPorts(portName), IOutputPort)
                If outputPort Is Nothing AndAlso TypeOf Me Is IDynamicIOBlock AndAlso DirectCast(Me, IDynamicIOBlock).UseDynamicPortCreation Then
                    outputPort = New OutputPort(Me, portName, PortType.Numeric)
                    outputPort.Visible = False
                    Me.OutputPorts.Add(outputPort)
                End If
                If outputPort IsNot Nothing Then
                    outputPort.Format = outputFormat
                End If
            End If
        End Sub

        ''' <summary>
        ''' Chooses the format class from the suffix of the saved type name. The suffixes must match
        ''' the saved names exactly as spelled here.
        ''' </summary>
        Private Function GetPortFormat(ByVal typeString As String, ByVal formatString As String) As PortFormat
            If typeString.EndsWith(".EnumerationFormat") Then
                Dim enumFormat As New EnumFormat() With {.ManagerKey = CustomEnumerations.Lon.DrfEnumerationManager.Instance.ManagerKey}
                ' Expects exactly three parts separated by ';'. The first and third are converted
                ' to integers, and a non-numeric part throws. Any other part count returns the
                ' format with no enumeration key.
                Dim parts As String() = formatString.Split(";"c)
                If parts.Length = 3 Then
                    Dim enu As CustomEnumerations.Enumeration = CustomEnumerations.Lon.DrfEnumerationManager.Instance.GetEnumeration(CType(CInt(parts(0)), Braretix.Network.Data.Lon.Drf.FileScope), New Braretix.Network.Data.Lon.ProgramIdInfo(parts(1)), CInt(parts(2)))
                    If enu IsNot Nothing Then
                        enumFormat.EnumerationKey = enu.Key
                    End If
                End If
                Return enumFormat
            ElseIf typeString.EndsWith(".CustomEnumerationFormat") Then
                Return New EnumFormat() With {.ManagerKey = "CE", .EnumerationKey = formatString}
            ElseIf typeString.EndsWith(".GeneralEnumerationFormat") Then
                Return New EnumFormat() With {.ManagerKey = "GE", .EnumerationKey = formatString}
            ElseIf typeString.EndsWith(".EnginneringUnitsFormat") Then
                Dim format As New EngineeringUnitsFormat()
                format.SetSerializedText(formatString)
                Return format
            Else
                ' Type.GetType with a name that is not assembly-qualified finds only types in the
                ' calling assembly or mscorlib. An unresolved name hands Nothing to
                ' Activator.CreateInstance, which throws. The caller's catch then skips every
                ' format after this one.
                Dim format As PortFormat = DirectCast(Activator.CreateInstance(Type.GetType(typeString)), PortFormat)
                If format IsNot Nothing Then
                    format.SetSerializedText(formatString)
                End If
                Return format
            End If
        End Function

        ''' <summary>
        ''' Formats the port visibility string of this blocks.
        ''' </summary>
        ''' <param name="forInputs"></param>
        ''' <returns></returns>
        Public Function GetPortVisibilityString(ByVal forInputs As Boolean) As String
            Dim value As String = String.Empty

            Dim ports As PortCollection
            If forInputs Then
                ' A parked string from deserialization is returned unchanged. Saving a dynamic I/O
                ' block before its ports exist thus keeps the loaded visibility.
                If m_TemporaryInputVisibility IsNot Nothing Then
                    Return m_TemporaryInputVisibility
                Else
                    ports = Me.InputPorts
                End If
            Else
                If m_TemporaryOutputVisibility IsNot Nothing Then
                    Return m_TemporaryOutputVisibility
                Else
                    ports = Me.OutputPorts
                End If
            End If

            ' Dynamic I/O blocks write name=value pairs, e.g. "In1=1|In2=0|", because their port
            ' set can differ when loaded. Other blocks write values by position, e.g. "1|0|1|".
            If TypeOf Me Is IDynamicIOBlock Then
                For Each currentPort As IPort In ports
                    value &= currentPort.Name & "=" & Convert.ToInt32(currentPort.ConfiguredVisibility) & "|"
                Next
            Else
                For Each currentPort As IPort In ports
                    value &= Convert.ToInt32(currentPort.ConfiguredVisibility) & "|"
                Next
            End If

            Return value
        End Function

        ''' <summary>
        ''' Applies the given visibility string to ports.
        ''' </summary>
        ''' <param name="visibilityString"></param>
        Public Sub ApplyVisibilityStringToPorts(ByVal visibilityString As String, ByVal forInputs As Boolean)
            ' This overload always goes through the Visible setter.
            ApplyVisibilityStringToPorts(visibilityString, forInputs, True)
        End Sub

        ''' <summary>
        ''' Applies the given visibility string to ports.
        ''' </summary>
        ''' <param name="visibilityString"></param>
        Public Sub ApplyVisibilityStringToPorts(ByVal visibilityString As String, ByVal forInputs As Boolean, ByVal notify As Boolean)
            'Parse the visibility string
            Dim ports As PortCollection
            If forInputs Then
                ports = Me.InputPorts
            Else
                ports = Me.OutputPorts
            End If
            ' Empty entries are dropped, so the trailing separator adds no entry.
            Dim propertySets As String() = visibilityString.Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)

            For i As Integer = 0 To propertySets.Length - 1
                Dim properties As String() = propertySets(i).Split(New Char() {"="c}, StringSplitOptions.RemoveEmptyEntries)

                ' Name=value entries apply only to ports found by name; unknown names are skipped.
                ' Any non-zero value means visible, and a non-integer value throws.
                If (properties.Length = 2 AndAlso ports(properties(0)) IsNot Nothing) Then
                    If notify Then
                        DirectCast(ports(properties(0)), Port).Visible = Convert.ToBoolean(Convert.ToInt32(properties(1)))
                    Else
                        DirectCast(ports(properties(0)), Port).FastSetVisible(Convert.ToBoolean(Convert.ToInt32(properties(1))))
                    End If
                ElseIf properties.Length = 1 And ports.Count > i Then
                    ' Positional entries apply to the port at the same index. Entries beyond the
                    ' port count are ignored.
                    Dim val As Integer
                    ' A value that does not parse leaves val at 0, which hides the port.
                    Integer.TryParse(propertySets(i), val)
                    If notify Then
                        DirectCast(ports(i), Port).Visible = Convert.ToBoolean(Convert.ToInt32(val))
                    Else
                        DirectCast(ports(i), Port).FastSetVisible(Convert.ToBoolean(Convert.ToInt32(val)))
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' A removed port loses all its links, while a hidden port loses only its physical ones.
        ''' PortsChanged is raised in every case, even when the port had no links.
        ''' </summary>
        Friend Sub NotifyPortVisibilityChanged(ByVal port As IPort, ByVal change As PortVisibilityChange)
            'Assemble all link associated to that port.
            Dim links As New List(Of Link)()

            'Add the link to the input.
            If (TypeOf port Is IInputPort AndAlso DirectCast(port, IInputPort).IsConnected()) Then
                links.Add(DirectCast(port, IInputPort).GetIncomingLink())
            End If

            If (TypeOf port Is IOutputPort) Then
                links.AddRange(DirectCast(port, IOutputPort).GetOutgoingLinks())
            End If

            For Each currentLink As Link In links
                If (change = PortVisibilityChange.PortRemoved OrElse (change = PortVisibilityChange.PortHidden AndAlso currentLink.IsPhysicalConnection)) Then
                    currentLink.Delete()
                End If
            Next

            'Notify of ports change.
            Me.OnPortsChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Makes this shape aware when he's been added/removed from project or when device platform has changed.
        ''' </summary>
        Protected Overrides Sub OnDocumentChanging(ByVal oldDocument As IDrawingDocument, ByVal newDocument As IDrawingDocument)

            ' Documents that manage their own resources get neither resource handling nor
            ' platform-change subscriptions from the block.
            If (Not (TypeOf (newDocument) Is ISelfResourceManageable)) Then
                ' Release runs before the change because DeassignResources needs the project of
                ' the document being left.
                If (newDocument Is Nothing) Then
                    'Deassign resources.
                    Me.DeassignResources()
                End If
            End If

            ' Handlers move from the old document to the new one, so a block only hears
            ' platform changes of the document it is in.
            If (oldDocument IsNot Nothing) Then
                'Unsubscribe from device platform changes.
                RemoveHandler oldDocument.AfterDevicePlatformChange, AddressOf Me.OnAfterDevicePlatformChanged
                RemoveHandler oldDocument.BeforeDevicePlatformChange, AddressOf Me.OnBeforeDevicePlatformChangeStarts
            End If

            If (newDocument IsNot Nothing AndAlso Not (TypeOf (newDocument) Is ISelfResourceManageable)) Then
                'Subscribe to device platform changes.
                AddHandler newDocument.AfterDevicePlatformChange, AddressOf Me.OnAfterDevicePlatformChanged
                AddHandler newDocument.BeforeDevicePlatformChange, AddressOf Me.OnBeforeDevicePlatformChangeStarts
            End If
        End Sub

        Protected Overrides Sub OnDocumentChanged(ByVal oldDocument As IDrawingDocument, ByVal newDocument As IDrawingDocument)
            MyBase.OnDocumentChanged(oldDocument, newDocument)
            If (TypeOf (newDocument) IsNot ISelfResourceManageable) Then
                ' AssignResources reads Me.Document.Project, so it runs after the base has handled
                ' the change.
                If (newDocument IsNot Nothing) Then

                    'Assign all required resources.
                    Me.AssignResources()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Resources are acquired again after every platform change; AssignResources applies its
        ''' own guards.
        ''' </summary>
        Protected Overrides Sub OnDevicePlatformChanged(ByVal e As System.EventArgs)
            MyBase.OnDevicePlatformChanged(e)

            'Re-assign the resources with the new host device.
            Me.AssignResources()
        End Sub

        Friend Overridable Sub AssignResources()
            ' Nothing happens while the project is deserializing, or when the block has no
            ' document or project. Parked visibility then waits for a later call.
            If Me.Document IsNot Nothing AndAlso Me.Document.Project IsNot Nothing AndAlso Not Document.Project.InDeserializationProcess Then
                'Only apply objects that supports the resource management interface.
                If (TypeOf (Me) Is ISelfResourceManageable) Then
                    If (DirectCast(Me, ISelfResourceManageable).ResourceManagementEnabled) Then
                        'Try to assign all required resources.
                        For Each prop As ShapeProperty In Me.Properties
                            Dim lrp As LimitedResourceProperty = TryCast(prop, LimitedResourceProperty)
                            If (lrp IsNot Nothing) Then
                                'Check if shape must auto assign resource.
                                If (lrp.AutoAssign) Then
                                    'Auto assign a resource.
                                    lrp.AcquireResource()
                                Else
                                    ' Without AutoAssign, only a resource already chosen (index
                                    ' zero or above) is acquired again. A negative index acquires
                                    ' nothing.
                                    If (lrp.ResourceIndex >= 0) Then
                                        lrp.AcquireResource()
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                'Apply the pending port visibility.
                If m_TemporaryInputVisibility IsNot Nothing Then
                    ' Runs for every block, resource-managed or not. Clearing the field makes
                    ' GetPortVisibilityString read the live ports from then on.
                    ApplyVisibilityStringToPorts(m_TemporaryInputVisibility, True, False)
                    m_TemporaryInputVisibility = Nothing
                End If
                If m_TemporaryOutputVisibility IsNot Nothing Then
                    ApplyVisibilityStringToPorts(m_TemporaryOutputVisibility, False, False)
                    m_TemporaryOutputVisibility = Nothing
                End If

                ' Called after resources and parked visibility are applied, so overrides see the
                ' final ports.
                Me.OnResourceAssigned()
            End If
        End Sub

        Friend Overridable Sub DeassignResources()
            ' One call releases everything the project's resource manager holds for this block.
            If (Me.Document IsNot Nothing AndAlso Me.Document.Project IsNot Nothing AndAlso TypeOf (Me) Is ISelfResourceManageable) Then
                If DirectCast(Me, ISelfResourceManageable).ResourceManagementEnabled Then
                    Document.Project.ResourceManager.ReleaseAllResources(Me)
                    ' A toolbox block's resources are held for the blocks inside it: those are released too.
                    For Each lrp In Properties.OfType(Of LimitedResourceProperty)().Where(Function(p) p.ResourceUser IsNot Me)
                        Document.Project.ResourceManager.ReleaseAllResources(lrp.ResourceUser)
                    Next
                End If
            End If
        End Sub

        Protected Overridable Sub OnResourceAssigned()
        End Sub

#Region "Mirror copy support"

        Public Overrides Sub CopyShapeProperties(ByVal toShape As Shape)
            'Let the base things handle things first.
            MyBase.CopyShapeProperties(toShape)

            'If this is a block and the destination is an 'IResourceDrivenContent', then 
            'Invoke a special command.
            Dim thisLimited As ILimitedResource = TryCast(Me, ILimitedResource)
            ' Resource content is passed on only when the target is IResourceDrivenContent. A
            ' target that is also ILimitedResource receives it only when both report the same
            ' ResourceType instance.
            If (thisLimited IsNot Nothing AndAlso thisLimited.IndexProperty.Resource IsNot Nothing AndAlso (TypeOf (toShape) Is IResourceDrivenContent)) Then
                If (TypeOf (toShape) Is ILimitedResource) Then
                    'If the resource types are the same, then copy the integration number
                    If DirectCast(toShape, ILimitedResource).ResourceType Is thisLimited.ResourceType Then
                        DirectCast(toShape, IResourceDrivenContent).UpdateContent(DirectCast(Me, ILimitedResource).IndexProperty.Resource)
                    End If
                Else
                    DirectCast(toShape, IResourceDrivenContent).UpdateContent(DirectCast(Me, ILimitedResource).IndexProperty.Resource)
                End If
            End If

            'Check if the 'toShape' is a block.
            Dim toBlock As Block = TryCast(toShape, Block)
            If (toBlock IsNot Nothing) Then
                'Copy the port properties.
                For Each currentPort As IPort In Me.InputPorts
                    Dim toPort As IPort = toBlock.InputPorts(currentPort.Name)
                    ' Ports are matched by name. The first name missing on the target ends the
                    ' loop, so later ports are not copied.
                    If (toPort Is Nothing) Then Exit For

                    toPort.Visible = currentPort.Visible

                    If (currentPort.Format IsNot Nothing) Then
                        ' Cloned so the two blocks never share one format object.
                        toPort.Format = currentPort.Format.Clone()
                    End If
                Next

                For Each currentPort As IPort In Me.OutputPorts
                    Dim toPort As IPort = toBlock.OutputPorts(currentPort.Name)
                    If (toPort Is Nothing) Then Exit For

                    toPort.Visible = currentPort.Visible

                    If (currentPort.Format IsNot Nothing) Then
                        toPort.Format = currentPort.Format.Clone()
                    End If
                Next

                ' The copy takes this block's output port formats, port visibility and collapsed
                ' state.
                Dim state As BlockState = New BlockState(Me)
                state.Restore(toBlock, BlockStateOptions.Formats Or BlockStateOptions.Visibility Or BlockStateOptions.Collapsibility)
            End If
        End Sub

#End Region

        Public Function HasExternalConnections() As Boolean

            ' True as soon as any input or output port reports a connection, whether that port is
            ' required or not.
            For Each inputPort As IInputPort In Me.InputPorts
                If inputPort.IsConnected() Then
                    Return True
                End If
            Next

            For Each outputPort As IOutputPort In Me.OutputPorts
                If outputPort.IsConnected() Then
                    Return True
                End If
            Next

            Return False
        End Function

#Region "Device Platform Change Support"

        ''' <summary>
        ''' The state stays in m_BlockState until RestoreBlockState uses it; saving again replaces
        ''' it.
        ''' </summary>
        Protected Overridable Sub SaveBlockState(ByVal options As BlockStateOptions)
            'Save the basic property of the block (format, pin state, visibility, ...). 
            m_BlockState = New BlockState(Me, options)
        End Sub

        ''' <summary>
        ''' The state is cleared after use, so each save is restored at most once and a restore
        ''' without a save does nothing.
        ''' </summary>
        Protected Overridable Sub RestoreBlockState()
            If (m_BlockState IsNot Nothing) Then
                'Update the port property based on the state of when the document changing process started.
                m_BlockState.Restore(Me)
                m_BlockState = Nothing
            End If
        End Sub

        Protected Function BlockStateSaved() As Boolean
            Return m_BlockState IsNot Nothing
        End Function

#End Region

#Region "Device Platform Changes"

        ''' <summary>
        ''' Paired with OnAfterDevicePlatformChanged: all options are captured before the platform
        ''' switch and restored after it.
        ''' </summary>
        Protected Overridable Sub OnBeforeDevicePlatformChangeStarts(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.SaveBlockState(BlockStateOptions.All)
        End Sub

        Protected Overridable Sub OnAfterDevicePlatformChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.RestoreBlockState()
        End Sub

#End Region

    End Class

End Namespace
