' Reads the BACnet part of an IP2 SmartSense object resource from JSON. It builds on the IP2
' object resource reader and only narrows which properties are taken from the JSON.
Imports System
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense

    ''' <summary>
    ''' The Json reader for a <see cref="IP2SmartSenseObjectResource"/>.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SmartSenseObjectResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2SmartSenseObjectResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        ''' <summary>
        ''' Get or set the object instance to read to.
        ''' </summary>
        Public Overloads Property ObjectToRead As IP2SmartSenseObjectResource
            Get
                Return CType(MyBase.ObjectToRead, IP2SmartSenseObjectResource)
            End Get
            Set(value As IP2SmartSenseObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' A property the base reader rejects stays rejected; only properties it accepts are
            ' checked further here.
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' ObjectName and ObjectUnit are never read, so their current values stay. CovIncrement
            ' is read only when the object type is AnalogInput, and every other property is read.
            Select Case True
                Case prop Is ObjectToRead.ObjectName : Return False
                Case prop Is ObjectToRead.ObjectUnit : Return False
                Case prop Is ObjectToRead.CovIncrement : Return ObjectToRead.ObjectType = Global.Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
                Case Else : Return True
            End Select
        End Function
    End Class
End Namespace
