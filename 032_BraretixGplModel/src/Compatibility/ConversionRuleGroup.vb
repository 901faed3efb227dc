' Gates a rule run on three optional filter conditions read from XML attributes. Run checks the
' project and platform conditions before anything else. If either fails, it returns a new output
' and skips the base run. Otherwise InternalRun can narrow the parent's object pairs by the
' source-object condition.
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools

Namespace Compatibility
<RuleName("Group")>
Public Class ConversionRuleGroup
	Inherits ProjectConversionRule

	Private m_ProjectCondition As String
	Public Property ProjectCondition() As String
		Get
			Return m_ProjectCondition
		End Get
		Set(ByVal value As String)
			m_ProjectCondition = value
		End Set
	End Property

	Private m_PlatformCondition As String
	Public Property PlatformCondition() As String
		Get
			Return m_PlatformCondition
		End Get
		Set(ByVal value As String)
			m_PlatformCondition = value
		End Set
	End Property

	Private m_SourceObjectCondition As String
	Public Property SourceObjectCondition() As String
		Get
			Return m_SourceObjectCondition
		End Get
		Set(value As String)
			m_SourceObjectCondition = value
		End Set
	End Property

	Public Sub New()

	End Sub

	Public Sub New(xmlNode As Xml.XmlNode)
		MyBase.New(xmlNode)

		m_ProjectCondition = XmlTools.GetattributeValue("projectCondition", xmlNode)
		m_PlatformCondition = XmlTools.GetattributeValue("platformCondition", xmlNode)
		m_SourceObjectCondition = XmlTools.GetAttributeValue("sourceObjectCondition", xmlNode)
	End Sub

	''' <summary>
	''' An empty or missing condition counts as a pass. The project check runs first, so when it
	''' fails the platform filter is never evaluated.
	''' </summary>
	Public Overrides Function Run(project As Project, platform As Platforms.Platform, parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		If Not String.IsNullOrEmpty(m_ProjectCondition) AndAlso Not ObjectTools.IsFilterFits(project, m_ProjectCondition) Then
			Return New ConversionRuleOutput(Me, parentOutput)
		End If

		If Not String.IsNullOrEmpty(m_PlatformCondition) AndAlso Not ObjectTools.IsFilterFits(platform, m_PlatformCondition) Then
			Return New ConversionRuleOutput(Me, parentOutput)
		End If

		Return MyBase.Run(project, platform, parentOutput)
	End Function

	''' <summary>
	''' The filter tests pair.Key, the source object, whereas CallMethodRule tests pair.Value. For
	''' example, with three parent pairs of which one key fits, the output holds that one pair. When
	''' there is no condition, or the parent has no pairs, the parent output itself is returned
	''' unchanged.
	''' </summary>
	Protected Overrides Function InternalRun(project As Project, platform As Platforms.Platform, parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		If Not String.IsNullOrEmpty(m_SourceObjectCondition) AndAlso TypeOf parentOutput Is IObjectPairsProvider Then
			Dim output As New GenericObjectPairRuleOutput(Me, parentOutput)

			For Each pair As KeyValuePair(Of Object, Object) In DirectCast(parentOutput, IObjectPairsProvider).GetObjectPairs()
				If ObjectTools.IsFilterFits(pair.Key, m_SourceObjectCondition) Then
					output.Pairs.Add(New KeyValuePair(Of Object, Object)(pair.Key, pair.Value))
				End If
			Next

			Return output
		Else
			Return parentOutput
		End If
	End Function

End Class
End Namespace
