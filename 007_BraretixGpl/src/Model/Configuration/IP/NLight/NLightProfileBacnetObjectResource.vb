Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight

Namespace Model.Configuration.IP.NLight
	''' <summary>
	''' Represents a nLight "profile" resource.
	''' </summary>
	<Serializable>
	Public MustInherit Class NLightProfileBacnetObjectResource
		Inherits NLightBacnetObjectResource

		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="NLightProfileBacnetObjectResource"/> class.
		''' </summary>
		''' <param name="info">The serialization information.</param>
		''' <param name="context">The streaming context.</param>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub


		''' <summary>
		''' Initializes properties.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
		End Sub

		''' <summary>
		''' Called when the owning resource property has changed.
		''' </summary>
		Protected Overrides Sub OnOwningResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
			' we check if the profile name has been changed
			If e.RootEvent.Property Is CType(Me.OwningResource, NLightProfileResource).ProfileName AndAlso e.RootEvent.ValueChanged Then
				OnProfileResourceProfileNameChanged(e)
			End If

			' The base handler still runs, so a mode change is copied as well.
			MyBase.OnOwningResourcePropertyChanged(sender, e)
		End Sub

		Private Sub OnProfileResourceProfileNameChanged(ByVal e As ResourcePropertyChangedEventArgs)
			Dim resource = CType(Me.OwningResource, NLightProfileResource)

			' In any other mode a profile name change leaves the object name untouched.
			If resource.ModeProperty.Value = NLightResourceConfigurationMode.Simplified Then
				Me.RefreshObjectName()
			End If
		End Sub


		Private Sub RefreshObjectName()
			' Until a relation from a profile is added there is no owner, and the name stays as it
			' is.
			If Me.OwningResource Is Nothing Then Return

			Dim resource = DirectCast(Me.OwningResource, NLightProfileResource)

			Dim builder = New Text.StringBuilder()

			' With profile name "Lobby" the result is "Lobby_" followed by the short feature text.
			' An empty or missing profile name gives just the short feature text.
			builder.Append(If(String.IsNullOrEmpty(resource.ProfileName.Value), String.Empty, resource.ProfileName.Value & "_"))
			builder.Append(NLightFeatureHelper.ShortFormatFeature(Feature))

			Me.ObjectName.FastSetValue(builder.ToString())
		End Sub
	End Class
End Namespace
