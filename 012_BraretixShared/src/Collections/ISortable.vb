' Declares sorting for the whole list, by comparer or comparison delegate, or for a counted range.
#Region "Imports directives"

#End Region

Namespace Collections

	Public Interface ISortable(Of T)

		Sub Sort()
		Sub Sort(ByVal comparer As IComparer(Of T))
		Sub Sort(ByVal comparison As Comparison(Of T))
		Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of T))

	End Interface
End Namespace
