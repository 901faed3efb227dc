' Keeps the BACnet object name of a channel-owned object in step with its owning channel. A
' rebuild happens in three cases: a relation from a channel is added, the channel's ObjectName
' changes, or the channel's Label changes. Each case rebuilds the name only while the channel is
' in Use mode. The name is the label, or the channel name when the label is empty, then an
' underscore, then the short feature code. All three entry points funnel into RefreshObjectName,
' which writes the value without saving it.
Namespace Model.Configuration.IP.NLight
    <ObjectIdentifierRange(300000, 399999)> _
    <Serializable()> _
    Public MustInherit Class NLightChannelBacnetObjectResource
        Inherits NLightBacnetObjectResource

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

#Region "Serialization"
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

        Protected Overrides Sub InitializeProperties()
            'System properties
            MyBase.InitializeProperties()
        End Sub

        Protected Overrides Sub NotifyRelationAdded(ByVal relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)

            ' Only a relation whose source is a channel triggers a rename, and only while the
            ' owner is in Use mode; the base handler has already run at this point.
            If TypeOf relation.FromResource Is NLightChannelResource _
            AndAlso OwningResource.ModeProperty.Value = ResourceMode.Use Then
                RefreshObjectName()
            End If
        End Sub

        Protected Overrides Sub OnOwningResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
            Select Case True
                ' Select Case True takes the first true case, so at most one handler runs per
                ' event; the base handler runs afterwards in either case, and also when neither
                ' case matches.
                Case e.RootEvent.Property Is DirectCast(OwningResource, NLightChannelResource).ObjectName AndAlso e.RootEvent.ValueChanged
                    OnChannelResourceObjectNameChanged(e)
                Case e.RootEvent.Property Is DirectCast(OwningResource, NLightChannelResource).Label AndAlso e.RootEvent.ValueChanged
                    OnLabelChanged(e)
            End Select

            MyBase.OnOwningResourcePropertyChanged(sender, e)
        End Sub

        Private Sub OnChannelResourceObjectNameChanged(e As ResourcePropertyChangedEventArgs)
            If DirectCast(OwningResource, NLightChannelResource).ModeProperty.Value = ResourceMode.Use Then
                RefreshObjectName()
            End If
        End Sub

        Private Sub OnLabelChanged(e As ResourcePropertyChangedEventArgs)
            If DirectCast(OwningResource, NLightChannelResource).ModeProperty.Value = ResourceMode.Use Then
                RefreshObjectName()
            End If
        End Sub

        Private Sub RefreshObjectName()
            ' Guards against a call made before an owner is attached, since the cast below would
            ' otherwise work on Nothing.
            If OwningResource Is Nothing Then
                Return
            End If

            Dim channelResource = DirectCast(OwningResource, NLightChannelResource)
            'The object name prepared by the user
            Dim plainObjectName = If(String.IsNullOrEmpty(channelResource.Label.Value), channelResource.Name & "_", channelResource.Label.Value & "_")

            Dim builder As New Text.StringBuilder()
            builder.Append(plainObjectName)
            ' The short feature code is appended, so label "Hall" and feature code F yield
            ' "Hall_F"; each feature of the same channel therefore gets a distinct name.
            builder.Append(NLightFeatureHelper.ShortFormatFeature(Feature))
            MyBase.ObjectName.FastSetValue(builder.ToString())
            'no need to save here
        End Sub
    End Class

End Namespace
