' Defines a BLE service with one characteristic, 'ResponselessRequest', which is a
' DefaultSmartSenseBLEWriteCharacteristic with id 0. InitializeProperties adds it and then sets
' its flags to WriteWithoutResponse through the ResponselessRequest property, which looks it up by
' name.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Model.Configuration.IP.SmartSense.Default
    <ObjectXmlWriter(GetType(BLEServiceXmlWriter))>
    Public Class DefaultSmartSenseBLEWriteService
        Inherits BLEService

#Region " Public Properties "

        Public ReadOnly Property ResponselessRequest() As DefaultSmartSenseBLEWriteCharacteristic
            Get
                ' The key must match the name passed to the characteristic in
                ' InitializeProperties.
                Return Characteristics.Value("ResponselessRequest")
            End Get
        End Property

#End Region ' Public Properties

#Region " Construction "

        Public Sub New()

        End Sub

        Public Sub New(ByVal name As String, ByVal id As UInteger)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Characteristics.Value.Add(New DefaultSmartSenseBLEWriteCharacteristic("ResponselessRequest", 0))
            ' This must follow the Add call, since ResponselessRequest reads the characteristic
            ' back from Characteristics by name; the assignment replaces the flags with
            ' WriteWithoutResponse alone.
            Me.ResponselessRequest.PropertyFlags.Value = BLECharacteristicPropertyFlags.WriteWithoutResponse
            Save()
        End Sub

#End Region ' Construction 

    End Class
End Namespace
