' Reads the BACnet part of a trend log resource's configuration from JSON. Most properties go
' through the inherited object-resource reader. LogInterval and IntervalOffset are intercepted so
' that their JSON values can be divided by 100 before being stored. Each is found by the JSON name
' that the class's attribute provider assigns to it.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON deserialization for <see cref="IP2BacnetTrendLogResource" />.
''' </summary>
<ObjectAttributeProvider(GetType(IP2TrendLogResourceJsonAttributeProvider))>
Public Class IP2TrendLogResourceBacnetJsonReader
    Inherits IP2ObjectResourceBacnetJsonReader

    Public Shadows Property ObjectToRead As IP2BacnetTrendLogResource
        Get
            Return DirectCast(MyBase.ObjectToRead, IP2BacnetTrendLogResource)
        End Get
        Set(value As IP2BacnetTrendLogResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return (GetType(IP2BacnetTrendLogResource).IsAssignableFrom(objectType))
    End Function

    ''' <summary>
    ''' Reads the specified <see cref="ObjectProperty" />.
    ''' </summary>
    ''' <param name="prop">The <see cref="ObjectProperty" /> to read.</param>
    ''' <param name="node">The <see cref="JContainer" /> containing the property to read.</param>
    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
        Select Case True
            ' The JSON value is divided by 100, so 6000 becomes 60. Assigning the Double quotient
            ' to the Integer v rounds it, so 150 gives 2. A missing property or a result of 0
            ' leaves LogInterval unchanged.
            Case prop Is ObjectToRead.LogInterval
                'Conversion
                Dim v As Integer = 0
                ' SelectToken returns the value token. Its Parent is the JProperty holding it, or
                ' Nothing when the name is absent.
                Dim logIntervalJProp As JProperty = DirectCast(node.SelectToken(AttributeResolver.GetJsonPropertyName(prop)), JToken)?.Parent
                If (logIntervalJProp IsNot Nothing) Then
                    v = (Convert.ToInt32(logIntervalJProp.Value) / 100.0)
                End If
                If (v <> 0) Then
                    prop.FastSetValue(v)
                    prop.Save()
                End If
            ' Unlike LogInterval, this quotient is stored even when it is 0, and the Double goes
            ' straight to FastSetValue. Nothing is set when the property is absent.
            Case prop Is ObjectToRead.IntervalOffset
                'Conversion
                Dim intervalOffsetJProp As JProperty = DirectCast(node.SelectToken(AttributeResolver.GetJsonPropertyName(prop)), JToken)?.Parent
                If (intervalOffsetJProp IsNot Nothing) Then
                    prop.FastSetValue(Convert.ToInt32(intervalOffsetJProp.Value) / 100.0)
                    prop.Save()
                End If
            ' Every other property uses the base reader's handling.
            Case Else
                MyBase.ReadPropertyFromJObject(prop, node)
        End Select
    End Sub

End Class
End Namespace
