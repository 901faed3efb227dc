Imports Braretix.Shared.Collections
Imports Braretix.Shared.ComponentModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Platforms

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents a block that contains other shapes.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class CompositeBlock
        Inherits Block
        Implements IDrawingDocument

#Region "Fields"

        ''' <summary>
        ''' Like the other NonSerialized fields, this one is Nothing after deserialization until the
        ''' Shapes getter creates and wires it.
        ''' </summary>
        <NonSerialized()> _
        Private m_Shapes As ShapeCollection

#Region "Undo/Redo"
        ' Stack which contains all the command
        ' to be undone now
        <NonSerialized()> _
        Private m_UndoStack As Stack(Of Command)

        ' Stack which contains all the command
        ' to be redone now
        <NonSerialized()> _
        Private m_RedoStack As Stack(Of Command)

#End Region

        <NonSerialized()> _
        Private WithEvents m_PageSetup As DrawingDocumentPageSetupInfo

        <NonSerialized()> _
        Private m_CanGenerateAutomaticDebugPoint As Boolean = True

        <NonSerialized()> _
        Private m_ShapesCollectionEventsSuspended As Boolean = False

        ''' <summary>
        ''' This field is NonSerialized, but it is still saved and restored by hand under the key
        ''' "CPS" in GetObjectData and SetObjectData.
        ''' </summary>
        <NonSerialized()> _
        Private m_CustomProperties As CustomPropertyList

        <NonSerialized()> _
        Private m_IsEnabledInDebug As Boolean = True

        <NonSerialized()> _
        Private m_TagManager As TagManager

        ''' <summary>
        ''' This counts the depth of nested BeginBatchUpdate calls. FinishBatchUpdate never lets it
        ''' stay below zero.
        ''' </summary>
        <NonSerialized()> _
        Private m_BatchUpdateCount As Integer

        ''' <summary>
        ''' This is the re-entry guard used by ValidatePortOrder.
        ''' </summary>
        <NonSerialized()> _
        Private m_Manual As Boolean

        <NonSerialized()> _
        Private Shared m_PageSetupLock As Object = New Object()

#End Region ' Fields

#Region "Events"

        Public Event ShapeAdded As IDrawingDocument.ShapeAddedEventHandler Implements IDrawingDocument.ShapeAdded
        Public Event ShapeRemoved As IDrawingDocument.ShapeRemovedEventHandler Implements IDrawingDocument.ShapeRemoved
        ''' <summary>
        ''' The four link events are private and can only be subscribed to through IDrawingDocument.
        ''' </summary>
        Private Event IDrawingDocument_LinkCreating As IDrawingDocument.LinkCreatingEventHandler Implements IDrawingDocument.LinkCreating
        Private Event IDrawingDocument_LinkCreated As IDrawingDocument.LinkCreatedEventHandler Implements IDrawingDocument.LinkCreated
        Private Event IDrawingDocument_LinkRemoving As IDrawingDocument.LinkRemovingEventHandler Implements IDrawingDocument.LinkRemoving
        Private Event IDrawingDocument_LinkRemoved As IDrawingDocument.LinkRemovedEventHandler Implements IDrawingDocument.LinkRemoved
        Public Event CommandsChanged As IDrawingDocument.CommandsChangedEventHandler Implements IDrawingDocument.CommandsChanged
        Public Event ProjectChanged As IDocument.ProjectChangedEventHandler Implements IDocument.ProjectChanged
        Public Event BatchUpdateStarted As IDrawingDocument.BatchUpdateStartedEventHandler Implements IDrawingDocument.BatchUpdateStarted
        Public Event BatchUpdateFinished As IDrawingDocument.BatchUpdateFinishedEventHandler Implements IDrawingDocument.BatchUpdateFinished
        Public Event AfterDevicePlatformChange As IDrawingDocument.AfterDevicePlatformChangeEventHandler Implements IDrawingDocument.AfterDevicePlatformChange
        Public Event BeforeDevicePlatformChange As IDrawingDocument.BeforeDevicePlatformChangeEventHandler Implements IDrawingDocument.BeforeDevicePlatformChange

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
            MyBase.New()
            m_UndoStack = New Stack(Of Command)
            m_RedoStack = New Stack(Of Command)

            m_Shapes = New ShapeCollection()
            ' These four handlers must match the ones in the Shapes getter and SetShapeCollection.
            AddHandler m_Shapes.Inserting, AddressOf OnShapeInserting
            AddHandler m_Shapes.Inserted, AddressOf OnShapeInserted
            AddHandler m_Shapes.Removing, AddressOf OnShapeRemoving
            AddHandler m_Shapes.Removed, AddressOf OnShapeRemoved
        End Sub

        ''' <summary>
        ''' constructor for deserialization
        ''' </summary>
        ''' <param name="info">The information.</param>
        ''' <param name="context">The context.</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' The undo and redo stacks are not restored, so a loaded block starts with empty
            ' history. m_Shapes is left Nothing and is built on first access to Shapes.
            m_UndoStack = New Stack(Of Command)
            m_RedoStack = New Stack(Of Command)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the shapes contained in this block.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property Shapes As ShapeCollection Implements IDrawingDocument.Shapes
            Get
                ' The collection is created lazily with the same four handlers as the constructor
                ' and SetShapeCollection; all three places must stay in step.
                If m_Shapes Is Nothing Then
                    m_Shapes = New ShapeCollection()
                    AddHandler m_Shapes.Inserting, AddressOf OnShapeInserting
                    AddHandler m_Shapes.Inserted, AddressOf OnShapeInserted
                    AddHandler m_Shapes.Removing, AddressOf OnShapeRemoving
                    AddHandler m_Shapes.Removed, AddressOf OnShapeRemoved
                End If
                Return m_Shapes
            End Get
        End Property

        Private Property IDocument_Name As String Implements IDocument.Name
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        <Browsable(False)>
        <DCDescription("CompositeBlock_CanGenerateAutomaticDebugPoint_DescriptionAttribute")>
        <DefaultValue(True)>
        Public Overrides Property CanGenerateAutomaticDebugPoint As Boolean
            Get
                Return m_CanGenerateAutomaticDebugPoint
            End Get
            Set(ByVal value As Boolean)
                m_CanGenerateAutomaticDebugPoint = value
            End Set
        End Property

        <Browsable(False)>
        Public Overridable ReadOnly Property CanExposeInternalView As Boolean
            Get
                Return Platform.IsDebugVersion
            End Get
        End Property

        <Browsable(False)>
        Public Overridable ReadOnly Property CanOptimizeDebugging As Boolean
            Get
                ' Overriding CanExposeInternalView also flips this value, because it is derived
                ' from that property.
                Return Not CanExposeInternalView
            End Get
        End Property

        Public Overrides ReadOnly Property UserCustomizable As Boolean Implements IDrawingDocument.UserCustomizable
            Get
                Return False
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property UsesSkeleton As Boolean Implements IDrawingDocument.UsesSkeleton
            Get
                Return False
            End Get
        End Property

        <Browsable(False)>
        Private ReadOnly Property IDocument_Project As Project Implements IDocument.Project
            Get
                Return Me.Project
            End Get
        End Property

        Public Overrides ReadOnly Property IsEndPoint As Boolean
            Get
                ' A block with no exported outputs, or none with outgoing links, counts as an
                ' endpoint.
                For Each port As IOutputPort In OutputPorts
                    If TypeOf port Is ExportedOutputPort AndAlso port.GetOutgoingLinks().Count > 0 Then
                        Return False
                    End If
                Next
                Return True
            End Get
        End Property

        <Browsable(False)>
        Public Overridable Property PageSize As Size Implements IDrawingDocument.PageSize
            Get
                Return PageSetup.PageSize
            End Get
            Set(ByVal value As Size)
                PageSetup.PageSize = value
            End Set
        End Property

        Public ReadOnly Property PageSetup As DrawingDocumentPageSetupInfo Implements IDrawingDocument.PageSetup
            Get
                ' The lock is Shared, so one lock serialises the lazy creation for every composite
                ' block.
                SyncLock m_PageSetupLock
                    If m_PageSetup Is Nothing Then
                        m_PageSetup = New DrawingDocumentPageSetupInfo()
                    End If
                End SyncLock
                Return m_PageSetup
            End Get
        End Property

        Private ReadOnly Property ShapesCollectionEventsSuspended As Boolean
            Get
                ' Suspension is inherited. A block nested in a suspended composite block also
                ' stays silent, however deep it is nested.
                If m_ShapesCollectionEventsSuspended Then
                    Return True
                ElseIf TypeOf Document Is CompositeBlock Then
                    Return DirectCast(Document, CompositeBlock).ShapesCollectionEventsSuspended
                Else
                    Return False
                End If
            End Get
        End Property

        Private ReadOnly Property CustomProperties As CustomPropertyList Implements IDrawingDocument.CustomProperties
            Get
                If m_CustomProperties Is Nothing Then
                    m_CustomProperties = New CustomPropertyList()
                End If
                Return m_CustomProperties
            End Get
        End Property

        <Browsable(False)>
        Public Property IsEnabledInDebug As Boolean
            Get
                Return m_IsEnabledInDebug
            End Get
            Set(ByVal value As Boolean)
                Dim oldValue As Boolean
                ' Nothing happens when the value is unchanged, which also stops the recursion. A
                ' child that already holds the value is not visited, so its own children keep
                ' their settings.
                If m_IsEnabledInDebug <> value Then
                    oldValue = m_IsEnabledInDebug
                    m_IsEnabledInDebug = value
                    OnPropertyChanged(New PropertyChangedEventArgs(Me, "IsEnabledInDebug", oldValue, m_IsEnabledInDebug))
                    ' Only direct child composite blocks are set here; each one passes the value
                    ' on through its own setter.
                    For Each child As Shape In Me.Shapes
                        If TypeOf child Is CompositeBlock Then
                            DirectCast(child, CompositeBlock).IsEnabledInDebug = value
                        End If
                    Next
                End If
            End Set
        End Property

        Protected Overrides ReadOnly Property DeserializeAtConstruction As Boolean
            Get
                Return True
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TagManager As TagManager Implements IDrawingDocument.TagManager
            Get
                If m_TagManager Is Nothing Then
                    m_TagManager = New TagManager()
                End If
                Return m_TagManager
            End Get
        End Property

#End Region

#Region "Serialization"
        ''' <summary>
        ''' Called after deserialization of object values.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            ' This runs after the base deserialization, so the custom properties restored under
            ' "CPS" are available to migrate.
            PromotePageSetupLegacyCustomProperties()
        End Sub

        ''' <summary>
        ''' Migrate legacy custom properties used to store the page setup info into the corresponding properties.
        ''' </summary>
        Private Sub PromotePageSetupLegacyCustomProperties()
            Dim customProperty As CustomPropertyInfo
            customProperty = CustomProperties("PageSizeOption")
            If customProperty IsNot Nothing Then
                ' Legacy values may be stored as the enum name or as its number. Enum.Parse throws
                ' on a name that is not a PageSizeOptions member.
                If TypeOf customProperty.Value Is String Then
                    PageSetup.PageSizeOption = CType(System.Enum.Parse(GetType(PageSizeOptions), CStr(customProperty.Value)), PageSizeOptions)
                Else
                    PageSetup.PageSizeOption = CType(customProperty.Value, PageSizeOptions)
                End If
                ' The legacy entry is removed once promoted, so it is not migrated again or saved
                ' back with the custom properties.
                CustomProperties.Remove(customProperty)
            End If

            customProperty = CustomProperties("PrintZoomOption")
            If customProperty IsNot Nothing Then
                If TypeOf customProperty.Value Is String Then
                    PageSetup.PrintZoomOption = CType(System.Enum.Parse(GetType(PrintZoomOptions), CStr(customProperty.Value)), PrintZoomOptions)
                Else
                    PageSetup.PrintZoomOption = CType(customProperty.Value, PrintZoomOptions)
                End If
                CustomProperties.Remove(customProperty)
            End If

            customProperty = CustomProperties("PrintZoomValue")
            If customProperty IsNot Nothing Then
                PageSetup.PrintZoomValue = CType(customProperty.Value, Integer)
                CustomProperties.Remove(customProperty)
            End If
        End Sub
