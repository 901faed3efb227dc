' Base for BACnet object resources owned by an nLight device, keeping their object name in step
' with the owning device. The name is rebuilt from the device label, the feature's short text and
' the device unique identifier. A rebuild runs when a relation from a device resource is added, or
' when the owner's unique identifier or label value changes, but only while the owner is in Full
' configuration mode.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Shared.Properties
Imports System.Text

Namespace Model.Configuration.IP.NLight


    <Serializable()>
    Public MustInherit Class NLightDeviceBacnetObjectResource
        Inherits NLightBacnetObjectResource

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Leaves the name untouched when there is no owner. Empty parts drop their separator:
        ''' label "Hall", short feature "F" and identifier "42" give "Hall_F_42"; with no label the
        ''' result is "F_42".
        ''' </summary>
        Private Sub RefreshObjectName()
            If OwningResource Is Nothing Then
                Exit Sub
            End If
            Dim device = DirectCast(Me.OwningResource, NLightDeviceResource)
            Dim name = New StringBuilder()
            name.Append(If(String.IsNullOrEmpty(device.Label.Value), String.Empty, device.Label.Value & "_"))
            name.Append(GetShortFormatFeature())
            name.Append(If(String.IsNullOrEmpty(device.UniqueIdentifier.Value), String.Empty, "_" & device.UniqueIdentifier.Value))
            ObjectName.FastSetValue(name.ToString())
        End Sub

        ''' <summary>
        ''' Subclasses can override this to put different feature text in the middle of the
        ''' generated name.
        ''' </summary>
        Protected Overridable Function GetShortFormatFeature() As String
            Return NLightFeatureHelper.ShortFormatFeature(Feature)
        End Function

        ''' <summary>
        ''' The base handling runs first; the name is only rebuilt for relations coming from a
        ''' device resource while the owner is in Full mode.
        ''' </summary>
        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)
            If TypeOf relation.FromResource Is NLightDeviceResource AndAlso DirectCast(OwningResource, NLightDeviceResource).ModeProperty.Value = NLightResourceConfigurationMode.Full Then
                RefreshObjectName()
            End If
        End Sub

        ''' <summary>
        ''' Only changes whose value actually changed count. The unique identifier is tested first,
        ''' so a single event triggers at most one refresh. The base handler always runs afterwards.
        ''' </summary>
        Protected Overrides Sub OnOwningResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            Dim isDeviceUniqueIdentifier = e.RootEvent.Property Is (DirectCast(OwningResource, NLightDeviceResource)).UniqueIdentifier AndAlso e.RootEvent.ValueChanged
            Dim isDeviceFriendlyName = e.RootEvent.Property Is (DirectCast(OwningResource, NLightDeviceResource)).Label AndAlso e.RootEvent.ValueChanged
            If isDeviceUniqueIdentifier Then
                OnDeviceUniqueIdentifierChanged(e)
            ElseIf isDeviceFriendlyName Then
                OnDeviceLabelChanged(e)
            End If
            MyBase.OnOwningResourcePropertyChanged(sender, e)
        End Sub

        Private Sub OnDeviceUniqueIdentifierChanged(e As ResourcePropertyChangedEventArgs)
            If DirectCast(OwningResource, NLightDeviceResource).ModeProperty.Value = NLightResourceConfigurationMode.Full Then
                RefreshObjectName()
            End If
        End Sub

        Private Sub OnDeviceLabelChanged(e As ResourcePropertyChangedEventArgs)
            If DirectCast(OwningResource, NLightDeviceResource).ModeProperty.Value = NLightResourceConfigurationMode.Full Then
                RefreshObjectName()
            End If
        End Sub
    End Class
End Namespace
