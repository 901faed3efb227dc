' Records deleting a link so that it can be undone. Execute deletes whatever link currently enters
' the stored link's target port. Undo creates a link between the stored link's ports again.
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Commands

	Public Class DeleteLink
		Inherits Command

		Private m_Link As Link

		''' <summary>
		'''     Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			Dim outPort As Blocks.IOutputPort
			' Ports are looked up again by name on their blocks, so the new link joins the ports
			' present now. An exported input port acts as the source and an exported output port
			' as the target. If either lookup gives Nothing, no link is created.
			If TypeOf m_Link.FromPort Is Blocks.ExportedInputPort Then
				outPort = DirectCast(Me.m_Link.FromPort.Block.InputPorts(m_Link.FromPort.Name), IOutputPort)
			Else
				outPort = DirectCast(Me.m_Link.FromPort.Block.OutputPorts(m_Link.FromPort.Name), IOutputPort)
			End If

			Dim inPort As Blocks.IInputPort
			If TypeOf m_Link.ToPort Is Blocks.ExportedOutputPort Then
				inPort = DirectCast(Me.m_Link.ToPort.Block.OutputPorts(m_Link.ToPort.Name), IInputPort)
			Else
				inPort = DirectCast(Me.m_Link.ToPort.Block.InputPorts(m_Link.ToPort.Name), IInputPort)
			End If

			If Not outPort Is Nothing AndAlso Not inPort Is Nothing Then
				Block.CreateLink(outPort, inPort)
			End If
		End Sub

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()
			Dim incomingLink As Link = m_Link.ToPort.GetIncomingLink()
			If Not incomingLink Is Nothing Then
				incomingLink.Delete()
			End If
		End Sub

		''' <summary>
		'''     Creates a new instance of the class.
		''' </summary>
		''' <param name="link">The <see cref="Link" /> to delete.</param>
		Public Sub New(ByVal link As Link)
			MyBase.New()
			m_Link = link
		End Sub

	End Class

End Namespace
