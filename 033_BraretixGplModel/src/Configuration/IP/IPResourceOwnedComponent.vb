' Ties a component to an owning IPResource and passes that resource's property-change and
' batch-update events to overridable handlers. SetResource swaps the reference, and
' OnResourceChanged then moves the four subscriptions from the old owner to the new one.
Imports System.Runtime.Serialization

Imports Braretix.Shared.Properties

Namespace Configuration.IP
	''' <summary>
	''' Base class for configuration parts owned by a resource.
	''' </summary>
	<Serializable()> Public Class IPResourceOwnedComponent
			Inherits Component
#Region " Class members "
		''' <summary>
		''' This field is not serialized, so a deserialized component has no resource and receives
		''' no owner events until SetResource is called again.
		''' </summary>
		<NonSerialized()> Private m_Resource As IPResource
#End Region
#Region " Properties "
		Public ReadOnly Property Resource() As IPResource
			Get
				Return Me.m_Resource
			End Get
		End Property
#End Region
#Region " Construction "
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal name As String)
			MyBase.New(name)
		End Sub
		Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub
#End Region
#Region " Ancestor - Resource - Management "
		Public Overridable Sub SetResource(ByVal resource As IPResource)
			Dim oldResource As IPResource = Me.m_Resource
			' The field is updated before OnResourceChanged runs, so overrides already see the new
			' owner through Resource. Passing the same resource again removes and re-adds each
			' handler, which leaves one subscription. Passing Nothing only detaches the handlers.
			Me.m_Resource = resource
			Me.OnResourceChanged(oldResource, resource)
		End Sub
		Protected Overridable Sub OnResourceChanged(ByVal oldResource As IPResource, ByVal newResource As IPResource)
			If Not oldResource Is Nothing Then
				RemoveHandler oldResource.PropertyChanged, AddressOf Me.OnOwnerPropertyChanged
				RemoveHandler oldResource.ResourcePropertyChanged, AddressOf Me.OnOwnerResourcePropertyChanged
				RemoveHandler oldResource.BatchUpdateStarted, AddressOf Me.OnOwnerResourceBatchUpdateStarted
				RemoveHandler oldResource.BatchUpdateFinished, AddressOf Me.OnOwnerResourceBatchUpdateFinished
			End If
			If Not newResource Is Nothing Then
				AddHandler newResource.PropertyChanged, AddressOf Me.OnOwnerPropertyChanged
				AddHandler newResource.ResourcePropertyChanged, AddressOf Me.OnOwnerResourcePropertyChanged
				AddHandler newResource.BatchUpdateStarted, AddressOf Me.OnOwnerResourceBatchUpdateStarted
				AddHandler newResource.BatchUpdateFinished, AddressOf Me.OnOwnerResourceBatchUpdateFinished
			End If
		End Sub
		''' <summary>
		''' The four owner handlers do nothing here. Because AddressOf Me binds to the overridable
		''' member, an override in a derived class is what receives the event.
		''' </summary>
		Protected Overridable Sub OnOwnerPropertyChanged(ByVal sender As Object, ByVal e As Gpl.Model.PropertyChangedEventArgs)
		End Sub
		Protected Overridable Sub OnOwnerResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
		End Sub
		Protected Overridable Sub OnOwnerResourceBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
		End Sub
		Protected Overridable Sub OnOwnerResourceBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
		End Sub
#End Region
	End Class
End Namespace
