Imports System.Runtime.CompilerServices
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports Newtonsoft.Json.Linq

#Region "Comments and review"

#End Region

Namespace Properties

	''' <summary>
	''' Allows a component to save its state or cancel modification pending in the configuration of an item.
	''' </summary>
	Public Interface ICancellableState

#Region "Framework methods to process cancellable actions"
		''' <summary>
		''' During a cancellable process, save the changes to this object.
		''' </summary>
		Sub Save()
		''' <summary>
		''' During a cancellable process, abort the changes to this object.
		''' </summary>
		Sub Cancel()
#End Region

#Region "Property handling"
		''' <summary>
		''' Determines if the value of the property has changed from the previous value
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Function HasChanged() As Boolean

#End Region

	End Interface

End Namespace
