' Models a BACnet "Smart Button" as a configurable resource that owns five child BACnet objects:
' one temperature object and four digital inputs. The child objects are created lazily the first
' time each getter runs, linked to the button by Association relations, and found again through
' those relations on later calls. GetConfigurationData concatenates the button's own binary data
' with each child's data in a fixed order. The measurement system sets the temperature unit and
' one Options bit. The first or last user toggles the children's visibility and then either pushes
' the configuration to the device or just saves. The digital-input object class derives its BACnet
' instance number from its Index and keeps its COV increment units in step with its ObjectUnit.
Imports System.Text
Imports Braretix.Shared
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet

    ''' <summary>
    ''' The Description text is read back through reflection in CopyTo and in every child getter,
    ''' where it becomes the prefix of the default object names. Changing it changes new default
    ''' names, and existing names built from the old text no longer match the CopyTo patterns.
    ''' </summary>
    <Serializable, System.ComponentModel.Description("Smart Button")>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed),
     ResourceConfigurationInfo("SmartButton")>
    Public Class BacnetSmartButtonResource
        Inherits BacnetResource

#Region "Property Definitions"

        ''' <summary>
        ''' Measurement offset. Note: there is no UI components for this property.
        ''' </summary>
        Public ReadOnly Property Offset As ScalarWithUnitsProperty
            Get
                ' Each accessor looks its property up by the name string registered in
                ' InitializeProperties, so the key here must match that registration exactly.
                Return CType(Me.Properties("Offset"), ScalarWithUnitsProperty)
            End Get
        End Property
        ''' <summary>
        ''' Setpoint minimum value. Note: there is no UI components for this property.
        ''' </summary>
        Public ReadOnly Property SetpointMinValue As ScalarWithUnitsProperty
            Get
                Return CType(Me.Properties("SetpointMinValue"), ScalarWithUnitsProperty)
            End Get
        End Property
        ''' <summary>
        ''' Setpoint maximum value. Note: there is no UI components for this property.
        ''' </summary>
        Public ReadOnly Property SetpointMaxValue As ScalarWithUnitsProperty
            Get
                Return CType(Me.Properties("SetpointMaxValue"), ScalarWithUnitsProperty)
            End Get
        End Property
        ''' <summary>
        ''' Timeout value. Note: there is no UI components for this property.
        ''' </summary>
        Public ReadOnly Property Timeout As ScalarWithUnitsProperty
            Get
                Return CType(Me.Properties("Timeout"), ScalarWithUnitsProperty)
            End Get
        End Property
        ''' <summary>
        ''' In the shown code only bit 4 of this 8-bit field is written: it is true for the US
        ''' measurement system and false otherwise.
        ''' </summary>
        Public ReadOnly Property Options As BitFieldProperty
            Get
                Return CType(Me.Properties("Options"), BitFieldProperty)
            End Get
        End Property
#End Region
#Region "Constructors"

        ''' <summary>
        ''' An index of -1 is special: the child getters then return throwaway objects instead of
        ''' creating or looking up related ones.
        ''' </summary>
        Public Sub New(index As Int32)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor that hands restoration to the base class. It is needed
        ''' because the class is marked Serializable.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Initialization"

        ''' <summary>
        ''' Properties must be added here before any accessor above is used, since the accessors
        ''' only cast entries from the Properties collection by name.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "Offset", ScalarPropertyType.Real32Bits, Network.Data.Units.EngineeringUnits.DeltaDegreesKelvin))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "SetpointMinValue", ScalarPropertyType.Real32Bits, Network.Data.Units.EngineeringUnits.DeltaDegreesKelvin))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "SetpointMaxValue", ScalarPropertyType.Real32Bits, Network.Data.Units.EngineeringUnits.DeltaDegreesKelvin))
            Me.Properties.Add(New BitFieldProperty(Me, "Options", 8))
            ' Timeout is declared in milliseconds, but the next line switches its Units to seconds
            ' before the default Value of 15 is assigned.
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "Timeout", ScalarPropertyType.UnsignedInteger32Bits, Network.Data.Units.EngineeringUnits.Milliseconds))
            Me.Timeout.Units = Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Seconds)
            Me.Timeout.Value = 15

            ' Saving after the defaults are set stores them as the resource's current state.
            Me.Save()
        End Sub

        ''' <summary>
        ''' The Options default is applied only to new resources. Loaded resources keep their stored
        ''' bit, which ChangeMeasurementSystem updates afterwards.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            If IsNew Then
                ' Default based on current measurement system
                Me.Options.Value(4).Value = (Me.Project.MeasurementSystem = Network.Data.MeasurementSystem.US)
                Me.Save()
            End If
        End Sub

        ''' <summary>
        ''' Child resource needs to update object names before being copied by parent, hence the override.
        ''' </summary>
        ''' <param name="resource">Child resource to be copied.</param>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            ' The base copy runs first. The loop-like blocks below then rename children whose
            ' names still follow the generated default pattern, so the numbers in those names
            ' track the target resource's Index.
            MyBase.CopyTo(resource)

            ' Fetches the class's Description ("Smart Button") so it can be matched against and
            ' rebuilt into the default object names.
            Dim resourceAttribute As System.ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute)

            ' Calling the getter can itself create and relate the child object if none exists yet.
            Dim temperatureObjResource As BacnetObjectResource = GetTemperatureObjectResource()
            ' For example, the pattern "^Smart Button \d+ Temp$" matches "Smart Button 1 Temp"
            ' regardless of case. A user-edited name such as "Lobby Temp" does not match and is
            ' left unchanged.
            Dim temperatureObjPattern As String = String.Format("^{0} {1} Temp$", resourceAttribute.Description, "\d+")
            If (Text.RegularExpressions.Regex.IsMatch(temperatureObjResource.ObjectName.Value, temperatureObjPattern,
                                                      Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant)) Then
                ' The number is the target's Index plus one. Copying to a resource with Index 2
                ' therefore yields "Smart Button 3 Temp".
                temperatureObjResource.ObjectName.Value = String.Format("{0} {1} Temp", resourceAttribute.Description, resource.Index + 1)
                ' Only the ObjectName property is saved here, not the whole child resource.
                temperatureObjResource.ObjectName.Save()
            End If
            ' Same default-name check and rename as for the temperature object, applied to digital
            ' input 1.
            Dim digitalInput1ObjResource As BacnetObjectResource = GetDigitalInput1ObjectResource()
            Dim digitalInput1ObjPattern As String = String.Format("^{0} {1} Digital Input 1$", resourceAttribute.Description, "\d+")
            If (Text.RegularExpressions.Regex.IsMatch(digitalInput1ObjResource.ObjectName.Value, digitalInput1ObjPattern,
                                                      Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant)) Then
                digitalInput1ObjResource.ObjectName.Value = String.Format("{0} {1} Digital Input 1", resourceAttribute.Description, resource.Index + 1)
                digitalInput1ObjResource.ObjectName.Save()
            End If

            ' Digital input 2 follows the same rename rule.
            Dim digitalInput2ObjResource As BacnetObjectResource = GetDigitalInput2ObjectResource()
            Dim digitalInput2ObjPattern As String = String.Format("^{0} {1} Digital Input 2$", resourceAttribute.Description, "\d+")
            If (Text.RegularExpressions.Regex.IsMatch(digitalInput2ObjResource.ObjectName.Value, digitalInput2ObjPattern,
                                                      Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant)) Then
                digitalInput2ObjResource.ObjectName.Value = String.Format("{0} {1} Digital Input 2", resourceAttribute.Description, resource.Index + 1)
                digitalInput2ObjResource.ObjectName.Save()
            End If

            ' Digital input 3 follows the same rename rule.
            Dim digitalInput3ObjResource As BacnetObjectResource = GetDigitalInput3ObjectResource()
            Dim digitalInput3ObjPattern As String = String.Format("^{0} {1} Digital Input 3$", resourceAttribute.Description, "\d+")
            If (Text.RegularExpressions.Regex.IsMatch(digitalInput3ObjResource.ObjectName.Value, digitalInput3ObjPattern,
                                                      Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant)) Then
                digitalInput3ObjResource.ObjectName.Value = String.Format("{0} {1} Digital Input 3", resourceAttribute.Description, resource.Index + 1)
                digitalInput3ObjResource.ObjectName.Save()
            End If

            ' Digital input 4 follows the same rename rule.
            Dim digitalInput4ObjResource As BacnetObjectResource = GetDigitalInput4ObjectResource()
            Dim digitalInput4ObjPattern As String = String.Format("^{0} {1} Digital Input 4$", resourceAttribute.Description, "\d+")
            If (Text.RegularExpressions.Regex.IsMatch(digitalInput4ObjResource.ObjectName.Value, digitalInput4ObjPattern,
                                                      Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant)) Then
                digitalInput4ObjResource.ObjectName.Value = String.Format("{0} {1} Digital Input 4", resourceAttribute.Description, resource.Index + 1)
                digitalInput4ObjResource.ObjectName.Save()
            End If
        End Sub

        ''' <summary>
        ''' The byte layout is the button's base data followed by the temperature object and then
        ''' digital inputs 1 to 4. Reordering these AddRange calls changes the stream the device
        ''' receives.
        ''' </summary>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            Dim binaryData As New List(Of Byte)

            ' Resource's properties first
            binaryData.AddRange(CType(MyBase.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)

            ' Followed by all object's properties per the order of objects determined in the device configuration
            binaryData.AddRange(CType(GetTemperatureObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            ' Every getter call here may create the child object if it does not exist yet, so
            ' producing configuration data can add resources and relations.
            binaryData.AddRange(CType(GetDigitalInput1ObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            binaryData.AddRange(CType(GetDigitalInput2ObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            binaryData.AddRange(CType(GetDigitalInput3ObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            binaryData.AddRange(CType(GetDigitalInput4ObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)

            ' The accumulated bytes are wrapped as a single binary configuration block.
            Return New BinaryResourceConfigurationData(binaryData.ToArray())
        End Function

#End Region

#Region "Relationships"
        ''' <summary>
        ''' Returns the single related temperature object, creating, naming, saving and relating it
        ''' on first use. With Index -1, a new unregistered object is returned on every call and no
        ''' relation is added.
        ''' </summary>
        Public Function GetTemperatureObjectResource() As BacnetSmartButtonTemperatureObjectResource
            If Index = -1 Then
                Return New BacnetSmartButtonTemperatureObjectResource(-1)
            End If
            Dim temperatureObject As BacnetSmartButtonTemperatureObjectResource

            ' Existence is judged only by whether a relation from this resource to an object of
            ' this exact type is present.
            If GetRelationsAsSource(GetType(BacnetSmartButtonTemperatureObjectResource)).Count = 0 Then

                Dim resourceAttribute As System.ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute)
                ' Metric selects Celsius. Any other measurement system, not only US, selects
                ' Fahrenheit.
                Dim unit As Network.Data.Units.EngineeringUnits = CType(IIf(Me.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric, Network.Data.Units.EngineeringUnits.DegreesCelsius, Network.Data.Units.EngineeringUnits.DegreesFahrenheit), Network.Data.Units.EngineeringUnits)
                ' The child is created inactive and gets the same Index as the button, so its
                ' default name number and object identity follow the button's Index.
                temperatureObject = Me.ResourceManager.CreateInactiveResource(GetType(BacnetSmartButtonTemperatureObjectResource), Index)
                temperatureObject.ObjectName.Value = String.Format("{0} {1} Temp", resourceAttribute.Description, Index + 1)
                temperatureObject.ObjectUnit.Value = unit
                ' Because Index -1 returned early, this is false only for indexes below -1. For
                ' Index 0 or above the object starts visible.
                temperatureObject.Visible.Value = Index >= 0
                temperatureObject.Save()

                ' Adding the relation is what makes later calls take the lookup branch instead of
                ' creating a second object.
                Me.ResourceManager.AddRelation(Me, temperatureObject, ResourceRelationshipType.Association)
            Else
                ' If several related objects of this type exist, only the first relation's target
                ' is used.
                temperatureObject = CType(GetRelationsAsSource(GetType(BacnetSmartButtonTemperatureObjectResource))(0).ToResource, BacnetSmartButtonTemperatureObjectResource)
            End If

            Return temperatureObject
        End Function
        ''' <summary>
        ''' Same lazy create-or-lookup pattern as the temperature getter, but without a unit. The
        ''' default name ends in "Digital Input 1".
        ''' </summary>
        Public Function GetDigitalInput1ObjectResource() As BacnetSmartButtonDigitalInput1ObjectResource
            If Index = -1 Then
                Return New BacnetSmartButtonDigitalInput1ObjectResource(-1)
            End If
            Dim digitalInput1Object As BacnetSmartButtonDigitalInput1ObjectResource

            ' The relation lookup is by exact type, so the four digital-input classes must stay
            ' distinct types for each getter to find its own object.
            If GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput1ObjectResource)).Count = 0 Then

                Dim resourceAttribute As System.ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute)
                digitalInput1Object = Me.ResourceManager.CreateInactiveResource(GetType(BacnetSmartButtonDigitalInput1ObjectResource), Index)
                digitalInput1Object.ObjectName.Value = String.Format("{0} {1} Digital Input 1", resourceAttribute.Description, Index + 1)
                digitalInput1Object.Visible.Value = Index >= 0
                digitalInput1Object.Save()

                Me.ResourceManager.AddRelation(Me, digitalInput1Object, ResourceRelationshipType.Association)
            Else
                digitalInput1Object = CType(GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput1ObjectResource))(0).ToResource, BacnetSmartButtonDigitalInput1ObjectResource)
            End If

            Return digitalInput1Object
        End Function
        ''' <summary>
        ''' Lazy create-or-lookup for digital input 2, named with "Digital Input 2".
        ''' </summary>
        Public Function GetDigitalInput2ObjectResource() As BacnetSmartButtonDigitalInput2ObjectResource
            If Index = -1 Then
                Return New BacnetSmartButtonDigitalInput2ObjectResource(-1)
            End If
            Dim digitalInput2Object As BacnetSmartButtonDigitalInput2ObjectResource

            If GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput2ObjectResource)).Count = 0 Then

                Dim resourceAttribute As System.ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute)
                digitalInput2Object = Me.ResourceManager.CreateInactiveResource(GetType(BacnetSmartButtonDigitalInput2ObjectResource), Index)
                digitalInput2Object.ObjectName.Value = String.Format("{0} {1} Digital Input 2", resourceAttribute.Description, Index + 1)
                digitalInput2Object.Visible.Value = Index >= 0
                digitalInput2Object.Save()
                Me.ResourceManager.AddRelation(Me, digitalInput2Object, ResourceRelationshipType.Association)
            Else
                digitalInput2Object = CType(GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput2ObjectResource))(0).ToResource, BacnetSmartButtonDigitalInput2ObjectResource)
            End If

            Return digitalInput2Object

        End Function
        ''' <summary>
        ''' Lazy create-or-lookup for digital input 3, named with "Digital Input 3".
        ''' </summary>
        Public Function GetDigitalInput3ObjectResource() As BacnetSmartButtonDigitalInput3ObjectResource
            If Index = -1 Then
                Return New BacnetSmartButtonDigitalInput3ObjectResource(-1)
            End If
            Dim digitalInput3Object As BacnetSmartButtonDigitalInput3ObjectResource
            If GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput3ObjectResource)).Count = 0 Then

                Dim resourceAttribute As System.ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute)
                digitalInput3Object = Me.ResourceManager.CreateInactiveResource(GetType(BacnetSmartButtonDigitalInput3ObjectResource), Index)
                digitalInput3Object.ObjectName.Value = String.Format("{0} {1} Digital Input 3", resourceAttribute.Description, Index + 1)
                digitalInput3Object.Visible.Value = Index >= 0
                digitalInput3Object.Save()
                Me.ResourceManager.AddRelation(Me, digitalInput3Object, ResourceRelationshipType.Association)
            Else
                digitalInput3Object = CType(GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput3ObjectResource))(0).ToResource, BacnetSmartButtonDigitalInput3ObjectResource)
            End If

            Return digitalInput3Object
        End Function
        ''' <summary>
        ''' Lazy create-or-lookup for digital input 4, named with "Digital Input 4".
        ''' </summary>
        Public Function GetDigitalInput4ObjectResource() As BacnetSmartButtonDigitalInput4ObjectResource
            If Index = -1 Then
                Return New BacnetSmartButtonDigitalInput4ObjectResource(-1)
            End If
            Dim digitalInput4Object As BacnetSmartButtonDigitalInput4ObjectResource
            If GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput4ObjectResource)).Count = 0 Then

                Dim resourceAttribute As System.ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute)
                digitalInput4Object = Me.ResourceManager.CreateInactiveResource(GetType(BacnetSmartButtonDigitalInput4ObjectResource), Index)
                digitalInput4Object.ObjectName.Value = String.Format("{0} {1} Digital Input 4", resourceAttribute.Description, Index + 1)
                digitalInput4Object.Visible.Value = Index >= 0
                digitalInput4Object.Save()
                Me.ResourceManager.AddRelation(Me, digitalInput4Object, ResourceRelationshipType.Association)
            Else
                digitalInput4Object = CType(GetRelationsAsSource(GetType(BacnetSmartButtonDigitalInput4ObjectResource))(0).ToResource, BacnetSmartButtonDigitalInput4ObjectResource)
            End If

            Return digitalInput4Object
        End Function

#End Region

#Region "Configuration"

        ''' <summary>
        ''' After a successful write, the device's object list is refreshed, since the write may
        ''' change which child objects the device exposes.
        ''' </summary>
        Protected Overrides Sub OnSuccessfulConfigurationWrite(ByVal platform As Platforms.Platform)
            RefreshDeviceObjectListUponConfigurationWrite(platform)
        End Sub

        ''' <summary>
        ''' Keeps Options bit 4 and the temperature unit in line with the new system.
        ''' UpdateResourceDrivenUsers runs last so users see both changes.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As Network.Data.MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)
            ' Default based on current measurement system
            Me.Options.Value(4).Value = (newSystem = Network.Data.MeasurementSystem.US)

            ' As at creation, only Metric maps to Celsius; every other value maps to Fahrenheit.
            Dim unit As Network.Data.Units.EngineeringUnits = CType(IIf(newSystem = Network.Data.MeasurementSystem.Metric, Network.Data.Units.EngineeringUnits.DegreesCelsius, Network.Data.Units.EngineeringUnits.DegreesFahrenheit), Network.Data.Units.EngineeringUnits)
            ' This may create the temperature object if it is still missing.
            Me.GetTemperatureObjectResource().ObjectUnit.Value = unit

            UpdateResourceDrivenUsers()
        End Sub

        ''' <summary>
        ''' All five children are made visible before configuring, so the device write includes
        ''' them. When no device platform is usable, or the project is switching platforms, the
        ''' change is only saved locally.
        ''' </summary>
        Protected Overrides Sub OnFirstUserAdded(user As ResourceUserInfo)
            GetTemperatureObjectResource().Visible.Value = True
            GetDigitalInput1ObjectResource().Visible.Value = True
            GetDigitalInput2ObjectResource().Visible.Value = True
            GetDigitalInput3ObjectResource().Visible.Value = True
            GetDigitalInput4ObjectResource().Visible.Value = True
            ' At this point, a device platform be available so we can serialize the resource into the Object Manager
            If Me.Project IsNot Nothing AndAlso Me.DevicePlatform IsNot Nothing AndAlso Not Me.Project.ChangingDevicePlatform Then
                ' Serialize the resource into the Object Manager
                Me.ConfigureDeviceAsync(Me.DevicePlatform)
            Else
                Me.Save()
            End If
        End Sub

        ''' <summary>
        ''' This mirrors OnFirstUserAdded: all five children are hidden, and then the device is
        ''' reconfigured or the resource is saved under the same conditions.
        ''' </summary>
        Protected Overrides Sub OnLastUserRemoved(user As ResourceUserInfo)
            ' Set Visible to false to free resources in down-stream points
            GetTemperatureObjectResource().Visible.Value = False
            GetDigitalInput1ObjectResource().Visible.Value = False
            GetDigitalInput2ObjectResource().Visible.Value = False
            GetDigitalInput3ObjectResource().Visible.Value = False
            GetDigitalInput4ObjectResource().Visible.Value = False

            If Me.Project IsNot Nothing AndAlso Me.DevicePlatform IsNot Nothing AndAlso Not Me.Project.ChangingDevicePlatform Then
                Me.ConfigureDeviceAsync(Me.DevicePlatform)
            Else
                Me.Save()
            End If
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Describes the first digital-input child object that the Smart Button creates and relates
    ''' through GetDigitalInput1ObjectResource.
    ''' </summary>
    <System.Serializable,
     System.ComponentModel.Description("Smart Button Digital Input 1 Object"),
     DefaultResourceMode(ResourceMode.Dynamic Or ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed),
     FixedResourceQuantity(Int32.MaxValue)>
    Public Class BacnetSmartButtonDigitalInput1ObjectResource
        Inherits BacnetObjectResource

#Region "Property Definitions"
        ''' <summary>
        ''' ObjectName is the property that CopyTo and the parent getter rename or set to the
        ''' default "... Digital Input 1" name.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return CType(Me.Properties("ObjectName"), StringProperty)
            End Get
        End Property
        ''' <summary>
        ''' ObjectUnit holds an EngineeringUnits code. Changing it re-derives the base units of
        ''' CovIncrement through OnResourcePropertyChanged.
        ''' </summary>
        Public ReadOnly Property ObjectUnit As ScalarProperty
            Get
                Return CType(Me.Properties("ObjectUnit"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
            Get
                Return CType(Me.Properties("CovPeriod"), ScalarWithUnitsProperty)
            End Get
        End Property
        Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
            Get
                Return CType(Me.Properties("CovMinSendTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
            Get
                Return CType(Me.Properties("CovIncrement"), ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <summary>
        ''' ObjectType is stored as an 8-bit scalar. The identifier, however, is built from
        ''' GetObjectType, not from this value.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return CType(Me.Properties("ObjectType"), ScalarProperty)
            End Get
        End Property


        ''' <summary>
        ''' Visible is toggled by the parent Smart Button when its first user is added or its last
        ''' user is removed.
        ''' </summary>
        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return CType(Me.Properties("Visible"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' A fixed Binary result, which makes GetObjectIdentifier take the BinaryInput branch.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Binary
        End Function

#End Region

#Region "Constants"
        ' An object instance ID must be between 0 and 0x3FFFFF (4,194,303 decimal) inclusive. Therefore, we offset the object id by at least 4000
        Private Const ObjectInstanceIdOffset As Integer = 4005
        ''' <summary>
        ''' Each Index gets a block of 100 instance numbers: Index 0 gives 4005, Index 1 gives 4105,
        ''' and Index 3 gives 4305. The 0x3FFFFF ceiling is kept up to Index 41902.
        ''' </summary>
        Private Const IndexOffsetMultiplier As Integer = 100
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Index is the button's Index, passed in when the parent creates this object.
        ''' </summary>
        Public Sub New(index As Int32)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor that hands restoration to the base class.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region "Initialization"

        Protected Overrides Sub InitializeProperties()
            ' The property names registered here must match the string keys used by the accessors
            ' above.
            Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Seconds)))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Seconds)))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BooleanProperty(Me, "Visible"))
            ' Visible stays a configuration-tool setting and is not written into the binary data
            ' produced for the device.
            Me.Visible.IncludeInBinaryStream = False
            ' The COV defaults are a minimum send time of 5 seconds, a period of 300 seconds and
            ' an increment of 1. The increment's units are frozen, so only UpdateCovIncrementUnit
            ' changes them.
            Me.CovMinSendTime.Value = 5
            Me.CovPeriod.Value = 300
            Me.CovIncrement.Value = 1
            Me.CovIncrement.FreezeUnits = True
            Me.Save()
        End Sub

#End Region

#Region "Lifetime Management"

        ''' <summary>
        ''' When a relation targets this object, the display name comes from the source Smart Button
        ''' resource, so the child shows its parent's name. The cast assumes that the first
        ''' relation's source is a BacnetSmartButtonResource.
        ''' </summary>
        Public Overrides Function GetDefaultNameToDisplay() As String
            If GetRelationsAsTarget.Count > 0 Then
                Return CType(GetRelationsAsTarget()(0).FromResource, BacnetSmartButtonResource).GetDefaultNameToDisplay()
            End If
            ' Falls back to the base name when no relation targets this object, for example for
            ' the throwaway Index -1 objects.
            Return MyBase.GetDefaultNameToDisplay()
        End Function
#End Region

#Region "BACnet"
        Public Overrides Function GetObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            Select Case GetObjectType()
                Case BacnetObjectType.Binary
                    ' Uses the BinaryInput type with instance number 4005 + Index × 100. For
                    ' example, Index 2 gives BinaryInput 4205.
                    Return New Network.Data.Bacnet.ObjectIdentifier(Network.Data.Bacnet.ObjectType.BinaryInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))

                Case BacnetObjectType.MultiState
                    Return New Network.Data.Bacnet.ObjectIdentifier(Network.Data.Bacnet.ObjectType.MultiStateInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))

                Case Else
                    ' For any other object type, the type code is 0, while the same
                    ' instance-number formula applies.
                    Return New Network.Data.Bacnet.ObjectIdentifier(0, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))
            End Select
        End Function
#End Region

#Region "Property Change Notifications"
        ''' <summary>
        ''' The base handler runs first. Then any ObjectUnit change resynchronises CovIncrement's
        ''' base units.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)
            If e.Property Is Me.ObjectUnit Then
                UpdateCovIncrementUnit()
            End If
        End Sub

        ''' <summary>
        ''' After loading, the CovIncrement base units are re-derived from the restored ObjectUnit
        ''' so the two agree without a property change.
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)
            UpdateCovIncrementUnit()
        End Sub

        Private Sub UpdateCovIncrementUnit()
            ' NoUnits clears the base units instead of looking up a unit for that code.
            If Me.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.NoUnits Then
                Me.CovIncrement.SetBaseUnits(Nothing)
            Else
                ' The stored ObjectUnit value is converted to an integer and resolved as an
                ' EngineeringUnits code through UnitsManager.
                Me.CovIncrement.SetBaseUnits(Network.Data.Units.UnitsManager.GetUnit(CInt(Me.ObjectUnit.Value)))
            End If
            ' A value-changed notification is raised even though the value is unchanged, so
            ' listeners pick up the new units.
            Me.CovIncrement.NotifyValueChanged(Me.CovIncrement, Nothing)
        End Sub
#End Region

    End Class
End Namespace