#End Region

#Region "Linking Management"

        Public Overrides Function CanLinkFrom(fromPort As IOutputPort, toPort As IInputPort, options As LinkCreationOptions) As Boolean
            ' toPort belongs to this block. A port that already has a link cannot accept another,
            ' and an identical incoming link is never duplicated.
            If toPort.IsConnected Then
                Return False
            End If

            If IncomingLinks.Contains(fromPort, toPort) Then
                Return False
            End If

            If TypeOf (toPort) Is ExportedInputPort Then
                ' The only InputPorts that can be destination are the ExportedInputPorts of that Block.
                If Not InputPorts.Contains(toPort) Then
                    Return False
                End If

                ' A program-only exported input accepts a link only when the options allow it.
                If toPort.ProgramOnly AndAlso Not options.AllowLinkToProgramOnlyPort Then
                    Return False
                End If
                Return True
            End If

            ' An exported output receives its link from a child inside the block, so it can be the
            ' destination here.
            If TypeOf (toPort) Is ExportedOutputPort Then
                ' The only OutputPorts that can be destination are the OutputPorts of that Block.
                If Not OutputPorts.Contains(toPort) Then
                    Return False
                End If
                Return True
            End If

            If TypeOf (toPort) Is InputPort Then
                If Not InputPorts.Contains(toPort) Then
                    Return False
                End If
                Return True
            End If

            ' Any other kind of destination port is refused.
            Return False
        End Function

        Public Overrides Function CanLinkTo(fromPort As IOutputPort, toPort As IInputPort, options As LinkCreationOptions) As Boolean
            If OutgoingLinks.Contains(fromPort, toPort) Then
                Return False
            End If

            ' An exported input feeds children inside the block, so it can be the source of a
            ' link. It must belong to this block.
            If TypeOf (fromPort) Is ExportedInputPort Then
                If Not InputPorts.Contains(fromPort) Then
                    Return False
                End If
                Return True
            End If

            If TypeOf (fromPort) Is ExportedOutputPort Then
                If Not OutputPorts.Contains(fromPort) Then
                    Return False
                End If
                ' A program-only exported output can start a link only when the options allow it.
                If fromPort.ProgramOnly AndAlso Not options.AllowLinkFromProgramOnlyPort Then
                    Return False
                End If

                Return True
            End If
            ' Ordinary output ports are refused as sources here.
            Return False
        End Function

