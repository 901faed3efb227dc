' Swaps a set of blocks for blocks of another type as one composite command. It keeps their
' bounds, description, port settings and every link whose ports can be matched again.
' ReplaceBlocks gets the target element and equivalent port names from the manager.
' InitializeNewBlocks then builds an old-to-new block map plus the affected links, and the command
' deletes those links, swaps each block and recreates each link. TryGetPort matches ports by
' instance, then by name, then by equivalent names.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Commands


Namespace BlockReplace

    Public Class BlockPlacer

        ''' <summary>
        ''' Set only by the constructor; ReplaceBlocks reads all group and port-name data through
        ''' it.
        ''' </summary>
        Private _Manager As BlockReplaceManager

        Public ReadOnly Property Manager As BlockReplaceManager
            Get
                Return _Manager
            End Get
        End Property

        Public Sub New(ByVal value As BlockReplaceManager)
            _Manager = value
        End Sub


        ''' <summary>
        ''' Old and new blocks both use the document stored on the old block, so the document
        ''' parameter only receives the finished command.
        ''' </summary>
        Public Sub ReplaceBlocks(ByVal oldBlocks As IEnumerable(Of Block), ByVal newType As Type, ByVal document As IDrawingDocument)
            Dim newGroup As BlockReplaceGroupInfo
            Dim newElement As BlockReplaceElementInfo
            Dim names As Dictionary(Of String, List(Of String))
            Dim commands As New CompositeCommand

            'We assume that the parameters are valid

            newGroup = Manager.GetGroup(newType)
            newElement = newGroup.GetElement(newType)
            names = Manager.GetEquivalentPortNames(newType, newGroup)

            ' Empty when newType is not a Block type, in which case an empty composite is still
            ' executed and added.
            Dim results As BlockReplaceData = InitializeNewBlocks(oldBlocks, newElement, newGroup, names)

            'First we delete the links
            For Each link In results.Links
                ' Queued first so every link touching an old block is gone before that block is
                ' removed.
                commands.Commands.Add(New DeleteLink(link))
            Next

            'Then we delete the blocks and we add the new blocks

            For Each kvp In results.Blocks
                commands.Commands.Add(New RemoveShape(kvp.Key.Document, kvp.Key))
                commands.Commands.Add(New AddShape(kvp.Key.Document, kvp.Value))
            Next


            'Finally we create the new links
            For Each link In results.Links
                ' Only a replaced end is redirected to its new block, so a link between two
                ' replaced blocks is rebuilt between both replacements.
                Dim outputSideBlock As Block = link.FromPort.Block
                If results.Blocks.ContainsKey(outputSideBlock) Then
                    outputSideBlock = results.Blocks(outputSideBlock)
                End If

                Dim inputSideBlock As Block = link.ToPort.Block
                If results.Blocks.ContainsKey(inputSideBlock) Then
                    inputSideBlock = results.Blocks(inputSideBlock)
                End If

                Dim result As CreateLink = Nothing

                ' A link is dropped when either end has no match, e.g. an old output "Out" with
                ' neither "Out" nor an equivalent name on the new block.
                If TryGetCreateLinkCommand(link, outputSideBlock, inputSideBlock, names, result) Then
                    commands.Commands.Add(result)
                End If
            Next

            commands.Execute()

            document.AddCommand(commands)
        End Sub


        ''' <summary>
        ''' Tries the same-direction ports first: the same instance, then the same name, then each
        ''' equivalent name in list order. Only when none of these cases applies does it try
        ''' exportedPorts, the opposite-direction collection, where a hit counts only if it is an
        ''' ExportedPort. When the name has an equivalence entry but no listed name exists in ports,
        ''' that case still wins, so exportedPorts is not searched and False is returned.
        ''' </summary>
        Private Function TryGetPort(ByVal ports As PortCollection, ByVal exportedPorts As PortCollection,
                                    ByVal referencePort As IPort,
                                    ByVal equivalentNames As Dictionary(Of String, List(Of String)), ByRef result As IPort) As Boolean
            result = Nothing


            Select Case True
                Case ports.Contains(referencePort)
                    result = referencePort

                Case Not ports(referencePort.Name) Is Nothing
                    result = ports(referencePort.Name)

                Case equivalentNames.ContainsKey(referencePort.Name)

                    For Each n In equivalentNames(referencePort.Name)
                        If Not ports(n) Is Nothing Then
                            result = ports(n)
                            Exit For
                        End If
                    Next

                Case Else
                    Select Case True
                        Case exportedPorts.Contains(referencePort)
                            result = referencePort

                        Case Not exportedPorts(referencePort.Name) Is Nothing
                            result = exportedPorts(referencePort.Name)

                        Case equivalentNames.ContainsKey(referencePort.Name)

                            For Each n In equivalentNames(referencePort.Name)
                                If Not exportedPorts(n) Is Nothing Then
                                    result = exportedPorts(n)
                                    Exit For
                                End If
                            Next

                        Case Else
                            Return False
                    End Select

                    ' Rejects a plain port of the opposite direction, so an input port named "Out"
                    ' never stands in for an output port.
                    If Not TypeOf result Is ExportedPort Then
                        result = Nothing
                    End If
            End Select

            Return Not result Is Nothing

        End Function

        ''' <summary>
        ''' For a block that was not replaced, the link's own port is in its collection and comes
        ''' back unchanged through the first case of TryGetPort.
        ''' </summary>
        Private Function TryGetCreateLinkCommand(ByVal referenceLink As Link, ByVal outputSideBlock As Block, ByVal inputSideBlock As Block,
                                                 ByVal equivalentportNames As Dictionary(Of String, List(Of String)), ByRef result As CreateLink) As Boolean
            Dim outputPort As IPort = Nothing
            Dim inputPort As IPort = Nothing

            If TryGetPort(outputSideBlock.OutputPorts, outputSideBlock.InputPorts, referenceLink.FromPort, equivalentportNames, outputPort) AndAlso
                TryGetPort(inputSideBlock.InputPorts, inputSideBlock.OutputPorts, referenceLink.ToPort, equivalentportNames, inputPort) Then

                result = New CreateLink(New Link(outputPort, inputPort))
                Return True
            Else
                Return False
            End If
        End Function

        Private Function InitializeNewBlocks(ByVal oldBlocks As IEnumerable(Of Block), ByVal newElement As BlockReplaceElementInfo, ByVal group As BlockReplaceGroupInfo, ByVal names As Dictionary(Of String, List(Of String))) As BlockReplaceData
            Dim results As New BlockReplaceData

            For Each oldBlock In oldBlocks


                ' The test does not depend on oldBlock, so either every block is replaced or none
                ' is.
                If GetType(Block).IsAssignableFrom(newElement.Type) Then
                    results.Blocks(oldBlock) = CreatesNewBlock(oldBlock, group.GetElement(oldBlock.GetType), newElement, names)

                    ' Gathered before any command runs, while the old block's link lists still
                    ' describe what must be deleted and rebuilt.
                    results.AddLinks(oldBlock)
                End If
            Next

            Return results
        End Function


        Private Function CreatesNewBlock(ByVal oldBlock As Block, ByVal oldElement As BlockReplaceElementInfo, ByVal newElement As BlockReplaceElementInfo, ByVal names As Dictionary(Of String, List(Of String))) As Block
            ' Requires a public parameterless constructor on newElement.Type; the new block's
            ' ports are the ones this default instance creates.
            Dim result As Block = CType(Activator.CreateInstance(newElement.Type), Block)

            'Input ports
            Dim originalPort As IPort = Nothing
            Dim oldCollapsible As CollapsibleBlock
            Dim newCollapsible As CollapsibleBlock


            For Each port In result.InputPorts

                ' The lookup runs in reverse: each new port is the reference searched on the old
                ' block, so old ports without a counterpart are left behind. A Visible setter that
                ' throws is ignored.
                If TryGetPort(oldBlock.InputPorts, oldBlock.OutputPorts, port, names, originalPort) Then
                    Try
                        port.Visible = originalPort.Visible
                    Catch ex As Exception

                    End Try
                End If
            Next

            'Output ports
            For Each port In result.OutputPorts
                If TryGetPort(oldBlock.OutputPorts, oldBlock.InputPorts, port, names, originalPort) Then
                    Try
                        port.Visible = originalPort.Visible
                    Catch ex As Exception

                    End Try

                    ' Only output ports take the old format, and it is cloned so the two blocks do
                    ' not share one object.
                    If CanCopyFormat(originalPort.Format, port.Format) Then
                        port.Format = originalPort.Format.Clone
                    End If
                End If
            Next

            result.Bounds = oldBlock.Bounds
            result.Description = oldBlock.Description

            ' oldCollapsible holds the new block and newCollapsible the old one. The new block is
            ' collapsed only when the old one was collapsed and the new one can collapse.
            oldCollapsible = TryCast(result, CollapsibleBlock)
            newCollapsible = TryCast(oldBlock, CollapsibleBlock)

            If Not newCollapsible Is Nothing AndAlso newCollapsible.Collapsed AndAlso
                Not oldCollapsible Is Nothing AndAlso oldCollapsible.CanCollapse Then
                oldCollapsible.Collapsed = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Checked in order: no old format gives False, no new format gives True, and different
        ''' format types give False. Engineering-unit formats need the same unit group name, and any
        ''' other matching type gives True.
        ''' </summary>
        Private Function CanCopyFormat(ByVal oldFormat As PortFormat, ByVal newFormat As PortFormat) As Boolean
            Select Case True
                Case oldFormat Is Nothing
                    Return False
                Case newFormat Is Nothing
                    Return True
                Case Not newFormat.GetType Is oldFormat.GetType
                    Return False
                Case TypeOf newFormat Is EngineeringUnitsFormat
                    Return DirectCast(newFormat, EngineeringUnitsFormat).Units.Group.Name.Equals(DirectCast(oldFormat, EngineeringUnitsFormat).Units.Group.Name)
                Case Else
                    Return True
            End Select
        End Function

    End Class

    Public Class BlockReplaceData
        Private _Links As List(Of Link)
        Public ReadOnly Property Links As List(Of Link)
            Get
                Return _Links
            End Get
        End Property

        Public ReadOnly Blocks As Dictionary(Of Block, Block)

        Public Sub New()
            Me._Links = New List(Of Link)

            Me.Blocks = New Dictionary(Of Block, Block)
        End Sub

        ''' <summary>
        ''' Contains keeps a link between two replaced blocks from being deleted and rebuilt twice.
        ''' Outgoing links from an ExportedInputPort and incoming links into an ExportedOutputPort
        ''' are not collected.
        ''' </summary>
        Public Sub AddLinks(ByVal block As Block)
            For Each link In block.OutgoingLinks
                If Not TypeOf link.FromPort Is ExportedInputPort AndAlso Not Links.Contains(link) Then
                    Me.Links.Add(link)
                End If
            Next

            For Each link In block.IncomingLinks
                If Not TypeOf link.ToPort Is ExportedOutputPort AndAlso Not Links.Contains(link) Then
                    Me.Links.Add(link)
                End If
            Next
        End Sub

    End Class

End Namespace
