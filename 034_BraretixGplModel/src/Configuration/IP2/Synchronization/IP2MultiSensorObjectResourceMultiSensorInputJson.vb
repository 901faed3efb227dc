Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP2.Device.Common
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' This class is responsible for json content that represents the representation of the 4 multi sensor properties as individual BACnet objects.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2MultiSensorObjectResourceJsonAttributeProvider), IP2MultiSensorObjectResourceJsonAttributeProvider.MultiSensorInputContext)>
    Public Class IP2MultiSensorObjectResourceMultiSensorInputJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Overloads Property ObjectToRead As IP2MultiSensorBacnetObjectResource
            Set(value As IP2MultiSensorBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return MyBase.ObjectToRead
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Read JSON values from <see cref="ObjectToRead"/> representing Multi-sensor magnitude, enum, flow and percent properties.
        ''' <para>Only the <see cref="ObjectToRead"/>.<see cref="IP2MultiSensorBacnetObjectResource.ObjectUnit">ObjectUnit</see>
        ''' property is read.
        ''' The magnitude and enum variants are not considered.</para>
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' A base veto always wins. This override can only exclude further properties.
            If Not MyBase.ShouldReadProperty(prop) Then Return False

            Select Case True
                Case prop Is ObjectToRead.ObjectUnit
                    ' the unit is read only if the descriptor is 0 => magnitude
                    ' when the unit is available, but it is not part of the json, the preexisting value is "written" (value synchronization; see CopyPropertyValue) 
                    ' this is infortunate, as it cast doubt on the descriptor, sending unexpected notifications/modifications
                    ' => only read the units if the magnitude descriptor is selected
                    ' the units are still programatically changable 
                    Return ObjectToRead.ObjectType = ObjectType.AnalogInput

                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' The format is derived from the ObjectUnit value, not from rootNode. Non-Magnitude
        ''' objects get no format read here.
        ''' </summary>
        Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
            Select Case ObjectToRead.ObjectType
                Case ObjectType.AnalogInput
                    ' note that we use Braretix.Iot.Drivers.MultiSensor.ObjectUnit.Value to set the Unit.GpiUnitConvert, while we use the value of the ObjectUnit output from ObjectToRead
                    ' we do load the magnitude resource "manually" so that we can set it;
                    ' we can be certain that it will be correctly loaded as the Magnitude type has a proper default unit 
                    ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)
            End Select
        End Sub

        ''' <summary>
        ''' True when no format exists yet, or for a Magnitude object whose format is an
        ''' EngineeringUnitsFormat. An existing format of any other kind, or on a non-Magnitude
        ''' object, is left as it is.
        ''' </summary>
        Protected Overrides Function ShouldReadFormat() As Boolean
            Return ObjectToRead.ResourceFormat Is Nothing OrElse
                (ObjectToRead.ObjectType = ObjectType.AnalogInput AndAlso TypeOf ObjectToRead.ResourceFormat Is EngineeringUnitsFormat)
        End Function
    End Class

    ''' <summary>
    ''' This class is responsible for reconciling DTM resources that represent Multi-sensor variant MI, EI, FI, PI,
    ''' and the resources built from these configurations.
    ''' <para>See also <see cref="M:IP2MultiSensorObjectResourceMultiSensorInputJsonWriter.ShouldWriteProperty(Braretix.Shared.Properties.ObjectProperty)"/>.</para>
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2MultiSensorObjectResourceJsonAttributeProvider), IP2MultiSensorObjectResourceJsonAttributeProvider.MultiSensorInputContext)>
    Public Class IP2MultiSensorObjectResourceMultiSensorInputJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter


        Public Overloads Property ObjectToWrite As IP2MultiSensorBacnetObjectResource
            Set(value As IP2MultiSensorBacnetObjectResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return MyBase.ObjectToWrite
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' A base veto always wins. This override can only exclude further properties.
            If Not MyBase.ShouldWriteProperty(prop) Then Return False

            Select Case True
                ' This mirrors the reader's rule, so units only round-trip for Magnitude objects.
                Case prop Is ObjectToWrite.ObjectUnit
                    ' the unit is written only if the descriptor is 0 => magnitude
                    ' when the unit is available, but it is not part of the json, the preexisting value is "written" (value synchronization; see CopyPropertyValue) 
                    ' this is infortunate, as it cast doubt on the descriptor, sending unexpected notifications/modifications
                    ' => only write the units if the magnitude descriptor is selected
                    ' the units are still programatically changable
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogInput

                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' The base method is not called, so none of the base class's virtual properties appear in
        ''' this request.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' No virtual properties
        End Sub
    End Class

    ''' <summary>
    ''' Backs the WriteMultiSensor request. It emits no object properties and no description;
    ''' anything else in the output comes only from the base writer.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2MultiSensorObjectResourceJsonAttributeProvider))>
    Public Class IP2MultiSensorObjectResourceMultiSensorJsonWriter
        Inherits IPResourceJsonWriter


        Public Overloads Property ObjectToWrite As IP2MultiSensorBacnetObjectResource
            Set(value As IP2MultiSensorBacnetObjectResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return MyBase.ObjectToWrite
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ' Do not write any properties; the resource will be filled with default values
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            Return False
        End Function

        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
            ' Do not write any description
        End Sub
    End Class

End Namespace
