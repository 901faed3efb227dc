Namespace Compatibility
''' <summary>
''' Represents the output of a generic rule. That is, a rule that doesn't change the type of target object, but only values.
''' </summary>
Public Class GenericObjectPairRuleOutput
	Inherits ConversionRuleOutput
	Implements IObjectPairsProvider

	''' <summary>
	''' Filled by the rule that creates this output. Keys are the source objects and values the
	''' targets, as ObjectCopyRule reads them.
	''' </summary>
	Private m_Pairs As List(Of KeyValuePair(Of Object, Object))

	''' <summary>
	''' Get the pairs of objects associated with this conversion rule.
	''' </summary>
	Public ReadOnly Property Pairs As List(Of KeyValuePair(Of Object, Object))
		Get
			Return m_Pairs
		End Get
	End Property

	''' <summary>
	''' Create a new instance of the <see cref="GenericObjectPairRuleOutput">GenericObjectPairRuleOutput</see> class.
	''' </summary>
	''' <param name="rule">The <see cref="ProjectConversionRule">ProjectConversionRule</see> that generated this output.</param>
	Public Sub New(ByVal rule As ProjectConversionRule)
		' No parent output is recorded.
		MyBase.New(rule, Nothing)

		m_Pairs = New List(Of KeyValuePair(Of Object, Object))()
	End Sub

	''' <summary>
	''' Create a new instance of the <see cref="GenericObjectPairRuleOutput">GenericObjectPairRuleOutput</see> class.
	''' </summary>
	''' <param name="rule">The <see cref="ProjectConversionRule">ProjectConversionRule</see> that generated this output.</param>
	''' <param name="parentRuleOutput">The <see cref="ConversionRuleOutput">ConversionRuleOutput</see> of the parent conversion rule.</param>
	Public Sub New(ByVal rule As ProjectConversionRule, ByVal parentRuleOutput As ConversionRuleOutput)
		MyBase.New(rule, parentRuleOutput)

		m_Pairs = New List(Of KeyValuePair(Of Object, Object))()
	End Sub

	''' <summary>
	''' Get the list of objects paired by this conversion rule.
	''' </summary>
	''' <returns>A <see cref="List(Of KeyValuePair(Of Object, Object))">List(Of KeyValuePair(Of Object, Object))</see> containing the pairs.</returns>
	Public Function GetObjectPairs() As List(Of KeyValuePair(Of Object, Object)) Implements IObjectPairsProvider.GetObjectPairs
		' Returns a new list each call, so callers may change it without touching Pairs. The
		' paired objects themselves are shared, not copied.
		Dim objectPairs As New List(Of KeyValuePair(Of Object, Object))()
		For Each pair As KeyValuePair(Of Object, Object) In m_Pairs
			objectPairs.Add(New KeyValuePair(Of Object, Object)(pair.Key, pair.Value))
		Next

		Return objectPairs
	End Function

End Class
End Namespace
