Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Drawing

Namespace Shapes.Blocks
''' <summary>
''' Snapshot of a block's links, output formats, port visibility, collapsed flag, resource index and
''' page setup. Restore applies it to the same or a rebuilt block. The options flags choose which
''' parts are captured and which are restored.
''' </summary>
Public Class BlockState
    '**************************************************************************************
    ' Constants and properties
    '**************************************************************************************
#Region "Constants and properties"

    Private m_InputLinks As New List(Of Link)
    Private m_OutputLinks As New List(Of Link)
    Private m_OutputFormats As New Dictionary(Of String, PortFormat)

    Private m_InputPortsVisibility As String = String.Empty
    Private m_OutputPortsVisibility As String = String.Empty

    Private m_Collapsed As Boolean

    Private m_ResourceIndex As Integer = -1

    Private m_PageSetup As DocumentPageSetupInfo

#End Region

    '**************************************************************************************
    ' Methods (Public)
    '**************************************************************************************
#Region "Methods (Public)"

    Public Property Collapsed() As Boolean
        Get

            Return m_Collapsed
        End Get
        Set(ByVal value As Boolean)
            m_Collapsed = value
        End Set
    End Property

    Public ReadOnly Property InputLinks() As List(Of Link)
        Get
            Return m_InputLinks
        End Get
    End Property

    Public ReadOnly Property OutputLinks() As List(Of Link)
        Get
            Return m_OutputLinks
        End Get
    End Property

    Public ReadOnly Property OutputFormats() As Dictionary(Of String, PortFormat)
        Get
            Return m_OutputFormats
        End Get
    End Property

    Public ReadOnly Property InputPortsVisibility() As String
        Get
            Return m_InputPortsVisibility
        End Get
    End Property

    Public Property OutputPortsVisibility() As String
        Get
            Return m_OutputPortsVisibility
        End Get
        Set(ByVal value As String)
            m_OutputPortsVisibility = value
        End Set
    End Property

    Public Property ResourceIndex() As Integer
        Get
            Return m_ResourceIndex
        End Get
        Set(ByVal value As Integer)
            m_ResourceIndex = value
        End Set
    End Property

    Public Sub New(ByVal block As Block)
        Me.New(block, BlockStateOptions.All)

        'Call Sub "New" again with "BlockStateOptions.All" as parameter

    End Sub

    Public Sub New(ByVal block As Block, ByVal options As BlockStateOptions)

        'get the link on the output and ouput ports of a block

        Dim link As Link

        If (options And BlockStateOptions.Links) = BlockStateOptions.Links Then
            'input links
            For Each inputPort As IInputPort In block.InputPorts

                'If the Input Port has a Link:
                'get this link and add this link to the List "m_InputLinks"

                link = inputPort.GetIncomingLink()
                If Not link Is Nothing Then
                    'If Input Port is connected to any link, add "link" to List "m_InputLinks"
                    Me.m_InputLinks.Add(link)
                End If

            Next

            'ouput links
            For Each outputPort As IOutputPort In block.OutputPorts

                ' An output port can have several outgoing links, and all of them are kept. An
                ' input port gives at most one.
                Me.m_OutputLinks.AddRange(outputPort.GetOutgoingLinks())

            Next
        End If

        If (options And BlockStateOptions.Formats) = BlockStateOptions.Formats Then
            For Each outputPort As IOutputPort In block.OutputPorts

                ' Formats are keyed by port name, so output port names must be unique or Add
                ' throws.
                Me.m_OutputFormats.Add(outputPort.Name, outputPort.Format)

            Next
        End If

        If (options And BlockStateOptions.Visibility) = BlockStateOptions.Visibility Then
            m_InputPortsVisibility = block.GetPortVisibilityString(True)
            m_OutputPortsVisibility = block.GetPortVisibilityString(False)
        End If

        ' The collapsed flag is captured whatever the options are. Restore applies it only when
        ' the Collapsibility flag is set.
        Dim collapsibleBlock As ICollapsibleBlock = TryCast(block, ICollapsibleBlock)
        If Not collapsibleBlock Is Nothing Then
            Me.Collapsed = collapsibleBlock.Collapsed
        End If

        If TypeOf block Is ILimitedResource AndAlso (options And BlockStateOptions.Resource) = BlockStateOptions.Resource Then
            m_ResourceIndex = DirectCast(block, ILimitedResource).Index
        End If

        'If the block is a compositeblock, has UserCustomizable set to True, then get the PageSetup property
        If (options And BlockStateOptions.PageSetup) = BlockStateOptions.PageSetup Then
            ' Page setup is captured only for user-customizable composite blocks. Otherwise
            ' m_PageSetup stays Nothing and Restore leaves the page setup alone.
            Dim composite As CompositeBlock = TryCast(block, CompositeBlock)
            If Not composite Is Nothing AndAlso composite.UserCustomizable Then
                m_PageSetup = composite.Pagesetup.Clone
            End If
        End If

    End Sub
    ''' <summary>
    ''' Restores the state of the blocks based on the given block state information
    ''' </summary>
    Public Sub Restore(ByVal block As Block)

        'Call "Restore" with "BlockStateOptions.All" as parameter

        Me.Restore(block, BlockStateOptions.All)
    End Sub
    Public Sub Restore(ByVal block As Block, ByVal options As BlockStateOptions)
        Me.Restore(block, Nothing, options)

        'Call "Restore" with "mappingsFromSourceToTargetBlocks = nothing" and the given options as parameter


    End Sub
    Public Sub Restore(ByVal block As Block, ByVal mappingsFromSourceToTargetBlocks As Dictionary(Of Block, Block))
        Me.Restore(block, mappingsFromSourceToTargetBlocks, BlockStateOptions.All)
    End Sub

    Public Sub Restore(ByVal block As Block, ByVal mappingsFromSourceToTargetBlocks As Dictionary(Of Block, Block), ByVal options As BlockStateOptions)

        'If the block is a Limited resource block and the RestoreOption contains BlockStateOptions.Resource, then index of limited resource will be set as the block state resource index

        If TypeOf block Is ILimitedResource AndAlso (options And BlockStateOptions.Resource) = BlockStateOptions.Resource Then
            ' If the index was not captured, this writes the default of -1.
            DirectCast(block, ILimitedResource).Index = m_ResourceIndex
        End If

        'If the restore option is link and current block or block state is block then link between state and block will be reconstructed.  we should not reconstruct the links on a block if one of the links
        'ends is not on the block (it was dropped by the user on the canvas). m_InputLinks/m_OutputLinks contains links that start from block.
        If (options And BlockStateOptions.Links) = BlockStateOptions.Links Then

            ' First, gather the list of all links
            Dim links As New List(Of Link)
            links.AddRange(Me.m_InputLinks)
            links.AddRange(Me.m_OutputLinks)

            ' Links are held by reference, so their ports still belong to the blocks they were
            ' captured from. The new block's ports are looked up by name.
            For Each link As Link In links
                ' Second, get the block references from the link, but take the blocks from the newly created block
                Dim fromBlock As Block = link.FromPort.Block
                Dim toBlock As Block = link.ToPort.Block
                'If dictionary is asked for, set the from and to blocks properly
                If (mappingsFromSourceToTargetBlocks IsNot Nothing) Then
                    ' Blocks missing from the mapping are used as they are.
                    fromBlock = If(mappingsFromSourceToTargetBlocks.ContainsKey(fromBlock), mappingsFromSourceToTargetBlocks(fromBlock), fromBlock)
                    toBlock = If(mappingsFromSourceToTargetBlocks.ContainsKey(toBlock), mappingsFromSourceToTargetBlocks(toBlock), toBlock)
                End If
                ' If the exported port is not on the parent, use the port with its actual name, else use the remapped dynamicName. 
                ' Both cases are managed prior to this refactoring, and the dynamicName is not consistently ordered when creating the the exported port. We assume this is not a problem...
                If fromBlock Is block OrElse toBlock Is block Then
                    Dim outputPort As IOutputPort
                    Dim intputPort As IInputPort

                    ' Third, determine the real port
                    Dim exportedPort As IPort = TryCast(link.FromPort, ExportedInputPort)
                    If exportedPort Is Nothing Then
                        outputPort = fromBlock.OutputPorts(link.FromPort.Name)
                    Else
                        outputPort = DirectCast(fromBlock.InputPorts(link.FromPort.Name), IOutputPort)
                    End If
                    Dim exportedOutputPort As ExportedOutputPort = TryCast(link.ToPort, ExportedOutputPort)
                    If exportedOutputPort Is Nothing Then
                        intputPort = DirectCast(toBlock.InputPorts(link.ToPort.Name), IInputPort)
                    Else
                        intputPort = toBlock.OutputPorts(link.ToPort.Name)
                    End If

                    ' Fourth, create the link if possible
                    If Not outputPort Is Nothing AndAlso Not intputPort Is Nothing Then
                        If CanLinkPortsTogether(outputPort, intputPort) Then
                            Block.CreateLink(outputPort, intputPort)
                        End If
                    End If
                End If
            Next
        End If

        'Last, determine whether to restore the output port formats on the new block.

        If (options And BlockStateOptions.Formats) = BlockStateOptions.Formats Then
            For Each outputPort As IOutputPort In block.OutputPorts
                ' Ports with an empty name, or with no saved entry, keep their current format.
                If Not String.IsNullOrEmpty(outputPort.Name) AndAlso Me.m_OutputFormats.ContainsKey(outputPort.Name) Then
                    outputPort.Format = Me.m_OutputFormats.Item(outputPort.Name)
                End If
            Next
        End If

        If (options And BlockStateOptions.Visibility) = BlockStateOptions.Visibility Then
            block.ApplyVisibilityStringToPorts(m_InputPortsVisibility, True)
            block.ApplyVisibilityStringToPorts(m_OutputPortsVisibility, False)
        End If

        If (options And BlockStateOptions.Collapsibility) = BlockStateOptions.Collapsibility Then
            Dim collapisbleBlock As ICollapsibleBlock = TryCast(block, ICollapsibleBlock)
            If Not collapisbleBlock Is Nothing Then
                ' The saved flag applies only if the block can still collapse. Otherwise the block
                ' ends up expanded.
                collapisbleBlock.Collapsed = collapisbleBlock.CanCollapse() And Me.Collapsed
            End If
        End If

        'If the restore option is page setup and block state is composite block or block has UserCustomizable set to True, then Page setup property will be restored
        If (options And BlockStateOptions.PageSetup) = BlockStateOptions.PageSetup AndAlso Not m_PageSetup Is Nothing Then

            Dim composite As CompositeBlock = TryCast(block, CompositeBlock)
            If Not composite Is Nothing AndAlso composite.UserCustomizable Then
                composite.PageSetup.CopyFrom(m_PageSetup)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Remove the port format properties for the given Port on the block
    ''' </summary>
    ''' <param name="port">The port whose format properties need to be removed from Block  state</param>
    Public Sub RemovePortFormat(ByVal port As IOutputPort)
        If Me.OutputFormats.ContainsKey(port.Name) Then
            Me.OutputFormats.Remove(port.Name)
        End If
    End Sub

