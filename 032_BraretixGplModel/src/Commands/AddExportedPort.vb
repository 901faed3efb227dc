Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Commands

	''' <summary>
	''' Any port that is not an ExportedInputPort goes to OutputPorts. Undo removes the same
	''' instance from the same collection and touches no links itself.
	''' </summary>
	Public Class AddExportedPort
		Inherits Command

		Private m_Block As CompositeBlock
		Private m_Port As ExportedPort

		''' <summary>
		'''     Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			If TypeOf (m_Port) Is ExportedInputPort Then
				m_Block.InputPorts.Remove(m_Port)
			Else
				m_Block.OutputPorts.Remove(m_Port)
			End If
		End Sub

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()
			If TypeOf (m_Port) Is ExportedInputPort Then
				m_Block.InputPorts.Add(m_Port)
			Else
				m_Block.OutputPorts.Add(m_Port)
			End If
		End Sub

		''' <summary>
		'''     Creates a new instance of the <see cref="AddExportedPort"/> class.
		''' </summary>
		''' <param name="block">The source <see cref="CompositeBlock"/>.</param>
		''' <param name="port">The port to add.</param>
		Public Sub New(ByVal block As CompositeBlock, ByVal port As ExportedPort)
			MyBase.New()
			m_Block = block
			m_Port = port

		End Sub

	End Class

End Namespace
