' Writes an IP2SmartSenseModuleResource to JSON on top of IPResourceJsonWriter, taking property
' names and visibility from IP2SmartSenseModuleResourceJsonAttributeProvider. Each sensor offset
' is written only when the module supports the matching input type. Configuration is written as a
' one-based string, and a virtual "key" property carries the one-based Index.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The json writer for the SmartSense module object.
    ''' </summary>
    <ObjectAttributeProviderAttribute(GetType(IP2SmartSenseModuleResourceJsonAttributeProvider))>
    Public Class IP2SmartSenseModuleResourceJsonWriter
        Inherits IPResourceJsonWriter

#Region "Object properties"
        ''' <summary>
        ''' Gets or Sets the IP2SmartSenseModuleResource object.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2SmartSenseModuleResource
            Get
                ' DirectCast throws if the base holds another type; CanWrite limits this writer to
                ' module resources and their subtypes.
                Return DirectCast(MyBase.ObjectToWrite, IP2SmartSenseModuleResource)
            End Get
            Set(ByVal value As IP2SmartSenseModuleResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

#Region "Overriden methods"
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SmartSenseModuleResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' The base check runs first, so a property the base rejects is skipped even when the
            ' module supports the matching input.
            If MyBase.ShouldWriteProperty(prop) = False Then
                Return False
            End If

            ' Select Case True with Is compares references, so each case matches only that exact
            ' property instance of the object being written.
            Select Case True
                Case prop Is ObjectToWrite.SensorHumidityOffset
                    ' For example, the humidity offset is left out when the module does not
                    ' support Humidity input.
                    Return ObjectToWrite.SupportsInputType(SmartSenseInputType.Humidity)
                Case prop Is ObjectToWrite.SensorTemperatureOffset
                    Return ObjectToWrite.SupportsInputType(SmartSenseInputType.SpaceTemp)
                Case prop Is ObjectToWrite.LuxOffset
                    Return ObjectToWrite.SupportsInputType(SmartSenseInputType.LuxLevel)
                Case Else
                    ' All other properties are written once the base check has passed.
                    Return True
            End Select
        End Function

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
            Select Case True
                Case prop Is ObjectToWrite.Configuration
                    ' The stored value is written one higher as a string, so a Configuration value
                    ' of 0 becomes "1". The key comes from the resolver, which here is
                    ' "configuration".
                    JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), (ObjectToWrite.Configuration.Value + 1).ToString)
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The base virtual properties are written first, then "key" is added. For example,
            ' Index 2 is written as "3".
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            ' Write the key.
            JsonTools.WriteElementValueFromPath(rootNode, "key", (ObjectToWrite.Index + 1).ToString)
        End Sub
#End Region
    End Class

End Namespace
