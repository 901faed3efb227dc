' Defines the BLE characteristic whose value is a DefaultSmartSenseBLESunblindsLiveData payload.
' InitializeProperties runs the base setup, installs a new payload, then calls Save, and the
' serialization constructor lets a stored instance be rebuilt.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.SmartSense.Default
    <ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLESunblindsLiveDataCharacteristic
        Inherits BLECharacteristic(Of DefaultSmartSenseBLESunblindsLiveData)

        Public Sub New()
        End Sub

        Public Sub New(name As String, id As UInteger)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Each initialization creates its own payload object rather than reusing one.
            Me.Value.FastSetValue(New DefaultSmartSenseBLESunblindsLiveData())
            Me.Save()
        End Sub
    End Class

End Namespace