#End Region

#Region "Exported Ports"

        ''' <summary>
        ''' Create a new ExportedInputPort on this Block, 
        ''' at a default location
        ''' </summary>
        ''' <param name="name">The name to be given to that new port</param>
        ''' <param name="type">The type of that port.</param>
        ''' <returns>The newly created ExportedInputPort</returns>
        Public Overridable Function CreateExportedInput(ByVal name As String, ByVal type As PortType) As ExportedInputPort
            ' The default place for an exported input is (20, 20).
            Return CreateExportedInput(name, type, New Point(20, 20), False)
        End Function

        ''' <summary>
        ''' Create a new ExportedInputPort on this Block, 
        ''' at a given location
        ''' </summary>
        ''' <param name="name">The name to be given to that new port</param>
        ''' <param name="type">The type of that port.</param>
        ''' <param name="initialLocation">The initial location of that InputPort</param>
        ''' <returns>The newly created ExportedInputPort</returns>
        Public Overridable Function CreateExportedInput(ByVal name As String, ByVal type As PortType, ByVal initialLocation As Point) As ExportedInputPort
            Return CreateExportedInput(name, type, initialLocation, False)
        End Function

        ''' <summary>
        ''' Create a new ExportedInputPort on this Block, 
        ''' at a given location
        ''' </summary>
        ''' <param name="name">The name to be given to that new port</param>
        ''' <param name="type">The type of that port.</param>
        ''' <param name="initialLocation">The initial location of that InputPort</param>
        ''' <param name="forceConnection">True if the exported must be connected</param>
        ''' <returns>The newly created ExportedInputPort</returns>
        Public Overridable Function CreateExportedInput(ByVal name As String, ByVal type As PortType, ByVal initialLocation As Point, ByVal forceConnection As Boolean) As ExportedInputPort
            ' The port is added to InputPorts at the end, after its location and connection rule
            ' are set.
            Dim newPort As New ExportedInputPort(Me, name, type)
            newPort.Location = initialLocation
            newPort.SetMustBeConnected(forceConnection)
            InputPorts.Add(newPort)
            Return newPort
        End Function

        ''' <summary>
        ''' Create a new ExportedInputPort at the outside of this block, 
        ''' that is linked to an InputPort inside the block
        ''' </summary>
        ''' <param name="fromBlockInput">The InputPort of the child object to be linked to the new port.</param>
        ''' <param name="name">The name to be given to the new port.</param>
        ''' <returns>The new ExportedInputPort if successfull, 
        ''' Nothing if the ExportedInputPort could not be created.
        ''' </returns>
        Public Overridable Function CreateExportedInput(ByVal fromBlockInput As IInputPort, ByVal name As String) As ExportedInputPort
            ' Cancel if fromPort is already connected
            If fromBlockInput.IsConnected Then
                Return Nothing
            End If

            ' The port is added to InputPorts before linking, because this class's link checks
            ' reject an exported port that is not yet in InputPorts.
            Dim anExportedInput As New ExportedInputPort(Me, name, fromBlockInput.Type)
            ' Set the location just left to the fromPort's Shape
            anExportedInput.Location = fromBlockInput.Block.Location
            ' The port is placed 100 units left of the child block. For example, a child at (250,
            ' 80) puts the port at (150, 80).
            anExportedInput.Location = New Point(anExportedInput.Location.X - 100, anExportedInput.Location.Y)
            InputPorts.Add(anExportedInput)

            ' Create exported input
            Block.CreateLink(anExportedInput, fromBlockInput)

            Return anExportedInput
        End Function

        ''' <summary>
        ''' Create a new ExportedOutputPort on this Block, 
        ''' at a default location
        ''' </summary>
        ''' <param name="name">The name to be given to that new port</param>
        ''' <param name="type">The type of that port.</param>
        ''' <returns>The newly created ExportedOutputPort</returns>
        Public Overridable Function CreateExportedOutput(ByVal name As String, ByVal type As PortType) As ExportedOutputPort
            ' The default place for an exported output is (300, 20), to the right of the inputs.
            Return CreateExportedOutput(name, type, New Point(300, 20), False)
        End Function

        ''' <summary>
        ''' Create a new ExportedOutputPort on this Block, 
        ''' at a given location
        ''' </summary>
        ''' <param name="name">The name to be given to that new port</param>
        ''' <param name="type">The type of that port.</param>
        ''' <param name="initialLocation">The initial location of the new ExportedOutputPort</param>
        ''' <returns>The newly created ExportedOutputPort</returns>
        Public Overridable Function CreateExportedOutput(ByVal name As String, ByVal type As PortType, ByVal initialLocation As Point) As ExportedOutputPort
            Return CreateExportedOutput(name, type, initialLocation, False)
        End Function

        ''' <summary>
        ''' Create a new ExportedOutputPort on this Block, 
        ''' at a given location
        ''' </summary>
        ''' <param name="name">The name to be given to that new port</param>
        ''' <param name="type">The type of that port.</param>
        ''' <param name="initialLocation">The initial location of the new ExportedOutputPort</param>
        ''' <param name="forceConnection">True if the exported port must be connected</param>
        ''' <returns>The newly created ExportedOutputPort</returns>
        Public Overridable Function CreateExportedOutput(ByVal name As String, ByVal type As PortType, ByVal initialLocation As Point, ByVal forceConnection As Boolean) As ExportedOutputPort
            ' The port is added to OutputPorts at the end, after its location and connection rule
            ' are set.
            Dim newPort As New ExportedOutputPort(Me, name, type)
            newPort.Location = initialLocation
            newPort.SetMustBeConnected(forceConnection)
            OutputPorts.Add(newPort)
            Return newPort
        End Function

        ''' <summary>
        ''' Create a new ExportedOutputPort at the outside of this block,
        ''' that is linked to an OutputPort at the inside of the block
        ''' </summary>
        ''' <param name="fromBlockOutput">The OutputPort of the child object to be linked to the new ExportedOutputPort.</param>
        ''' <param name="name">The name of the new port</param>
        ''' <returns>The new ExportedOutputPort.</returns>
        Public Overridable Function CreateExportedOutput(ByVal fromBlockOutput As IOutputPort, ByVal name As String) As ExportedOutputPort

            Dim anExportedOutput As New ExportedOutputPort(Me, name, fromBlockOutput.Type)
            ' Set the location just right of the fromPort's Shape
            anExportedOutput.Location = fromBlockOutput.Block.Location
            ' The first assignment only supplies Y. X goes 50 units past the child's right edge,
            ' so a child with Bounds.Right 400 and Location.Y 80 gives (450, 80).
            anExportedOutput.Location = New Point(fromBlockOutput.Block.Bounds.Right + 50, anExportedOutput.Location.Y)
            OutputPorts.Add(anExportedOutput)
            ' Create exported output
            Block.CreateLink(fromBlockOutput, anExportedOutput)
            Return anExportedOutput
        End Function
