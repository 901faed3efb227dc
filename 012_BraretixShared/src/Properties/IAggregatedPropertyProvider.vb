Imports System.ComponentModel

Namespace Properties

	''' <summary>
	''' Exposes a simple way to identify a component that has the ability of displaying its properties in an aggregation mode
	''' </summary>
	Public Interface IAggregatedPropertyProvider

		''' <summary>
		''' Gets a value indicating that the item can display an aggregated property instead of the list of regular properties for the item.
		''' </summary>
		ReadOnly Property HasAggregatedProperty() As Boolean
		''' <summary>
		''' Gets a copy of the ObjectProperty that represents the aggregated property.
		''' </summary>
		''' <returns></returns>
		Function GetAggregatedProperty() As ObjectProperty

	End Interface

End Namespace
