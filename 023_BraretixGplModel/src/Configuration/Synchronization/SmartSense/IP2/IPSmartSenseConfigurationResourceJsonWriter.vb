Imports System.Linq
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.Synchronization.SmartSense.IP2
''' <summary>
''' JSON Writer for IP SmartSense configuration resource 
''' </summary>
<ObjectAttributeProviderAttribute(GetType(IPSmartSenseConfigurationResourceJsonAttributeProvider))> _
Public Class IPSmartSenseConfigurationResourceJsonWriter
    Inherits Gpl.Model.Configuration.IP2.Synchronization.IPResourceJsonWriter

    ''' <summary>
    ''' This is a typed view of the base property. The DirectCast throws InvalidCastException if the
    ''' object being written is not a SmartSenseConfigurationResource.
    ''' </summary>
    Public Shadows Property ObjectToWrite As SmartSenseConfigurationResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, SmartSenseConfigurationResource)
        End Get
        Set(value As SmartSenseConfigurationResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseConfigurationResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Left empty on purpose, so no description is written for this resource.
    ''' </summary>
    Protected Overrides Sub WriteDescriptionToJObject(node As Newtonsoft.Json.Linq.JContainer)
    End Sub

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
        ' Properties are matched by reference, so each branch handles one property instance of the
        ' current resource, and everything else goes to the base writer. DefaultLanguage holds a
        ' display name and is written as the Name of the first language with an equal DisplayName,
        ' or as an empty string when no entry in Languages matches.
        If prop Is Me.ObjectToWrite.Languages Then
            '' Languages
            Dim json As JProperty

            ' Languages are written as an array of their Name values. Two languages give a
            ' two-element string array, and an empty list gives [].
            json = JsonTools.AppendProperty(node, Me.AttributeResolver.GetJsonPropertyName(prop))
            json.Value = New Newtonsoft.Json.Linq.JArray(
                DirectCast(
                    Me.ObjectToWrite.Languages.Value.Select(
                            Function(l) l.Name.Value
                    ), IEnumerable(Of String)
                )
            )

        ElseIf prop Is Me.ObjectToWrite.DefaultLanguage Then
            '' Misc
            '' Only the name is serialized, an empty one when no language matches
            JsonTools.AppendProperty(node, Me.AttributeResolver.GetJsonPropertyName(prop)).Value =
                If(Me.ObjectToWrite.Languages.Value.FirstOrDefault(
                    Function(l) l.DisplayName.Value.Equals(Me.ObjectToWrite.DefaultLanguage.Value)
                )?.Name.Value, String.Empty)

        ElseIf prop Is Me.ObjectToWrite.ShowTemperatureInternalSensorOnRemoteControl OrElse
               prop Is Me.ObjectToWrite.ShowHumidityInternalSensorOnRemoteControl Then
            '' Wireless room sensors show temperature/humidity
            'True: "Internal"
            'False: "External"
            JsonTools.WriteElementValueFromPath(
                node,
                Me.AttributeResolver.GetJsonPropertyFullName(prop),
                If(CBool(prop.Value), "Internal", "External")
            )

        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If
    End Sub

End Class

End Namespace