#End Region

#Region "Methods (Private)"
    'Verify if we can link the IInputPort and an IOutputPort on a block
    Private Function CanLinkPortsTogether(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort) As Boolean

        'We'll get the documents of the blocks for which we need to create a link.
        Dim fromDoc As IDrawingDocument = fromPort.Block.Document
        Dim toDoc As IDrawingDocument = toPort.Block.Document

        'We need to check if the fromPort is a port from an exported input block.
        Dim fromExportedPort As ExportedInputPort = TryCast(fromPort, ExportedInputPort)
        ' An exported port sits on the inner drawing of its composite block, so that block stands
        ' in as the document for the comparison.
        If Not fromExportedPort Is Nothing Then
            'For exported ports, the document will be the block it belongs instead of the documentthe actual document.
            fromDoc = fromExportedPort.Block
        End If

        ' We need to check if the toPort is a port from an exported output block
        Dim toExportedPort As ExportedOutputPort = TryCast(toPort, ExportedOutputPort)
        If Not toExportedPort Is Nothing Then
            'For exported ports, the document will be the block it belongs instead of the documentthe actual document.
            toDoc = toExportedPort.Block
        End If

        'Finally, if the from and to documents are the same, it means that we booth ports share the same document and we can link them together.
        Return fromDoc Is toDoc
    End Function
#End Region

End Class
End Namespace