#End Region

#Region "Shapes"

        ''' <summary>
        ''' Validates the port order in the port collection.
        ''' </summary>
        ''' <param name="newPort">the port inserted inside the port collection.</param>
        Protected Sub ValidatePortOrder(ByVal newPort As IPort)
            ' m_Manual blocks re-entry. The Remove and Insert below change the port list, and any
            ' nested call made while this port is being moved does nothing.
            If Not m_Manual Then
                m_Manual = True
                Try
                    Select Case True
                        Case TypeOf (newPort) Is ExportedInputPort
                            ' This moves the new exported port in front of the first non-exported
                            ' port that precedes it, so exported ports stay ahead of ordinary
                            ' ones. For example, [E, P, P, Enew] becomes [E, Enew, P, P]. If the
                            ' port is not in the list, IndexOf gives -1 and the loop does not run.
                            For i As Integer = 0 To InputPorts.IndexOf(newPort) - 1
                                If Not TypeOf (InputPorts.Item(i)) Is ExportedInputPort Then
                                    InputPorts.Remove(newPort)
                                    ' Removing newPort only shifts entries after it, so index i
                                    ' still points at the first non-exported port.
                                    InputPorts.Insert(i, newPort)
                                    Exit For
                                End If
                            Next
                        Case TypeOf (newPort) Is ExportedOutputPort
                            For i As Integer = 0 To OutputPorts.IndexOf(newPort) - 1
                                If Not TypeOf (OutputPorts.Item(i)) Is ExportedOutputPort Then
                                    OutputPorts.Remove(newPort)
                                    OutputPorts.Insert(i, newPort)
                                    Exit For
                                End If
                            Next
                    End Select
                Finally
                    m_Manual = False
                End Try
            End If
        End Sub

