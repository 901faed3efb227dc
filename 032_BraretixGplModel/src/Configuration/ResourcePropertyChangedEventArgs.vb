' Event data that ties a property change to the resource owning the property, optionally wrapping
' the event that triggered it.
Imports Braretix.Shared.Properties

Namespace Configuration
''' <summary>
''' Provides data for the <see cref="Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource.PropertyValueChanged" /> event.
''' </summary>
Public Class ResourcePropertyChangedEventArgs
	Inherits PropertyValueChangedEventArgs

#Region "Private members"
	Private m_Resource As AdvancedConfigurableResource
#End Region

#Region "Properties"
	''' <summary>
	''' Gets the resource for which the property changed.
	''' </summary>
	Public ReadOnly Property Resource() As AdvancedConfigurableResource
		Get
			Return m_Resource
		End Get
	End Property
#End Region

#Region "Constructors"
	Public Sub New(resource As AdvancedConfigurableResource, prop As ObjectProperty)
		' Old and new values are both the property's current value, so this form carries no
		' before-and-after difference.
		MyBase.New(prop, prop.Value, prop.Value)
		Me.m_Resource = resource
	End Sub
	Public Sub New(resource As AdvancedConfigurableResource, prop As ObjectProperty, sourceEvent As PropertyValueChangedEventArgs)
		MyBase.New(prop, sourceEvent, prop.Value, prop.Value)
		Me.m_Resource = resource
	End Sub
	''' <summary>
	''' Only this form passes distinct old and new values through to the base event.
	''' </summary>
	Public Sub New(resource As AdvancedConfigurableResource, prop As ObjectProperty, sourceEvent As PropertyValueChangedEventArgs, oldValue As Object, newValue As Object)
		MyBase.New(prop, sourceEvent, oldValue, newValue)
		Me.m_Resource = resource
	End Sub
#End Region

End Class
End Namespace
