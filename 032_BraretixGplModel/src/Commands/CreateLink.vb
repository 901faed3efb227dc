Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Commands

	''' <summary>
	''' <para>Represents an action of creating a <see cref="Link"/>.</para>
	''' </summary>
	Public Class CreateLink
		Inherits Command

		#Region "Fields"

		Private m_Link As Link

		#End Region

		#Region "Methods"

		''' <summary>
		'''     Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			' Deletes the link now entering ToPort, which need not be the m_Link instance.
			Dim incomingLink As Link = m_Link.ToPort.GetIncomingLink()
			If Not incomingLink Is Nothing Then
				incomingLink.Delete()
			End If
		End Sub

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()
			' Ports are found again by name, so the link goes to the ports the blocks hold now. An
			' exported input port is a link source, found in InputPorts; an exported output port
			' is a target, found in OutputPorts.
			Dim outPort As Blocks.IOutputPort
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

			' When either lookup gives Nothing, no link is made.
			If Not outPort Is Nothing AndAlso Not inPort Is Nothing Then
				Block.CreateLink(outPort, inPort)
			End If
		End Sub

		''' <summary>
		'''     Creates a new instance of the <see cref="CreateLink" /> class.
		''' </summary>
		''' <param name="link">The <see cref="Link" /> to create.</param>
		Public Sub New(ByVal link As Link)
			MyBase.New()
			m_Link = link
		End Sub

		#End Region

	End Class

End Namespace
