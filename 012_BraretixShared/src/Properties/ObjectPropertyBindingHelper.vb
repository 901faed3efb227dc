Imports Braretix.Shared.Bindings
Imports System.ComponentModel

Namespace Properties

	''' <summary>
	''' Helper methods for property bindings.
	''' </summary>
	Public Class ObjectPropertyBindingHelper

#Region "Incoming Bindings"

		''' <summary>
		''' Gets the incoming bindings of the given properties. This does not include sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetContainerIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean) As List(Of IBinding)
			' Passing True includes sub-containers marked Browsable(False).
			Return GetContainerIncommingBindings(container, recurse, True)
		End Function

		''' <summary>
		''' Gets the incoming bindings of the given properties. This does not include sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetContainerIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean, recurseNonBrowsableSubContainer As Boolean) As List(Of IBinding)
			Dim bindings As New List(Of IBinding)
			' A container that is itself a property contributes only its own binding here. Its
			' sub-properties are reached through container.Properties, so recursing here too would
			' collect them twice.
			Dim propertyContainer As ObjectProperty = TryCast(container, ObjectProperty)

			If propertyContainer IsNot Nothing Then
				bindings.AddRange(ObjectPropertyBindingHelper.GetPropertyIncommingBindings(propertyContainer, False, False))
			End If

			bindings.AddRange(ObjectPropertyBindingHelper.GetContainerPropertiesIncommingBindings(container, recurse, recurseNonBrowsableSubContainer))

			Return bindings
		End Function

		''' <summary>
		''' Gets the incoming bindings of the given properties. This does not include sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetContainerPropertiesIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean) As List(Of IBinding)
			' Passing True includes sub-containers marked Browsable(False).
			Return GetContainerPropertiesIncommingBindings(container, recurse, True)
		End Function

		''' <summary>
		''' Gets the incoming bindings of the given properties. This does not include sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetContainerPropertiesIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean, recurseNonBrowsableSubContainer As Boolean) As List(Of IBinding)
			Dim bindings As New List(Of IBinding)

			For Each prop As ObjectProperty In container.Properties
				bindings.AddRange(ObjectPropertyBindingHelper.GetPropertyIncommingBindings(prop, recurse, recurseNonBrowsableSubContainer))
			Next

			Return bindings
		End Function

		''' <summary>
		''' Gets the incoming bindings of the given properties. This does not include sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetPropertiesIncommingBindings(properties As List(Of ObjectProperty), recurse As Boolean) As List(Of IBinding)
			Return GetPropertiesIncommingBindings(properties, recurse, True)
		End Function

		''' <summary>
		''' Gets the incoming bindings of the given properties. This does not include sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetPropertiesIncommingBindings(properties As List(Of ObjectProperty), recurse As Boolean, recurseNonBrowsableSubContainer As Boolean) As List(Of IBinding)
			Dim bindings As New List(Of IBinding)

			For Each prop As ObjectProperty In properties
				bindings.AddRange(ObjectPropertyBindingHelper.GetPropertyIncommingBindings(prop, recurse, recurseNonBrowsableSubContainer))
			Next

			Return bindings
		End Function

		''' <summary>
		''' Gets the incoming bindings of the given property. This includes sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetPropertyIncommingBindings(prop As ObjectProperty, recurse As Boolean) As List(Of IBinding)
			' Passing True includes sub-containers marked Browsable(False).
			Return GetPropertyIncommingBindings(prop, recurse, True)
		End Function

		''' <summary>
		''' Gets the incoming bindings of the given property. This includes sub-property incoming bindings.
		''' </summary>
		Public Shared Function GetPropertyIncommingBindings(prop As ObjectProperty, recurse As Boolean, recurseNonBrowsableSubContainer As Boolean) As List(Of IBinding)
			Dim bindings As New List(Of IBinding)

			' The property's own binding is always collected, even when the Browsable check below
			' stops the descent.
			If prop.IsBound Then
				bindings.Add(prop.Binding)
			End If

			If recurse Then
				' Only the first matching case runs. A value that is both a container and a
				' collection is walked as a container.
				Select Case True
					Case TypeOf prop.Value Is IObjectPropertyContainer
						' A property with no BrowsableAttribute counts as browsable and is
						' descended.
						If Not recurseNonBrowsableSubContainer Then
							Dim browsableAttribute As BrowsableAttribute = CType(prop.GetAttribute(GetType(BrowsableAttribute)), BrowsableAttribute)

							If browsableAttribute IsNot Nothing AndAlso Not browsableAttribute.Browsable Then
								Return bindings
							End If
						End If

						bindings.AddRange(ObjectPropertyBindingHelper.GetContainerIncommingBindings(DirectCast(prop.Value, IObjectPropertyContainer), recurse, recurseNonBrowsableSubContainer))


					' Only values whose generic definition is exactly
					' ObjectPropertyContainerCollection(Of ) match. The null check is needed
					' because GetType would fail on Nothing.
					Case prop.Value IsNot Nothing AndAlso prop.Value.GetType.IsGenericType AndAlso prop.Value.GetType.GetGenericTypeDefinition Is GetType(ObjectPropertyContainerCollection(Of ))
						If Not recurseNonBrowsableSubContainer Then
							Dim browsableAttribute As BrowsableAttribute = CType(prop.GetAttribute(GetType(BrowsableAttribute)), BrowsableAttribute)

							If browsableAttribute IsNot Nothing AndAlso Not browsableAttribute.Browsable Then
								Return bindings
							End If
						End If

						' OfType skips items that are not containers, including Nothing items.
						For Each propContainer As IObjectPropertyContainer In CType(prop.Value, IList).OfType(Of IObjectPropertyContainer)
							bindings.AddRange(ObjectPropertyBindingHelper.GetContainerIncommingBindings(propContainer, recurse, recurseNonBrowsableSubContainer))
						Next

				End Select
			End If

			Return bindings
		End Function