#Region "Shape collection events"

        Private Sub OnShapeInserting(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of Shape))
            ' The project can veto an insertion. Without a project, or while events are suspended,
            ' an insertion is never cancelled.
            If Not ShapesCollectionEventsSuspended AndAlso Me.Project IsNot Nothing Then
                Dim args As New CancelShapeEventArgs(e.Element, Me)
                Me.Project.OnShapeAdding(args)
                e.Cancel = args.Cancel
            End If
        End Sub

        Private Sub OnShapeInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Shape))
            ' The document assignment and link handlers are set up even while events are
            ' suspended. Suspension only silences notifications; it does not change this wiring.
            e.Element.SetDocument(Me)
            If TypeOf e.Element Is Block Then
                AddHandler DirectCast(e.Element, Block).LinkCreated, AddressOf OnBlockLinkCreated
                AddHandler DirectCast(e.Element, Block).LinkCreating, AddressOf OnBlockLinkCreating
                AddHandler DirectCast(e.Element, Block).LinkRemoving, AddressOf OnBlockLinkRemoving
                AddHandler DirectCast(e.Element, Block).LinkRemoved, AddressOf OnBlockLinkRemoved
            End If

            If Not ShapesCollectionEventsSuspended Then
                RaiseEvent ShapeAdded(Me, New ShapeEventArgs(e.Element))
                If Me.Project IsNot Nothing Then
                    Me.Project.OnShapeAdded(New ShapeEventArgs(e.Element))
                End If
            End If
        End Sub

        Private Sub OnShapeRemoving(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of Shape))
            ' The project can veto a removal. Without a project, or while events are suspended, a
            ' removal is never cancelled.
            If Not ShapesCollectionEventsSuspended AndAlso Me.Project IsNot Nothing Then
                Dim args As New CancelShapeEventArgs(e.Element, Me)
                Me.Project.OnShapeRemoving(args)
                e.Cancel = args.Cancel
            End If
        End Sub

        Private Sub OnShapeRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Shape))
            If TypeOf e.Element Is Block Then
                Dim removedBlock As Block = DirectCast(e.Element, Block)

                'Disconnect all links
                removedBlock.ClearLinks()

                RemoveHandler removedBlock.LinkCreated, AddressOf OnBlockLinkCreated
                RemoveHandler removedBlock.LinkCreating, AddressOf OnBlockLinkCreating
                RemoveHandler removedBlock.LinkRemoving, AddressOf OnBlockLinkRemoving
                RemoveHandler removedBlock.LinkRemoved, AddressOf OnBlockLinkRemoved
            End If

            ' Listeners are told before the document is cleared, so during ShapeRemoved the
            ' removed shape still reports this block as its document.
            If Not ShapesCollectionEventsSuspended Then
                RaiseEvent ShapeRemoved(Me, New ShapeEventArgs(e.Element))
                If Me.Project IsNot Nothing Then
                    Me.Project.OnShapeRemoved(New ShapeEventArgs(e.Element))
                End If
            End If

            e.Element.SetDocument(Nothing)

        End Sub

#End Region

#End Region ' Shape management

