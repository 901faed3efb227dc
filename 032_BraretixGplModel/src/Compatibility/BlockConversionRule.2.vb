Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Tools.ObjectTools
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Compatibility

	'''<summary>
	''' Represents a rule to convert a block from one type to another.
	''' </summary>
	''' <remarks>
	''' This rule supports connections using the following named ports:
	''' <list type="bullet">
	''' <item>Link with a parameter/attribute (e.g: Level1 (parameter) -> AnalogValue (attribute))</item>
	''' <item>Link with a parameter (resource) using default value (e.g: Level. -> AnalogValue)</item>
	''' <item>Link with another named port (e.g: Port1 (port1) -> Port3 (port3))</item>
	''' </list>
	''' </remarks>
    Public Class BlockConversionRule
        Inherits ProjectConversionRule

        ''' <summary>
        ''' Left is the block type to find and right is the type that replaces it. Both are resolved
        ''' from the model assembly only.
        ''' </summary>
        Private m_LeftType As Type
        Private m_RightType As Type
        Private m_SpecialInputPortNames As Dictionary(Of String, String)
        Private m_SpecialOutputPortNames As Dictionary(Of String, String)

#Region "Properties"

        Public Property LeftType() As Type
            Get
                Return Me.m_LeftType
            End Get
            Set(ByVal value As Type)
                Me.m_LeftType = value
            End Set
        End Property

        Public Property RightType() As Type
            Get
                Return Me.m_RightType
            End Get
            Set(ByVal value As Type)
                Me.m_RightType = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the table of input ports that cannot follow the conversion rules.
        ''' </summary>
        ''' <remarks>The key is the name of the old block's port and the value the name of the new block's port.</remarks>
        Public Property SpecialInputPortNames() As Dictionary(Of String, String)
            Get
                Return Me.m_SpecialInputPortNames
            End Get
            Set(ByVal value As Dictionary(Of String, String))
                Me.m_SpecialInputPortNames = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the table of output ports that cannot follow the conversion rules.
        ''' </summary>
        ''' <remarks>The key is the name of the old block's port and the value the name of the new block's port.</remarks>
        Public Property SpecialOutputPortNames() As Dictionary(Of String, String)
            Get
                Return Me.m_SpecialOutputPortNames
            End Get
            Set(ByVal value As Dictionary(Of String, String))
                Me.m_SpecialOutputPortNames = value
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' This constructor only creates the empty port tables. LeftType and RightType must be set
        ''' before running.
        ''' </summary>
        Public Sub New()
            Me.m_SpecialOutputPortNames = New Dictionary(Of String, String)()
            Me.m_SpecialInputPortNames = New Dictionary(Of String, String)()
        End Sub

        Public Sub New(ByVal xmlNode As XmlNode)
            MyBase.New(xmlNode)
			Dim leftString As String = XmlTools.GetAttributeValue("leftTypeFullName", xmlNode)
			' Assembly.GetType returns Nothing for a name that is not in the model assembly
			' instead of throwing.
			Me.m_LeftType = GetType(Project).Assembly.GetType(leftString)
			Dim rightString As String = XmlTools.GetAttributeValue("rightTypeFullName", xmlNode)
			Me.m_RightType = GetType(Project).Assembly.GetType(rightString)

			Me.m_SpecialOutputPortNames = New Dictionary(Of String, String)()
			Me.m_SpecialInputPortNames = New Dictionary(Of String, String)()

			For Each linkNode As XmlNode In xmlNode.SelectNodes("InputLink")
				Dim oldName As String = XmlTools.GetAttributeValue("old", linkNode)
				Dim newName As String = XmlTools.GetAttributeValue("new", linkNode)

				' Dictionary.Add throws on a duplicate key, so two InputLink entries with the same
				' old name make the rule fail to load.
				Me.m_SpecialInputPortNames.Add(oldName, newName)
			Next

			For Each linkNode As XmlNode In xmlNode.SelectNodes("OutputLink")
				Dim oldName As String = XmlTools.GetAttributeValue("old", linkNode)
				Dim newName As String = XmlTools.GetAttributeValue("new", linkNode)

				' The same rule applies to OutputLink: each old port name may appear only once.
				Me.m_SpecialOutputPortNames.Add(oldName, newName)
			Next
		End Sub

		''' <summary>
		''' Copies the properties from one block to another.
		''' The values will be copied only if they have an identical property
		''' in the other one (same name and data type).
		''' </summary>
		''' <param name="oldBlock">Block to copy the properties from.</param>
		''' <param name="newBlock">Block to copy the properties to.</param>
		''' <remarks>
		''' </remarks>
		Private Sub CopyProperties(ByVal oldBlock As Block, ByVal newBlock As Block)
			' Unnamed properties are skipped because the new block's properties are matched by
			' name.
			For Each oldProp As Properties.ObjectProperty In (From p As Properties.ObjectProperty In oldBlock.Properties.Properties
															  Where Not String.IsNullOrEmpty(p.Name))
				Dim newProp As Properties.ObjectProperty = newBlock.Properties(oldProp.Name)

				' The property type must be the same Type object. A different or derived type
				' leaves the new block's value untouched.
				If newProp IsNot Nothing AndAlso newProp.PropertyType Is oldProp.PropertyType Then
					oldProp.CopyTo(newProp)
					newProp.Save()
				End If
			Next
		End Sub

		''' <summary>
		''' Handles the referenceable connections (to an attribute/parameter).
		''' </summary>
		''' <param name="oldBlock">Origin block</param>
		''' <param name="newBlock">Destination block</param>
		''' <remarks>
		''' </remarks>
		Private Sub HandleReferenceableConnections(ByVal oldBlock As Block, ByVal newBlock As Block)
			Dim specialPorts As Dictionary(Of String, String)

            ' Every referenceable shape must be an input or an output port. Any other shape aborts
            ' the conversion with an exception.
            For Each shape As IGraphicalObject In oldBlock.Composition.ReferenceableShapes
				'Get the list of special ports
				If TypeOf shape Is IInputPort Then
					specialPorts = Me.m_SpecialInputPortNames
				ElseIf TypeOf shape Is IOutputPort Then
					specialPorts = Me.m_SpecialOutputPortNames
				Else
					Throw New InvalidOperationException("Wrong type : the referenceable should be a port.")
				End If

				'Check if the referenceable is in the special list
				Dim targetName As String = Nothing
				' Ports listed in the XML tables take priority over the parameter matching below.
				If specialPorts.TryGetValue(CType(shape, IReferenceable).Name, targetName) Then
					'The referenceable is in the list: get the new port

					Dim newPort As IReferenceable = CType(newBlock.Referenceables(targetName), IReferenceable)

					If TypeOf shape Is IInputPort Then
						Dim inPort As IInputPort = CType(shape, IInputPort)

						'Get the incoming link of the old parameter/attribute
                        Dim i As Integer = 0
                        While i < inPort.IncomingLinks.Count
                            ' Each incoming link of the old port is recreated from the same source
                            ' onto the mapped new port.
                            Block.CreateLink(inPort.IncomingLinks(i).FromPort, CType(newPort, IInputPort))

                            i = i + 1
                        End While
                    ElseIf TypeOf shape Is IOutputPort Then
						Dim outPort As IOutputPort = CType(shape, IOutputPort)

						'Get the outgoing link of the old parameter/attribute
                        Dim i As Integer = 0
                        While i < outPort.OutgoingLinks.Count
                            ' Each outgoing link of the old port is recreated from the mapped new
                            ' port to the same target.
                            Block.CreateLink(CType(newPort, IOutputPort), outPort.OutgoingLinks(i).ToPort)

                            i = i + 1
                        End While
                    End If
				ElseIf Not CType(shape, IReferenceable).Resource Is Nothing AndAlso _
				 newBlock.Composition.OwnedResources.Contains(CType(shape, IReferenceable).Resource) Then
					'The referenceable is a parameter

					If TypeOf shape Is IInputPort Then
                        'Since the link does not have a particular port, it is necessary to copy
                        'the parameter's default value.
                        Dim newParam As Configuration.Parameter = DirectCast(newBlock.OwnedResources(CType(shape, IReferenceable).Resource.Name), Configuration.Parameter)
						' This branch is reached only when the old port's resource is also owned
						' by the new composition; otherwise the port is dropped silently. A
						' parameter input has no named counterpart, so the new input parameter
						' takes the parameter's value instead of a link.
						Dim inPort As InputParameter = DirectCast(newBlock.InputPorts(newParam.Name), InputParameter)

						inPort.Value = newParam.Value
                    Else
                        'Find an output port that is owned and has the same parent

                        Dim newPort As IOutputPort = Nothing
                        ' The first output port of the new block tied to the same resource wins.
                        ' If none matches, newPort stays Nothing.
                        For Each outPort As OutputPort In newBlock.OutputPorts
                            If newBlock.Composition.HasResource(outPort, CType(shape, IReferenceable).Resource) Then
                                newPort = outPort
                                Exit For
                            End If
						Next

						' DirectCast requires the old output to be an OutputParameter; any other
						' output port type throws here.
						Dim oldPort As OutputParameter = DirectCast(shape, OutputParameter)

                        'Get the outgoing link of the old parameter/attribute
                        Dim i As Integer = 0
                        While i < oldPort.OutgoingLinks.Count
                            Block.CreateLink(newPort, oldPort.OutgoingLinks(i).ToPort)

                            i = i + 1
                        End While
                    End If
				End If
			Next

		End Sub

		''' <summary>
		''' This override does not call the base Run. InternalRun is never used, and child rules are
		''' not run from here.
		''' </summary>
		Public Overloads Overrides Function Run(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
			Dim parent As AdvancedResourceCopyRuleOutput = DirectCast(parentOutput, AdvancedResourceCopyRuleOutput)
			Dim changesList As New List(Of BlockConversionChangeInfo)()
			' The list is registered with the parent output before it is filled, so the parent
			' sees every block converted below.
			parent.Changes.Add(changesList)
			Dim ruleOutput As BlockConversionRuleOutput = New BlockConversionRuleOutput(Me, changesList, parentOutput)

			For Each composite As Shapes.Blocks.CompositeBlock In project.GetShapes(Function(shape) TypeOf shape Is Shapes.Blocks.CompositeBlock)

                ' The old block is removed last because the steps before it read its properties
                ' and links. The new type needs a public parameterless constructor and must derive
                ' from Block.
                For Each block As Shapes.Blocks.Block In composite.Blocks(Function(b) IsTypeOf(b, Me.m_LeftType))

                    'Create the new block
                    Dim newBlock As Block = DirectCast(Activator.CreateInstance(Me.m_RightType), Shapes.Blocks.Block)

                    'Copy the properties
                    Me.CopyProperties(block, newBlock)

                    'Copy the links
                    Me.HandleReferenceableConnections(block, newBlock)

                    'Paste the block
                    composite.Blocks.Add(newBlock)

                    'Paste the links between the newly created block's ports
                    composite.PasteDetatchedLinks(DirectCast(newBlock, IReferenceable), block.Composition.ReferenceableShapes, True)

                    'Keep track of what was changed
                    ruleOutput.Changes.Add(New BlockConversionChangeInfo(block, newBlock, platform))

                    'Remove the old resource
                    composite.Blocks.Remove(block)

                Next
            Next

            'Return the info
            Return ruleOutput
		End Function

		Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
			' This always returns Nothing; it is bypassed because Run is overridden.
			Return Nothing
		End Function
#End Region

	End Class

End Namespace
