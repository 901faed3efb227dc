Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Platforms
Imports System.Xml

Namespace Compatibility

    ''' <summary>
    ''' A rule to convert a project from one platform to another.
    ''' </summary>
    Public MustInherit Class ProjectConversionRule

#Region "Properties"

		Private m_ChildrenRules As List(Of ProjectConversionRule)
        ''' -----------------------------------------------------------------------------
        ''' <value>
        ''' 	Gets a listing of ProjectConversionRule objects that are the children of this
        ''' 	rule.
        ''' </value>
        ''' <remarks>
        '''	Children rules are run following the order in which they are defined.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
		Public ReadOnly Property ChildrenRules() As List(Of ProjectConversionRule)
			Get
				Return Me.m_ChildrenRules
			End Get
		End Property

		Private m_Condition As String
#End Region

#Region "Methods"
		Protected Sub New()
			Me.m_ChildrenRules = New List(Of ProjectConversionRule)()
		End Sub

		Protected Sub New(ByVal xmlNode As XmlNode)
			Me.m_ChildrenRules = New List(Of ProjectConversionRule)()
			' A missing or empty condition makes EvaluateConditionOnObject accept every object.
			Me.m_Condition = XmlTools.GetAttributeValue("condition", xmlNode)

			For Each child As XmlNode In xmlNode.SelectNodes("child::*")
				' The element name selects the rule type, and an unknown name throws. The rule
				' class needs a public constructor taking an XmlNode.
				Me.ChildrenRules.Add(CType(Activator.CreateInstance(ProjectConverter.GetRuleTypeFromName(child.Name), child), ProjectConversionRule))
			Next
		End Sub

		Public Overridable Function Run(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
			' The rule's own step runs first. Its output becomes the parentOutput of each child,
			' and children run in document order.
			Dim output As ConversionRuleOutput = Me.InternalRun(project, platform, parentOutput)

			For Each subRule As ProjectConversionRule In Me.ChildrenRules
				' The outputs of the children are discarded; only this rule's output is returned.
				Call subRule.Run(project, platform, output)
			Next

			Return output
		End Function

		Protected Function EvaluateConditionOnObject(ByVal obj As Object) As Boolean
			If String.IsNullOrEmpty(Me.m_Condition) Then
				Return True
			Else
				Return CBool(Braretix.Shared.Tools.ObjectTools.IsFilterFits(obj, Me.m_Condition))
			End If
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Runs the rule.
        ''' </summary>
        ''' <param name="project">Project in which to run.</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
		Protected MustOverride Function InternalRun(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
#End Region

	End Class

End Namespace
