Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility
''' <summary>
''' Represents the outputs pairs of <see cref="ResourceUsageInfo">ResourceUsageInfo</see> objects of the <see cref="FindResourcePairRule">FindResourcePairRule</see> class.
''' </summary>
Public Class FindResourcePairRuleOutput
	Inherits ConversionRuleOutput
	Implements IObjectPairsProvider

	''' <summary>
	''' Typed resource pairs. GetObjectPairs exposes them as Object pairs for any rule that accepts
	''' an IObjectPairsProvider.
	''' </summary>
	Private m_Pairs As List(Of KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo))

	''' <summary>
	''' Get the pairs of objects paired by the associated conversion rule.
	''' </summary>
	Public ReadOnly Property Pairs As List(Of KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo))
		Get
			Return m_Pairs
		End Get
	End Property

	''' <summary>
	''' Create a new instance of the <see cref="FindResourcePairRuleOutput">FindResourcePairRuleOutput</see> class.
	''' </summary>
	''' <param name="rule">The <see cref="FindResourcePairRule">FindResourcePairRule</see> that generated this output.</param>
	Public Sub New(ByVal rule As FindResourcePairRule)
		' No parent output is recorded.
		MyBase.New(rule, Nothing)

		m_Pairs = New List(Of KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo))()
	End Sub

	''' <summary>
	''' Create a new instance of the <see cref="FindResourcePairRuleOutput">FindResourcePairRuleOutput</see> class.
	''' </summary>
	''' <param name="rule">The <see cref="FindResourcePairRule">FindResourcePairRule</see> that generated this output.</param>
	''' <param name="parentRuleOutput">The <see cref="ConversionRuleOutput">ConversionRuleOutput</see> of the parent conversion rule.</param>
	Public Sub New(ByVal rule As FindResourcePairRule, ByVal parentRuleOutput As ConversionRuleOutput)
		MyBase.New(rule, parentRuleOutput)

		m_Pairs = New List(Of KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo))()
	End Sub

	''' <summary>
	''' Get the list of objects paired by the associated conversion rule.
	''' </summary>
	''' <returns>A <see cref="List(Of KeyValuePair(Of Object, Object))">List(Of KeyValuePair(Of Object, Object))</see> containing the pairs.</returns>
	Public Function GetObjectPairs() As List(Of KeyValuePair(Of Object, Object)) Implements IObjectPairsProvider.GetObjectPairs
		' A new list is built on each call, in the same order as Pairs, so changing it leaves
		' Pairs intact.
		Dim objectPairs As New List(Of KeyValuePair(Of Object, Object))()
		For Each pair As KeyValuePair(Of ResourceUsageInfo, ResourceUsageInfo) In Pairs
			' Keys stay ResourceUsageInfo instances, which is what makes StateTextToEnumRule
			' convert resources rather than blocks.
			objectPairs.Add(New KeyValuePair(Of Object, Object)(pair.Key, pair.Value))
		Next

		Return objectPairs
	End Function

End Class
End Namespace
