Imports System.Xml
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compatibility

    ''' <summary>
    ''' Represents a BlockConversionRule, which is a ConversionRule that purpose is to provide automatically generated ConversionRuleAction that will convert all instances of a given block type into all instances of another given block type.
    ''' </summary>
    Public Class BlockConversionRule
        Inherits ProjectConversionRule

        Private m_AutoCreateLinks As Boolean

        Private m_FromType As Type
        Private m_ToType As Type

        ''' <summary>
        ''' Added to the old index when no parent mapping supplies one. For example, old index 3
        ''' with offset 10 gives 13.
        ''' </summary>
        Private m_IndexOffset As Integer

        'Flag to override the Resource's ResourceFormat that may be specified
        'for ILimitedResource-based resource instances, when the Block conversion rule is
        'used as an indexed resource type change only.
        Private m_OverrideResourceFormat As Boolean


        ''' <summary>
        ''' Gets/sets whether links should be automatically created to the newly created blocks, or if they should be left unconnected.
        ''' </summary>
        Public Property AutoCreateLinks As Boolean
            Get
                Return m_AutoCreateLinks
            End Get
            Set(value As Boolean)
                m_AutoCreateLinks = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the current block type.
        ''' </summary>
        Public Property FromType As Type
            Get
                Return m_FromType
            End Get
            Set(value As Type)
                m_FromType = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the new block type.
        ''' </summary>
        Public Property ToType As Type
            Get
                Return m_ToType
            End Get
            Set(value As Type)
                m_ToType = value
            End Set
        End Property


        ''' <summary>
        ''' Creates a new BlockConversionRule instance.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Creates a new BlockConversionRule instance.
        ''' </summary>
        Public Sub New(ByVal xmlNode As XmlNode)
            MyBase.New(xmlNode)

            ' A missing attribute defaults to true. Any value other than "true", in any case,
            ' turns link recreation off.
            m_AutoCreateLinks = String.Equals(Braretix.Shared.Xml.XmlTools.GetAttributeValue("autoCreateLinks", xmlNode, "true"), "true", StringComparison.InvariantCultureIgnoreCase)
            ' Defaults to 0. A non-numeric value makes CInt throw, so construction fails.
            m_IndexOffset = CInt(Braretix.Shared.Xml.XmlTools.GetAttributeValue("indexOffset", xmlNode, 0))

            Dim fromTypeName As String = Braretix.Shared.Xml.XmlTools.GetAttributeValue("from", xmlNode)
            Dim toTypeName As String = Braretix.Shared.Xml.XmlTools.GetAttributeValue("to", xmlNode)

            'Add support for explicitly overriding the ResourceFormat when
            'BlockConversionRule is used as an indexed resource type change only.
            If Boolean.TryParse(Braretix.Shared.Xml.XmlTools.GetAttributeValue("overrideResourceFormat", xmlNode), m_OverrideResourceFormat) = False Then
                m_OverrideResourceFormat = False
            End If

            ' A leading dot is shorthand for the blocks namespace. For example, ".X" becomes
            ' "Braretix.Gpl.Model.Shapes.Blocks.X".
            If fromTypeName.StartsWith(".") Then
                fromTypeName = "Braretix.Gpl.Model.Shapes.Blocks" & fromTypeName
            End If
            If toTypeName.StartsWith(".") Then
                toTypeName = "Braretix.Gpl.Model.Shapes.Blocks" & toTypeName
            End If

            ' Type.GetType returns Nothing for a name it cannot resolve, and InternalRun then
            ' converts nothing. Without an assembly-qualified name, only the calling assembly and
            ' mscorlib are searched.
            m_FromType = Type.GetType(fromTypeName)
            m_ToType = Type.GetType(toTypeName)
        End Sub


        ''' <summary>
        ''' Runs the current rule for the specified Project and Platform.
        ''' </summary>
        Protected Overrides Function InternalRun(ByVal project As Project, _
                                                 ByVal platform As Platforms.Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
            ' The parent output is kept so that index mappings from an earlier resource copy can
            ' be consulted.
            Dim out As New BlockConversionRuleOutput(Me, parentOutput)

            If m_FromType IsNot Nothing AndAlso m_ToType IsNot Nothing Then

                Dim candidateBlocks As List(Of Shape) = project.GetShapesOfType(m_FromType)

                For Each candidateBlock As Shape In candidateBlocks

                    ' Do not convert if already the correct new block type
                    If candidateBlock.[GetType]() Is m_ToType Then
                        Continue For
                    End If

                    ' Shapes that are not blocks, and blocks failing the rule's condition, are
                    ' left unchanged.
                    If TypeOf candidateBlock Is Block AndAlso EvaluateConditionOnObject(candidateBlock) Then
                        Dim oldBlock As Block = DirectCast(candidateBlock, Block)
                        Dim newBlock As Block = DirectCast(Activator.CreateInstance(m_ToType), Block)

                        Dim changeInfo As New BlockConversionChangeInfo(oldBlock, newBlock)

                        NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying block '{0}' into block '{1}'.", oldBlock.ProgrammaticName, newBlock.ProgrammaticName)

                        ' Links are captured now because RecreateLinks needs them after the old
                        ' block has been removed.
                        For Each inputPort As IInputPort In oldBlock.InputPorts
                            Dim inputLink As Link = inputPort.GetIncomingLink
                            If inputLink IsNot Nothing Then
                                changeInfo.OldInputLinks.Add(inputLink)
                            End If
                        Next

                        For Each outputPort As IOutputPort In oldBlock.OutputPorts
                            ' Note: Each output port can be connected to multiple input ports.
                            changeInfo.OldOutputLinks.AddRange(outputPort.GetOutgoingLinks)
                        Next

                        ' Copy property values before adding the new block to the document, in case a Property Validator needs information on the old block that cannot be determined after adding the block (for example, the state of execution of the new or old block).
                        oldBlock.CopyShapeProperties(newBlock)

                        ' Assigned only when both blocks are limited resources, and read back only
                        ' in that same case.
                        Dim previousAutoAssign As Boolean

                        ' Handle index resetting
                        If TypeOf oldBlock Is ILimitedResource AndAlso TypeOf newBlock Is ILimitedResource Then
                            previousAutoAssign = DirectCast(newBlock, ILimitedResource).IndexProperty.AutoAssign

                            DirectCast(newBlock, ILimitedResource).IndexProperty.AutoAssign = False 'temporarily set AutoAssign at false, so that the index can be set to a valid value

                            DirectCast(newBlock, ILimitedResource).IndexProperty.ResourceIndex = -1 'set index to -1, so it has an INVALID_INDEX index value, but its value isn't checked when adding the new block to the Document
                            DirectCast(newBlock, ILimitedResource).Index = -1 'redo the same for the Index property, just to be sure.
                        End If

                        oldBlock.Document.Shapes.Add(newBlock)

                        oldBlock.Remove()

                        out.Changes.Add(changeInfo)

                        'Perform the resource index assignment after having added the new block
                        'into the Document. This is required since the index will fail to be removed from the
                        'ResourceManager otherwise (since the resource doesn't have a Document yet).
                        If TypeOf oldBlock Is ILimitedResource AndAlso TypeOf newBlock Is ILimitedResource Then

                            Dim newResourceIndex As Integer = -1

                            'Verify if the output from the parent contains the index mapping
                            If TypeOf parentOutput Is AdvancedResourceCopyRuleOutput Then
                                For Each copyChange As AdvancedResourceCopyChangeInfo In DirectCast(parentOutput, AdvancedResourceCopyRuleOutput).Changes
                                    If DirectCast(oldBlock, ILimitedResource).ResourceType Is copyChange.OldResource.GetType AndAlso _
                                        DirectCast(newBlock, ILimitedResource).ResourceType Is copyChange.NewResource.GetType AndAlso _
                                    DirectCast(oldBlock, ILimitedResource).Index = copyChange.OldResource.Index Then
                                        newResourceIndex = copyChange.NewResource.Index
                                        Exit For
                                    End If
                                Next
                            End If

                            Try
                                ' A negative old index leaves the new block at the -1 set above.
                                If DirectCast(oldBlock, ILimitedResource).Index >= 0 Then
                                    If newResourceIndex < 0 Then
                                        newResourceIndex = DirectCast(oldBlock, ILimitedResource).Index + m_IndexOffset
                                    End If

                                    If m_OverrideResourceFormat = True Then
                                        'Cleaning the resource format for this object.
                                        Dim resourceInfo As Configuration.ResourceUsageInfo = project.ResourceManager.GetResourceInfo(DirectCast(newBlock, ILimitedResource).ResourceType, newResourceIndex, True)
                                        If resourceInfo IsNot Nothing Then
                                            If resourceInfo.ResourceUsers.Count = 0 Then
                                                resourceInfo.ResourceFormat = Nothing
                                            End If
                                        End If
                                    End If

                                    DirectCast(newBlock, ILimitedResource).Index = newResourceIndex
                                End If
                            Catch ex As Exception
                                DirectCast(newBlock, ILimitedResource).Index = 0
                            End Try

                            ' Restored on both the normal and the fallback path.
                            DirectCast(newBlock, ILimitedResource).IndexProperty.AutoAssign = previousAutoAssign
                        End If

                        ' When this is off, the new block stays unconnected, but the old links are
                        ' still kept in changeInfo.
                        If m_AutoCreateLinks = True Then
                            RecreateLinks(changeInfo)
                        End If
                    End If
                Next
            End If

            Return out
        End Function

        ''' <summary>
        ''' Rebuilds each captured link on the new block by matching port names. If a port lookup
        ''' yields Nothing, that link is not recreated.
        ''' </summary>
        Private Sub RecreateLinks(ByVal changeInfo As BlockConversionChangeInfo)
            Dim inputPort As IInputPort = Nothing
            Dim outputPort As IOutputPort = Nothing

            For Each link As Link In changeInfo.OldInputLinks
                inputPort = DirectCast(changeInfo.NewBlock.InputPorts(link.ToPort.Name), IInputPort)
                ' A link from the old block to itself is redirected to the new block's own output
                ' port.
                If link.FromPort.Block Is changeInfo.OldBlock Then
                    outputPort = DirectCast(changeInfo.NewBlock.OutputPorts(link.FromPort.Name), IOutputPort)
                Else
                    outputPort = link.FromPort
                End If

                If outputPort IsNot Nothing AndAlso inputPort IsNot Nothing Then
                    ' Only the source side is relaxed here. The output loop relaxes the target
                    ' side instead.
                    Block.CreateLink(outputPort, inputPort, New LinkCreationOptions With {.AllowLinkFromProgramOnlyPort = True})
                End If
            Next

            For Each link As Link In changeInfo.OldOutputLinks
                outputPort = DirectCast(changeInfo.NewBlock.OutputPorts(link.FromPort.Name), IOutputPort)
                If link.ToPort.Block Is changeInfo.OldBlock Then
                    inputPort = DirectCast(changeInfo.NewBlock.InputPorts(link.ToPort.Name), IInputPort)
                Else
                    inputPort = link.ToPort
                End If

                If outputPort IsNot Nothing AndAlso inputPort IsNot Nothing Then
                    Block.CreateLink(outputPort, inputPort, New LinkCreationOptions With {.AllowLinkToProgramOnlyPort = True})
                End If
            Next
        End Sub

    End Class

End Namespace
