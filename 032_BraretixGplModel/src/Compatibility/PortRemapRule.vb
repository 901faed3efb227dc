' Rewires links after a block conversion. For each change listed by the parent
' BlockConversionRuleOutput, it finds the old block's links on the port named FromName and
' recreates them on the new block's port named ToName. IsInput chooses whether incoming links
' (input side) or outgoing links (output side) are examined. The settings come from the XML node's
' attributes "type", "from" and "to".
Imports Braretix.Gpl.Model.Shapes

Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Tools.ObjectTools
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Compatibility

    ''' <summary>
    ''' Represents a rule to remap a port from one type to another in a connection.
    ''' </summary>
    ''' <remarks>
    ''' This rule supports only connections using the following named ports:
    ''' <list type="bullet">
    ''' <item>Link with another named port (e.g: Port1 (port1) -> Port3 (port3))</item>
    ''' </list>
    ''' </remarks>
    Public Class PortRemapRule
        Inherits ProjectConversionRule

        ''' <summary>
        ''' True only when the type attribute equals "input"; any other value makes the rule remap
        ''' output links.
        ''' </summary>
        Private m_IsInput As Boolean
        ''' <summary>
        ''' Matched against old port names without regard to case.
        ''' </summary>
        Private m_FromName As String
        ''' <summary>
        ''' Passed unchanged as the key into the new block's InputPorts or OutputPorts.
        ''' </summary>
        Private m_ToName As String

#Region "Properties"
        Public Property IsInput() As Boolean
            Get
                Return Me.m_IsInput
            End Get
            Set(ByVal value As Boolean)
                Me.m_IsInput = value
            End Set
        End Property

        Public Property FromName() As String
            Get
                Return Me.m_FromName
            End Get
            Set(ByVal value As String)
                Me.m_FromName = value
            End Set
        End Property

        Public Property ToName() As String
            Get
                Return Me.m_ToName
            End Get
            Set(ByVal value As String)
                Me.m_ToName = value
            End Set
        End Property
#End Region

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal xmlNode As XmlNode)
            MyBase.New(xmlNode)
            ' The comparison ignores case, so "Input" and "INPUT" also set IsInput.
            Me.m_IsInput = String.Equals(XmlTools.GetAttributeValue("type", xmlNode), "input", StringComparison.InvariantCultureIgnoreCase)
            Me.m_FromName = XmlTools.GetAttributeValue("from", xmlNode)
            Me.m_ToName = XmlTools.GetAttributeValue("to", xmlNode)
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Runs the rule.
        ''' </summary>
        ''' <param name="project">Project in which to run.</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
		Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
            ' The change list exists only on a BlockConversionRuleOutput. Any other parent output,
            ' including Nothing as passed to top-level rules by ProjectConverter.ConvertProject,
            ' is rejected.
            If Not TypeOf parentOutput Is BlockConversionRuleOutput Then
                Throw New InvalidOperationException("The PortRemap rule can only be used as a child rule of a BlockConversion.")
            End If

            Dim parentRuleOutput As BlockConversionRuleOutput = CType(parentOutput, BlockConversionRuleOutput)

            ' Each change pairs an old block with its replacement. Links are read from the old
            ' block and recreated on NewBlock.
            For Each change As BlockConversionChangeInfo In parentRuleOutput.Changes
                If Me.m_IsInput Then
                    For Each link As Link In change.OldInputLinks
                        ' For example, with FromName "Level1", an old link ending at port "LEVEL1"
                        ' matches, and a new link is made from the same source port to the new
                        ' block's input port ToName.
                        If link.ToPort.Name.Equals(Me.m_FromName, StringComparison.InvariantCultureIgnoreCase) Then
                            ' The old link is left in place; only a new link is added.
                            Shapes.Blocks.Block.CreateLink(link.FromPort, CType(change.NewBlock.InputPorts(Me.m_ToName), IInputPort))
                        End If
                    Next
                Else
                    For Each link As Link In change.OldOutputLinks
                        If link.FromPort.Name.Equals(Me.m_FromName, StringComparison.InvariantCultureIgnoreCase) Then
                            Shapes.Blocks.Block.CreateLink(CType(change.NewBlock.OutputPorts(Me.m_ToName), IOutputPort), link.ToPort)
                        End If
                    Next
                End If
            Next

			' Returns a plain output with no changes. Base Run hands it to this rule's own
			' children as their parent output.
			Return New ConversionRuleOutput(Me, parentOutput)
		End Function

    End Class

End Namespace
