Namespace Configuration.IP

''' <summary>
'''     A Bacnet IP resource reference.
''' </summary>
<Serializable>
<[Shared].ObjectWrite.Xml.ObjectXmlWriter(GetType(ResourceReferenceXmlWriter))>
Public Class BacnetIPResourceReference
    Inherits ResourceReference

    ''' <summary>
    ''' Demandable write priority, valid only for hardware input/output, references.
    ''' </summary>
    <System.ComponentModel.DisplayName("Write priority")>
    <[Shared].Properties.XmlElementName("Priority")>
    <System.ComponentModel.DefaultValue(16)>
    <[Shared].Properties.Range(1, 16)>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.Element)>
    <[Shared].Properties.Operational(False)>
    Public Overridable ReadOnly Property WritePriority As [Shared].Properties.GenericProperty(Of Integer)
        Get
            ' The key must match the name registered in InitializeProperties, or this lookup finds
            ' no property.
            Return Me.Properties.Item("WritePriority")
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal useEnabledProperty As Boolean)
        MyBase.New(useEnabledProperty)
    End Sub

#Region "ObjectWithProperty Implementation"

    ''' <summary>
    '''   Constructor used by the deserialization process as defined by the <see cref="ISerializable" /> interface.
    ''' </summary>
    ''' <param name="info">The serialization information.</param>
    ''' <param name="context">The streaming context.</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    '''   Initializes the properties of this <see cref="BacnetIPResourceReference" /> object.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        ' Registered under "WritePriority", the key the WritePriority getter reads; keep the two
        ' strings identical.
        AddProperty(New [Shared].Properties.GenericProperty(Of Integer)(Me, "WritePriority"))
    End Sub

    ''' <summary>
    '''   Clear the property values.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        ' Resets the priority together with the base values, so a cleared reference does not keep
        ' the priority chosen for an earlier target.
        WritePriority.FastSetValue(WritePriority.DefaultValue)
    End Sub
#End Region

    ''' <summary>
    '''     Invoked when the ResourceTypeNameProperty value changes.
    ''' </summary>
    ''' <param name="e">The event arguments.</param>
    Protected Overrides Sub OnResourceTypeNameChanged(e As [Shared].Properties.PropertyValueChangedEventArgs)
        MyBase.OnResourceTypeNameChanged(e)
        ' A new type name can resolve to another target, so whether a priority array exists must
        ' be checked again.
        UpdateWritePriorityAttributes()
    End Sub

    ''' <summary>
    '''     Invoked when the ResourceInstanceProperty value changes
    ''' </summary>
    ''' <param name="e">The event arguments</param>
    Protected Overrides Sub OnResourceInstanceChanged(e As [Shared].Properties.PropertyValueChangedEventArgs)
        MyBase.OnResourceInstanceChanged(e)
        ' A new instance can resolve to another target, so the priority state is recomputed.
        UpdateWritePriorityAttributes()
    End Sub


    ''' <summary>
    '''     Encapsulate the update of the resource reference related attributes.
    ''' </summary>
    ''' <remarks>
    '''     This is usefull because "OnResourceTypeChanged" is executed before the "IsEnabled" object member is initialized causing
    '''     edited xml to be updated without the resource reference
    ''' </remarks>
    Protected Overrides Sub UpdateResourceReferenceAttributes()
        ' Also recomputed here because, per the remark above, the change handlers can run before
        ' IsEnabled is set.
        MyBase.UpdateResourceReferenceAttributes()
        UpdateWritePriorityAttributes()
    End Sub

    ''' <summary>
    '''     Updates the Write priority attributes.
    ''' </summary>
    Private Sub UpdateWritePriorityAttributes()
        ' There are three outcomes: an enabled reference to a target with a priority array leaves
        ' the priority editable; a disabled one makes it non-operational in the Busy state; no
        ' array makes it non-operational.
        If HasPriorityArray() Then
            If EffectiveEnabled Then
                WritePriority.AddAttribute(New [Shared].Properties.OperationalAttribute(True))
            Else
                WritePriority.AddAttribute(New [Shared].Properties.OperationalAttribute(False, [Shared].Properties.PropertyOperationState.Busy))
            End If
        Else
            WritePriority.AddAttribute(New [Shared].Properties.OperationalAttribute(False))
        End If
    End Sub

    ''' <summary>
    '''     Determine if a priority array is available or not.
    ''' </summary>
    Private Function HasPriorityArray() As Boolean
        ' No target, or a target that is not an IBacnetObjectResource, counts as having no
        ' priority array.
        Dim ibor As Common.IBacnetObjectResource = TryCast(GetResourceReference(), Common.IBacnetObjectResource)
        If ibor IsNot Nothing Then
            Return ibor.HasPriorityTable()
        End If
        Return False
    End Function

    ''' <summary>
    ''' The type checks run before the object-type test. A hardware input or multi-sensor resource
    ''' is rejected whatever its object type. BACnet objects are rejected only for the analog,
    ''' binary and multi-state input types, and any other resource is accepted.
    ''' </summary>
    Public Overrides Function IsResourceReferenceCompatible(ByVal resource As ResourceUsageInfo) As Boolean
        If Not MyBase.IsResourceReferenceCompatible(resource) Then
            Return False
        End If
        If TypeOf resource Is BacnetIPHardwareInputResource Then
            Return False
        End If
        If TypeOf resource Is BacnetIPMultiSensorObjectResource Then
            Return False
        End If
        If TypeOf resource Is InternalVariableResource Then
            Return True
        End If
        Dim objectResource = TryCast(resource, BacnetIPObjectResource)
        If objectResource IsNot Nothing Then
            Return objectResource.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogInput AndAlso
                   objectResource.ObjectType <> Network.Data.Bacnet.ObjectType.BinaryInput AndAlso
                   objectResource.ObjectType <> Network.Data.Bacnet.ObjectType.MultiStateInput
        End If
        Return True
    End Function

    ''' <summary>
    ''' Internal variables pass once the base check does. An unconfigured ConfigurableResource
    ''' fails, a floating hardware output fails, and a network value must allow writing.
    ''' </summary>
    Public Overrides Function IsResourceReferenceConfigurationCompatible(ByVal resource As ResourceUsageInfo) As Boolean
        If Not MyBase.IsResourceReferenceConfigurationCompatible(resource) Then
            Return False
        End If
        If TypeOf resource Is InternalVariableResource Then
            Return True
        End If
        Dim configurableResource = TryCast(resource, ConfigurableResource)
        If configurableResource IsNot Nothing Then
            If Not configurableResource.IsConfigured Then
                Return False
            End If
        End If
        Dim hardwareOutputResource = TryCast(resource, BacnetIPHardwareOutputResource)
        If hardwareOutputResource IsNot Nothing Then
            Return hardwareOutputResource.SignalType.Value <> BacnetIPOutputSignalType.Floating
        End If
        Dim networkResource = TryCast(resource, BacnetIPNetworkValueResource)
        If networkResource IsNot Nothing Then
            ' Direction is tested as a bit set, so any value that includes the Write bit passes,
            ' with or without other bits.
            Return (networkResource.Direction And BacnetIPNetworkValueDirection.Write) = BacnetIPNetworkValueDirection.Write
        End If
        Return True
    End Function

End Class
End Namespace