#End Region

#Region "Dispose"

		''' <summary>
		''' Disposes the incoming bindings of the given container.
		''' </summary>
		Public Shared Sub DisposeContainerIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean)
			' Passing True includes sub-containers marked Browsable(False).
			DisposeContainerIncommingBindings(container, recurse, True)
		End Sub

		''' <summary>
		''' Disposes the incoming bindings of the given container.
		''' </summary>
		Public Shared Sub DisposeContainerIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean, recurseNonBrowsableSubContainer As Boolean)
			' The container's own binding is disposed without recursion, for the same reason as in
			' GetContainerIncommingBindings.
			Dim propertyContainer As ObjectProperty = TryCast(container, ObjectProperty)

			If propertyContainer IsNot Nothing Then
				ObjectPropertyBindingHelper.DisposePropertyIncommingBindings(propertyContainer, False, False)
			End If

			ObjectPropertyBindingHelper.DisposeContainerPropertiesIncommingBindings(container, recurse, recurseNonBrowsableSubContainer)
		End Sub

		''' <summary>
		''' Disposes the incoming bindings of the given container properties.
		''' </summary>
		Public Shared Sub DisposeContainerPropertiesIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean)
			DisposeContainerPropertiesIncommingBindings(container, recurse, True)
		End Sub

		''' <summary>
		''' Disposes the incoming bindings of the given container properties.
		''' </summary>	
		Public Shared Sub DisposeContainerPropertiesIncommingBindings(container As IObjectPropertyContainer, recurse As Boolean, recurseNonBrowsableSubContainer As Boolean)
			' The full list is built before any Dispose call, so disposing a binding cannot change
			' which bindings are visited.
			For Each binding As IBinding In GetContainerPropertiesIncommingBindings(container, recurse, recurseNonBrowsableSubContainer)
				binding.Dispose()
			Next
		End Sub

		''' <summary>
		''' Disposes the incoming bindings of the given properties.
		''' </summary>
		Public Shared Sub DisposePropertiesIncommingBindings(properties As List(Of ObjectProperty), recurse As Boolean)
			DisposePropertiesIncommingBindings(properties, recurse, True)
		End Sub

		''' <summary>
		''' Disposes the incoming bindings of the given properties.
		''' </summary>
		Public Shared Sub DisposePropertiesIncommingBindings(properties As List(Of ObjectProperty), recurse As Boolean, recurseNonBrowsableSubContainer As Boolean)
			' The full list is built before any Dispose call.
			For Each binding As IBinding In GetPropertiesIncommingBindings(properties, recurse, recurseNonBrowsableSubContainer)
				binding.Dispose()
			Next
		End Sub

		''' <summary>
		''' Disposes the incoming bindings of the given property.
		''' </summary>
		Public Shared Sub DisposePropertyIncommingBindings(prop As ObjectProperty, recurse As Boolean)
			DisposePropertyIncommingBindings(prop, recurse, True)
		End Sub

		''' <summary>
		''' Disposes the incoming bindings of the given property.
		''' </summary>
		Public Shared Sub DisposePropertyIncommingBindings(prop As ObjectProperty, recurse As Boolean, recurseNonBrowsableSubContainer As Boolean)
			' The full list is built before any Dispose call.
			For Each binding As IBinding In GetPropertyIncommingBindings(prop, recurse, recurseNonBrowsableSubContainer)
				binding.Dispose()
			Next
		End Sub

#End Region

	End Class

End Namespace
