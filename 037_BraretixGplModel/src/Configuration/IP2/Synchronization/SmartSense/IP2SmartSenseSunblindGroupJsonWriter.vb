' Writes one SmartSense sunblind group to JSON. The mode goes out as its text name and the four
' translation and rotation values as one-based indexes. Everything else goes through the group
' writer.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
<ObjectAttributeProvider(GetType(IP2SmartSenseSunblindGroupJsonAttributeProvider))>
Public Class IP2SmartSenseSunblindGroupJsonWriter
    Inherits IP2SmartSenseGroupJsonWriter

    ''' <summary>
    ''' Shadows the base property with a typed view; DirectCast throws if the stored object is not a
    ''' sunblind group.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As SmartSenseSunblindGroup
        Get
            Return DirectCast(MyBase.ObjectToWrite, SmartSenseSunblindGroup)
        End Get
        Set(value As SmartSenseSunblindGroup)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean

        Return GetType(SmartSenseSunblindGroup).IsAssignableFrom(objectType)

    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)

        If prop Is ObjectToWrite.SunblindMode Then
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.SunblindMode.Value.ToString())
        ElseIf prop Is ObjectToWrite.SunblindTranslationValue OrElse prop Is ObjectToWrite.SunblindTranslationFeedbackValue OrElse prop Is ObjectToWrite.SunblindRotationValue OrElse prop Is ObjectToWrite.SunblindRotationFeedbackValue Then
            ' Command and feedback values for both translation and rotation use the same index
            ' encoding.
            WriteValueHolder(prop, node)
        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If

    End Sub

    Private Sub WriteValueHolder(prop As ObjectProperty, node As JContainer)

        Dim sunblindValueHolder As SmartSenseEntityValueHolder = DirectCast(prop.Value, SmartSenseEntityValueHolder)

        ' For example, a holder with ValueIndex 4 is written as 5 under the short JSON name.
        node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), (sunblindValueHolder.ValueIndex.Value + 1))

    End Sub

End Class
End Namespace
