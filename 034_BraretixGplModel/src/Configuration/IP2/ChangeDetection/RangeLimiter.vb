Imports Braretix.Gpl.Model.Configuration.Resource
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.IP2.ChangeDetection

	Public Class IP2ControlNumericArrayGfxConfigurationAnalyzer
		Inherits IP2ResourceGfxConfigurationAnalyzer

		Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
			' Matches this resource type and any type derived from it.
			Return GetType(IP2ControlNumericArrayResource).IsAssignableFrom(resourceType)
		End Function

	End Class

	Public Class IP2SortControlNumericArrayGfxConfigurationAnalyzer
		Inherits IP2ResourceGfxConfigurationAnalyzer

		Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
			Return GetType(IP2SortControlNumericArrayResource).IsAssignableFrom(resourceType)
		End Function

	End Class

	Public Class RuntimeConfigModifierHelper

		''' <summary>
		''' Parses the project to find the first block of a given type with a connected physically input port.
		''' </summary>
		''' <param name="resource">The resource to be used to find the blocks.</param>
		''' <param name="blockType">The type of the block to search.</param>
		''' <param name="inputPortName">The name of the input port of the block that needs to be connected.</param>
		''' <returns>The block if it exists, Nothing otherwise.</returns>
		''' <remarks>
		''' 	Created	09/10/2014
		''' </remarks>
		Public Shared Function GetFirstResourceUserBlockWithConnectedInputPort(ByVal resource As ResourceUsageInfo, ByVal blockType As Type, ByVal inputPortName As String) As Block

			' A missing resource gives Nothing instead of an exception.
			If resource Is Nothing Then Return Nothing

			Dim allBlocksOfSpecificType As New List(Of Block)()

			' OfType drops users that are not blocks; ToList takes a snapshot before iterating.
			For Each userBlock As Block In resource.ResourceUsers.Select(Function(r) r.User).OfType(Of Block)().ToList()
				' IsAssignableFrom also accepts subclasses of blockType, not only the exact type.
				If blockType.IsAssignableFrom(userBlock.GetType()) Then
					allBlocksOfSpecificType.Add(userBlock)
				End If
			Next

			Return GetFirstBlockWithConnectedInputPort(allBlocksOfSpecificType, inputPortName)
		End Function

		''' <summary>
		''' Parses the project to find the first generic block of a given type with a connected physically input port.
		''' </summary>
		''' <param name="project">The project to be used to find the blocks.</param>
		''' <param name="blockType">The type of the block to search.</param>
		''' <param name="inputPortName">The name of the input port of the block that needs to be connected.</param>
		''' <returns>The block if it exists, Nothing otherwise.</returns>
		''' <remarks>
		''' 	Created	09/10/2014
		''' </remarks>
		Public Shared Function GetFirstGenericBlockWithConnectedInputPort(ByVal project As Project, ByVal blockType As Type, ByVal inputPortName As String) As Block

			If project Is Nothing Then Return Nothing

			Dim allBlocksOfSpecificType As New List(Of Block)()

			For Each projectShape As Shape In project.GetShapesOfType(blockType).ToList()
				' The shapes returned are checked again, and only those deriving from Block are
				' kept.
				If GetType(Block).IsAssignableFrom(projectShape.GetType()) Then
					allBlocksOfSpecificType.Add(DirectCast(projectShape, Block))
				End If
			Next

			Return GetFirstBlockWithConnectedInputPort(allBlocksOfSpecificType, inputPortName)
		End Function

		Private Shared Function GetFirstBlockWithConnectedInputPort(ByVal blocks As List(Of Block), ByVal inputPortName As String) As Block

			If blocks Is Nothing Then Return Nothing

			' Blocks are tried in list order, so the first one whose named port is physically
			' connected wins; an empty list gives Nothing.
			For Each candidateBlock As Block In blocks

				' TryCast gives Nothing when the port is not an IInputPort, and that block is
				' skipped.
				Dim inputPort As IInputPort = TryCast(candidateBlock.InputPorts(inputPortName), IInputPort)

				If inputPort IsNot Nothing AndAlso inputPort.IsConnectedPhysically() Then Return candidateBlock
			Next

			Return Nothing

		End Function
	End Class

End Namespace
