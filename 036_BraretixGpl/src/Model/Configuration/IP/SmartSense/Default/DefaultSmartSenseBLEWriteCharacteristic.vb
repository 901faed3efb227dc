' Defines a characteristic whose value is a BLEXmlBinaryValue and whose XML output goes through
' BLECharacteristicXmlWriter.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Model.Configuration.IP.SmartSense.Default
    <ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLEWriteCharacteristic
        Inherits BLECharacteristic(Of BLEXmlBinaryValue)

#Region " Construction "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal id As UInteger)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' InitializeProperties gives the characteristic a fresh, empty BLEXmlBinaryValue and
            ' only then calls Save, so Save sees that value in place.
            Value.FastSetValue(New BLEXmlBinaryValue)
            Save()
        End Sub

#End Region ' Construction 

    End Class
End Namespace
