' Collects the old/new resource pairs recorded by AdvancedResourceCopyRule and exposes them
' through IObjectPairsProvider, so rules that take it as parent output, such as CallMethodRule and
' ChangePortFormatRule, can walk them as plain object pairs.
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility
Public Class AdvancedResourceCopyRuleOutput
	Inherits ConversionRuleOutput
	Implements IObjectPairsProvider

	Private m_Changes As New List(Of AdvancedResourceCopyChangeInfo)
	Public ReadOnly Property Changes() As List(Of AdvancedResourceCopyChangeInfo)
		Get
			Return m_Changes
		End Get
	End Property

	Public Sub New(rule As AdvancedResourceCopyRule)
		MyBase.New(rule, Nothing)
	End Sub

	Public Sub New(rule As AdvancedResourceCopyRule, parentRuleOutput As ConversionRuleOutput)
		MyBase.New(rule, parentRuleOutput)
	End Sub

	''' <summary>
	''' Builds a fresh list on every call, keyed by the old resource with the new one as value, in
	''' the order the changes were added.
	''' </summary>
	Public Function GetObjectPairs() As List(Of KeyValuePair(Of Object, Object)) Implements IObjectPairsProvider.GetObjectPairs
		Dim ret As New List(Of KeyValuePair(Of Object, Object))

		For Each c As AdvancedResourceCopyChangeInfo In m_Changes
			ret.Add(New KeyValuePair(Of Object, Object)(c.OldResource, c.NewResource))
		Next

		Return ret
	End Function

End Class
End Namespace
