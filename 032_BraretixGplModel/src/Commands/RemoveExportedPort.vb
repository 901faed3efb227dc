Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Collections

Namespace Commands

	Public Class RemoveExportedPort
		Inherits Command

		Private m_Block As CompositeBlock
		Private m_Port As ExportedPort
		Private m_Links As PowerList(Of Link) = New PowerList(Of Link)

		''' <summary>
		'''     Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			' The port must be back in its block before its links are rebuilt between the stored
			' ports.
			If TypeOf (m_Port) Is ExportedInputPort Then
				m_Block.InputPorts.Add(m_Port)
			Else
				m_Block.OutputPorts.Add(m_Port)
			End If

			For Each storedLink As Link In m_Links
				Block.CreateLink(storedLink.FromPort, storedLink.ToPort)
			Next
		End Sub

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()
			If TypeOf (m_Port) Is ExportedInputPort Then
				' Removes whichever port currently has this name, not necessarily the stored
				' instance.
				m_Block.InputPorts.Remove(m_Block.InputPorts(m_Port.Name))
			Else
				m_Block.OutputPorts.Remove(m_Block.OutputPorts(m_Port.Name))
			End If
		End Sub

		''' <summary>
		'''     Creates a new instance of the <see cref="RemoveExportedPort" /> class.
		''' </summary>
		''' <param name="block">The source <see cref="CompositeBlock" />.</param>
		''' <param name="port">The port to remove.</param>
		Public Sub New(ByVal block As CompositeBlock, ByVal port As ExportedPort)
			MyBase.New()
			m_Block = block
			m_Port = port

			' Set before the adds below, because GetIncomingLink can give Nothing for a port
			' without an incoming link.
			m_Links.AllowNullValues = False
			m_Links.AddRange(port.GetOutgoingLinks())
			' Links are captured at construction only, so links made to the port later are not
			' rebuilt by Undo.
			m_Links.Add(port.GetIncomingLink())
		End Sub

	End Class

End Namespace