#Region "Connection Manager"

        ''' <summary>
        ''' Raises the Device Platform Change After Event
        ''' </summary>
        ''' <param name="e">The parameters to be used by the event handlers.</param>
        Protected Overridable Sub OnAfterDevicePlatformChange(ByVal e As EventArgs)
            RaiseEvent AfterDevicePlatformChange(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the Device Platform Change Before Event
        ''' </summary>
        ''' <param name="e">The parameters to be used by the event handlers.</param>
        Protected Overridable Sub OnBeforeDevicePlatformChange(ByVal e As EventArgs)
            RaiseEvent BeforeDevicePlatformChange(Me, e)
        End Sub

#End Region

#Region "Block link events"

        Private Sub OnBlockLinkCreating(ByVal sender As Object, ByVal e As LinkCreatingEventArgs)
            If Not ShapesCollectionEventsSuspended Then
                RaiseEvent IDrawingDocument_LinkCreating(Me, e)
            End If
        End Sub

        Private Sub OnBlockLinkCreated(ByVal sender As Object, ByVal e As LinkCreatedEventArgs)
            If Not ShapesCollectionEventsSuspended Then
                RaiseEvent IDrawingDocument_LinkCreated(Me, e)
            End If
        End Sub

        Private Sub OnBlockLinkRemoving(ByVal sender As Object, ByVal e As LinkRemovingEventArgs)
            If Not ShapesCollectionEventsSuspended Then
                RaiseEvent IDrawingDocument_LinkRemoving(Me, e)
            End If
        End Sub

        Private Sub OnBlockLinkRemoved(ByVal sender As Object, ByVal e As LinkRemovedEventArgs)
            If Not ShapesCollectionEventsSuspended Then
                RaiseEvent IDrawingDocument_LinkRemoved(Me, e)
            End If
        End Sub

#End Region

#Region " Property Change Support "

        Protected Overridable Sub OnPageSetupPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles m_PageSetup.PropertyChanged
            ' Only PageSize is re-raised from this block; other page setup changes are not
            ' forwarded.
            If e.PropertyName = "PageSize" Then
                OnPropertyChanged(New PropertyChangedEventArgs(Me, "PageSize", e.OldValue, e.NewValue))
            End If
        End Sub
#End Region

#Region "Other methods"

        ''' <summary>
        ''' Sets the shape collection and its events.
        ''' </summary>
        ''' <param name="collection">the collection.</param>
        Protected Sub SetShapeCollection(ByVal collection As ShapeCollection)
            ' The old collection is detached first so its events no longer reach this block. The
            ' collection passed in must not be Nothing.
            If m_Shapes IsNot Nothing Then
                RemoveHandler m_Shapes.Inserting, AddressOf OnShapeInserting
                RemoveHandler m_Shapes.Inserted, AddressOf OnShapeInserted
                RemoveHandler m_Shapes.Removing, AddressOf OnShapeRemoving
                RemoveHandler m_Shapes.Removed, AddressOf OnShapeRemoved
            End If
            ' Shapes already in the new collection raise no Inserted event, so they are not
            ' assigned this document and their link events are not forwarded.
            m_Shapes = collection
            AddHandler m_Shapes.Inserting, AddressOf OnShapeInserting
            AddHandler m_Shapes.Inserted, AddressOf OnShapeInserted
            AddHandler m_Shapes.Removing, AddressOf OnShapeRemoving
            AddHandler m_Shapes.Removed, AddressOf OnShapeRemoved
        End Sub

#End Region

#Region "Undo/Redo Commands"
        ''' <summary>
        ''' Adds a new command to the command stack
        ''' </summary>
        ''' <param name="command">Command to be added on the stack</param>
        Public Sub AddCommand(ByVal command As Command) Implements IDrawingDocument.AddCommand
            ' This requires the block to belong to a project, because Project is used without a
            ' check.
            Project.NotifyProjectChanged()

            ' Empty the redo buffer
            m_RedoStack.Clear()

            ' Push the command to the storage
            m_UndoStack.Push(command)

            ' The stack is trimmed after the push, so the new command is always kept and the
            ' oldest ones are dropped.
            TrimUndoStack(GeneralSettings.NumberOfUndoLevels)

            ' Raise Event
            OnCommandsChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Undo the command at the top of the Undo Stack
        ''' </summary>
        Public Sub UndoLastCommand() Implements IDrawingDocument.UndoLastCommand
            If m_UndoStack.Count > 0 Then
                ' This is only reached when there is something to undo, so an empty stack leaves
                ' the project unmarked.
                Project.NotifyProjectChanged()

                ' Get the most recent command to be undone
                Dim theCommand As Command = m_UndoStack.Pop()

                ' Undo the Command
                theCommand.Undo()

                ' Put the command on the redo stack
                m_RedoStack.Push(theCommand)
                ' Raise an CommandsChanged to the system
                OnCommandsChanged(EventArgs.Empty)
            End If
        End Sub ' UndoLastCommand

        ''' <summary>
        ''' Redo a recently undone Command
        ''' </summary>
        Public Sub RedoNextCommand() Implements IDrawingDocument.RedoNextCommand
            If m_RedoStack.Count > 0 Then
                ' This is only reached when there is something to redo, so an empty stack leaves
                ' the project unmarked.
                Project.NotifyProjectChanged()

                ' Get the most recent command to be redone
                Dim theCommand As Command = m_RedoStack.Pop()

                ' Redo the command
                theCommand.Redo()

                ' Put the command on the Undo stack
                m_UndoStack.Push(theCommand)
                ' Raise an CommandsChanged to the system
                OnCommandsChanged(EventArgs.Empty)
            End If
        End Sub ' RedoNextCommand


        ''' <summary>
        ''' Clear Undo/Redo commands
        ''' </summary>
        Public Sub ClearUndoRedo() Implements IDrawingDocument.ClearUndoRedo
            m_UndoStack.Clear()
            m_RedoStack.Clear()
            ' Raise an CommandsChanged to the system
            OnCommandsChanged(EventArgs.Empty)
        End Sub ' ClearUndoRedo

        ''' <summary>
        ''' Is an Undo command available?
        ''' </summary>
        ''' <returns>True is an undo action is possible, False otherwise</returns>
        Public Function CanUndo(ByVal inDebugMode As Boolean) As Boolean Implements IDrawingDocument.CanUndo
            If m_UndoStack.Count = 0 Then
                Return False
            End If

            ' In debug mode only the top command matters, because it is the one UndoLastCommand
            ' would run.
            If inDebugMode AndAlso Not CType(m_UndoStack.Peek(), Command).CanExecuteWhileDebugging Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Is a Redo command available?
        ''' </summary>
        ''' <returns>True is a redo action is possible, False otherwise</returns>
        Public Function CanRedo(ByVal inDebugMode As Boolean) As Boolean Implements IDrawingDocument.CanRedo
            If m_RedoStack.Count = 0 Then
                Return False
            End If

            ' In debug mode only the top command matters, because it is the one RedoNextCommand
            ' would run.
            If inDebugMode AndAlso Not CType(m_RedoStack.Peek(), Command).CanExecuteWhileDebugging Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Trims the Undo stack if necessary according to the number of Undo levels
        ''' </summary>
        ''' <param name="maximumSize">The maximum number of Undo levels</param>
        Public Sub TrimUndoStack(ByVal maximumSize As Integer) Implements IDrawingDocument.TrimUndoStack
            ' trim undo stack if necessary
            If m_UndoStack.Count > maximumSize Then
                ' Stack.ToArray lists the newest command first, so the array is reversed to
                ' oldest-first and only the newest maximumSize entries are kept. For example, 5
                ' commands with a maximum of 3 gives [C1..C5], and copying from index 2 keeps [C3,
                ' C4, C5].
                Dim trimmedStack As Command() = New Command(maximumSize - 1) {}
                Dim stackArray As Command() = m_UndoStack.ToArray()

                Array.Reverse(stackArray)
                Array.Copy(stackArray, m_UndoStack.Count - maximumSize, trimmedStack, 0, maximumSize)
                ' The Stack constructor pushes the array in order, so C5, the newest command, ends
                ' up on top again. With a maximumSize of 0 the array is empty and all undo history
                ' is dropped.
                m_UndoStack = New Stack(Of Command)(trimmedStack)
            End If
        End Sub
#End Region ' Methods

#Region "IDocument"

        Private Sub SetProject(ByVal prj As Project) Implements IDocument.SetProject
            ' Only ProjectChanged is raised here; the prj argument is not stored.
            OnProjectChanged(EventArgs.Empty)
        End Sub

#End Region

#Region "IDrawingDocument"

#Region "General"

        ''' <summary>
        ''' Determine if this callblock has at least one exported input.
        ''' </summary>
        ''' <returns>True if this has at least an exported input, false otherwise</returns>
        Public Function HasExportedInputs() As Boolean
            For Each port As IInputPort In InputPorts
                If TypeOf (port) Is ExportedInputPort Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Determine if this callblock has at least one exported output.
        ''' </summary>
        ''' <returns>True if this has at least an exported output, false otherwise</returns>
        Public Function HasExportedOutputs() As Boolean
            For Each port As IOutputPort In OutputPorts
                If TypeOf (port) Is ExportedOutputPort Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Suspend the generation of Events fired by the internal ShapeCollection.
        ''' To be used only during bulk initialization of blocks such as in the SearchBlock.
        ''' Must rely on the fact that the interfaces of this block are not supposed to change at all.
        ''' </summary>
        Protected Sub SuspendShapeCollectionEvents()
            ' This is a flag, not a counter: one Resume ends any number of Suspend calls. Nested
            ' composite blocks are silenced as well.
            m_ShapesCollectionEventsSuspended = True
        End Sub

        ''' <summary>
        ''' Resume the generation of Events fired by the internal ShapeCollection.
        ''' To be used only during bulk initialization of blocks such as in the SearchBlock.
        ''' Must rely on the fact that the interfaces of this block are not supposed to change at all.
        ''' </summary>
        Protected Sub ResumeShapeCollectionEvents()
            m_ShapesCollectionEventsSuspended = False
        End Sub

        ''' <summary>
        ''' Check if this document is a child of the given document.
        ''' </summary>
        ''' <param name="document">a document</param>
        ''' <returns>True if this document is a child of the given document.</returns>
        Public Function IsChildOf(ByVal document As IDrawingDocument) As Boolean
            ' This walks up the chain of enclosing composite blocks and stops at the first
            ' document that is not one. A block with no document counts as a child of Nothing.
            If Me.Document Is document Then
                Return True
            End If
            Dim parent As CompositeBlock = TryCast(Me.Document, CompositeBlock)
            If parent IsNot Nothing Then
                Return parent.IsChildOf(document)
            End If
            Return False
        End Function


        ''' <summary>
        ''' Gets all shapes of the exact given type inside this document.
        ''' </summary>
        ''' <param name="type">the type to search for.</param>
        ''' <returns>A list of shapes of the given type.</returns>
        Public Function GetShapesOfType(ByVal type As Type) As List(Of Shape) Implements IDrawingDocument.GetShapesOfType
            Dim shapeList As New List(Of Shape)
            GetShapesOfType(type, Me, True, True, shapeList)
            Return shapeList
        End Function

        ''' <summary>
        ''' Gets all shapes of the exact given type inside this document.
        ''' </summary>
        ''' <param name="type">the type to search for.</param>
        ''' <param name="recursive">true to search through child containers and non-user-customizable block content.</param>
        ''' <returns>A list of shapes of the given type.</returns>
        Public Function GetShapesOfType(ByVal type As Type, ByVal recursive As Boolean) As List(Of Shape) Implements IDrawingDocument.GetShapesOfType
            Dim shapeList As New List(Of Shape)
            GetShapesOfType(type, Me, recursive, True, shapeList)
            Return shapeList
        End Function

        ''' <summary>
        ''' Gets all shapes of the exact given type inside this document.
        ''' </summary>
        ''' <param name="type">the type to search for.</param>
        ''' <param name="recursive">true to search through child containers.</param>
        ''' <param name="recursiveInNonUserBlock">True to recurse inside non-usercustomizable block's content. False to only consider blocks.</param>
        ''' <returns>A list of shapes of the given type.</returns>
        Public Function GetShapesOfType(ByVal type As Type, ByVal recursive As Boolean, ByVal recursiveInNonUserBlock As Boolean) As List(Of Shape) Implements IDrawingDocument.GetShapesOfType
            Dim shapeList As New List(Of Shape)
            GetShapesOfType(type, Me, recursive, recursiveInNonUserBlock, shapeList)
            Return shapeList
        End Function


        ''' <summary>
        ''' Gets all shapes of the exact given type inside the given document.
        ''' </summary>
        ''' <param name="type">the type of shapes to look for.</param>
        ''' <param name="fromDocument">the document to search.</param>
        ''' <param name="recursive">true to search through child containers and non-user-customizable block content.</param>
        ''' <param name="recursiveInNonUserBlock">True to recurse inside non-usercustomizable block's content. False to only consider blocks.</param>
        ''' <param name="shapeList">a list of shapes of the given type, to be filled up.</param>
        Private Sub GetShapesOfType(ByVal type As Type, ByVal fromDocument As IDrawingDocument, ByVal recursive As Boolean, ByVal recursiveInNonUserBlock As Boolean, ByVal shapeList As List(Of Shape))
            For Each aShape As Shape In fromDocument.Shapes
                ' Derived types match as well, because this uses IsAssignableFrom. A matching
                ' shape is collected but its contents are not searched.
                If type.IsAssignableFrom(aShape.GetType) Then
                    shapeList.Add(aShape)
                    Continue For
                End If
                ' It is a container or non-user-customizable block, recurse in its contents:
                If recursive AndAlso TypeOf aShape Is IDrawingDocument Then
                    ' Non-user-customizable documents, which include every CompositeBlock, are
                    ' entered only when recursiveInNonUserBlock is True.
                    If recursiveInNonUserBlock OrElse DirectCast(aShape, IDrawingDocument).UserCustomizable Then
                        GetShapesOfType(type, DirectCast(aShape, IDrawingDocument), True, recursiveInNonUserBlock, shapeList)
                    End If
                End If
            Next
        End Sub

#End Region

#End Region

#Region "IDrawingObject"

        ''' <summary>
        ''' Adds serialization information to save this composite block.
        ''' </summary>
        ''' <param name="info">the information</param>
        ''' <param name="context">the context</param>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' The field is written directly and may be Nothing if the custom properties were never
            ' used. SetObjectData then restores Nothing, and the getter recreates an empty list.
            info.AddValue("CPS", m_CustomProperties)
        End Sub

        ''' <summary>
        ''' Sets the deserialization information to reconstruct this object.
        ''' </summary>
        ''' <param name="info">the information.</param>
        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)
            ' If "CPS" is absent the field is set to Nothing, and the getter later creates an
            ' empty list.
            SerializationTools.TryGetElementInSerializationInfo(info, "CPS", m_CustomProperties, Nothing)
        End Sub

#End Region

#Region "IDrawingDocument"

        ''' <summary>
        ''' Raises the CommandsChanged event.
        ''' </summary>
        Protected Overridable Sub OnCommandsChanged(ByVal e As EventArgs)
            RaiseEvent CommandsChanged(Me, e)
        End Sub

#End Region

#Region "IDocument"

        ''' <summary>
        ''' Raises the ProjectChanged event.
        ''' </summary>
        Protected Overridable Sub OnProjectChanged(ByVal e As EventArgs)
            RaiseEvent ProjectChanged(Me, e)
        End Sub

#End Region

#Region "Batch Update IDocument"

        ''' <summary>
        ''' Raised when a Batch Update has been started 
        ''' </summary>
        ''' <param name="e">contains Null information </param>
        Protected Overridable Sub OnBatchUpdateStarted(ByVal e As EventArgs)
            RaiseEvent BatchUpdateStarted(Me, e)
        End Sub

        ''' <summary>
        ''' Raised when a Batch Update has been Finished
        ''' </summary>
        ''' <param name="e">contains Null information </param>
        Protected Overridable Sub OnBatchUpdateFinished(ByVal e As EventArgs)
            RaiseEvent BatchUpdateFinished(Me, e)
        End Sub

        ''' <summary>
        ''' Begin Batch Update
        ''' </summary>
        Public Sub BeginBatchUpdate() Implements IDrawingDocument.BeginBatchUpdate
            ' Calls nest. Only the outermost Begin raises BatchUpdateStarted.
            m_BatchUpdateCount += 1
            If m_BatchUpdateCount = 1 Then
                OnBatchUpdateStarted(EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Finish Batch Update
        ''' </summary>
        Public Sub FinishBatchUpdate() Implements IDrawingDocument.FinishBatchUpdate
            m_BatchUpdateCount -= 1
            ' Finished is raised when the count returns to zero. An unmatched Finish still raises
            ' it and resets the count to zero, so the count never stays negative.
            If m_BatchUpdateCount <= 0 Then
                OnBatchUpdateFinished(EventArgs.Empty)
                m_BatchUpdateCount = 0
            End If
        End Sub

#End Region

#Region "Other overrides"

        ''' <summary>
        ''' Copy the relevant properties of this shape to the given shape.
        ''' </summary>
        Public Overrides Sub CopyShapeProperties(toShape As Shape)
            MyBase.CopyShapeProperties(toShape)
            If TypeOf (toShape) Is CompositeBlock Then
                ' The settings are copied into the target's own page setup object instead of
                ' sharing the same instance.
                DirectCast(toShape, CompositeBlock).PageSetup.CopyFrom(PageSetup)
            End If
        End Sub

        ''' <summary>
        ''' Copies the content of that source composite block into the target composite block.
        ''' </summary>
        ''' <param name="target">The target composite block, must be empty and rely on the same platform.</param>
        ''' <remarks>This method should only be used on newly created blocks with the appropriate platform before any inputs/outputs/child shapes are added.</remarks>
        Protected Sub CopyCompositeBlockContent(ByVal target As CompositeBlock)
            ' First, copy the IO ports
            Dim shapesToCopy As New List(Of IGraphicalObject)
            ' Only exported ports are copied; the ports of children come along with their shapes.
            For Each anInput As IInputPort In InputPorts
                If TypeOf anInput Is ExportedInputPort Then
                    shapesToCopy.Add(anInput)
                End If
            Next

            For Each anOutput As IOutputPort In OutputPorts
                If TypeOf anOutput Is ExportedOutputPort Then
                    shapesToCopy.Add(anOutput)
                End If
            Next
            For Each s As Shape In Shapes
                shapesToCopy.Add(s)
            Next

            ' Ports and shapes are copied in one call, with the target block passed in.
            Dim copiedShapes As GraphicalObjectCollection = New ShapeCopyHelper().CopyGraphicalObjects(shapesToCopy, target)

            For Each copiedShape As IGraphicalObject In copiedShapes
                ' Ports are skipped here because the copy step has already attached them.
                If TypeOf copiedShape Is Port Then
                    ' Ports are automatically added during the CopyGraphicalObjects() method because associated shapes are also added
                Else
                    ' Adding to target.Shapes goes through the target's insert events, so the
                    ' project may veto a shape.
                    target.Shapes.Add(CType(copiedShape, Shape))
                End If
            Next
        End Sub

#End Region

#Region "Can Show Internal Work"

#Region "Page Setup"

        Protected Sub SetPageSetup(pageSetup As DrawingDocumentPageSetupInfo)
            ' Through the WithEvents field, the PageSize handler now follows the new object and no
            ' longer listens to the old one.
            Me.m_PageSetup = pageSetup
        End Sub

#End Region

#End Region

    End Class 'CompositeBlock

End Namespace
