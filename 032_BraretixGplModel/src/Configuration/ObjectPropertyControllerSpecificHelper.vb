' Collects the properties that carry ControllerSpecificPropertyAttribute. The two shared functions
' call each other: the container function gathers results for each of its properties, and the
' property function either descends into nested containers when recurse is True or returns the
' property itself when it is marked. The result is a flat list in property order.
Option Strict On
Option Explicit On

Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration
    ''' <summary>
    ''' Offers methods or classes to support rendrering of <see cref="ObjectProperty"/> with controller specific attribute.
    ''' </summary>
    Public Class ObjectPropertyControllerSpecificHelper
        Public Shared Function GetContainerControllerSpecificProperties(container As IObjectPropertyContainer, recurse As Boolean) As List(Of ObjectProperty)
            Dim CS_ContainerScopedProperties As New List(Of ObjectProperty)

            For Each p As ObjectProperty In container.Properties
                CS_ContainerScopedProperties.AddRange(GetPropertyControllerSpecificProperties(p, recurse))
            Next

            Return CS_ContainerScopedProperties
        End Function

        Public Shared Function GetPropertyControllerSpecificProperties(prop As ObjectProperty, recurse As Boolean) As List(Of ObjectProperty)
            Dim CS_PropertyScopedProperties As New List(Of ObjectProperty)
            ' Select Case True takes only the first matching case. A property whose value is a
            ' container or a container collection is therefore never returned itself, even if
            ' marked, and with recurse False it adds nothing.
            Select Case True
                Case TypeOf prop.Value Is IObjectPropertyContainer
                    If recurse Then
                        CS_PropertyScopedProperties.AddRange(GetContainerControllerSpecificProperties(CType(prop.Value, IObjectPropertyContainer), recurse))
                    End If
                ' Matches only values whose runtime type is a constructed
                ' ObjectPropertyContainerCollection; a Nothing value skips this case and goes to
                ' the attribute check.
                Case prop.Value IsNot Nothing AndAlso prop.Value.GetType().IsGenericType AndAlso prop.Value.GetType().GetGenericTypeDefinition Is GetType(Braretix.Shared.Properties.ObjectPropertyContainerCollection(Of ))
                    If recurse Then
                        ' OfType skips items that are not IObjectPropertyContainer.
                        For Each p As IObjectPropertyContainer In CType(prop.Value, System.Collections.IList).OfType(Of IObjectPropertyContainer)()
                            CS_PropertyScopedProperties.AddRange(GetContainerControllerSpecificProperties(p, recurse))
                        Next
                    End If
                ' The attribute lookup includes inherited attributes.
                Case prop.GetAttribute(Of ControllerSpecificPropertyAttribute)(True) IsNot Nothing
                    CS_PropertyScopedProperties.Add(prop)
            End Select

            Return CS_PropertyScopedProperties
        End Function
    End Class
End Namespace
