' Serializes a BACnet trend-log resource to JSON, converting three timing properties before
' writing them and passing every other property to the base writer. The shadowed ObjectToWrite
' gives typed access to the object held by the base class, and CanWrite limits this writer to that
' resource type and its subclasses. The written log interval and fallback poll interval depend on
' the resource's LoggingType, so that value must be readable whenever those two properties are
' written.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON serialization for <see cref="IP2BacnetTrendLogResource" />.
''' </summary>
<ObjectAttributeProvider(GetType(IP2TrendLogResourceJsonAttributeProvider))>
Public Class IP2TrendLogResourceBacnetJsonWriter
    Inherits IP2ObjectResourceBacnetJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetTrendLogResource
        Get
            ' DirectCast throws if the base class holds an object of another type, so set it
            ' through this property or with a trend-log resource.
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetTrendLogResource)
        End Get
        Set(value As IP2BacnetTrendLogResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return (GetType(IP2BacnetTrendLogResource).IsAssignableFrom(objectType))
    End Function

    ''' <summary>
    ''' Writes the specified <see cref="Shared.Properties.ObjectProperty" />.
    ''' </summary>
    ''' <param name="prop">The <see cref="Shared.Properties.ObjectProperty" /> to write.</param>
    ''' <param name="node">The <see cref="JObject" /> containing the propective property.</param>
    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
        ' Branches on the reference identity of prop. All other properties are written by the base
        ' writer.
        Select Case True
            Case prop Is ObjectToWrite.LogInterval
                Dim logInterval As Integer
                'Conversion
                Select Case ObjectToWrite.LoggingType.Value
                    Case BacnetIPTrendLoggingType.Polled
                        ' Scaled by 100 and converted by CInt, so a stored interval of 1.5 is
                        ' written as 150.
                        logInterval = CInt(ObjectToWrite.LogInterval.Value * 100)
                    Case Else
                        ' Any logging type other than Polled writes 0, whatever interval is
                        ' stored.
                        logInterval = 0
                End Select
                JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), logInterval)
            Case prop Is ObjectToWrite.FallbackPollInterval
                Dim val As Integer
                'Conversion
                Select Case ObjectToWrite.LoggingType.Value
                    Case BacnetIPTrendLoggingType.Cov
                        val = CInt(ObjectToWrite.FallbackPollInterval.Value)
                    Case Else
                        ' Any logging type other than Cov writes the fixed 900 and ignores the
                        ' stored fallback value.
                        val = 900
                End Select
                JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), val)
            ' Scaled by 100 like the log interval, but for every logging type.
            Case prop Is ObjectToWrite.IntervalOffset
                'Conversion
                JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), CInt(ObjectToWrite.IntervalOffset.Value * 100))
            Case Else
                MyBase.WritePropertyToJObject(prop, node)
        End Select
    End Sub
End Class
End Namespace
