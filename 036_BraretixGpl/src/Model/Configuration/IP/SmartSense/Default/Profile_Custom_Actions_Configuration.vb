' Models SmartSense custom-action configuration for BLE as a BLEXmlBinaryValue, together with the
' characteristic that carries it. Its data holds one list named CustomActionCollection, added in
' InitializeProperties after the base setup and before Save. The CustomActions property reads the
' list back by that name.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Model.Configuration.IP.SmartSense.Default
    <ObjectXmlWriter(GetType(BLEXmlBinaryValueXmlWriter))>
    Public Class DefaultSmartSenseBLECustomActionsConfiguration
        Inherits BLEXmlBinaryValue

        Public ReadOnly Property CustomActions As BLEListElement
            Get
                Return Me.Data.Value.Item("CustomActionCollection")
            End Get
        End Property

        Public Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Uses the same list name as the live-data value, but passes 17 instead of 0 as the
            ' second argument. Nothing is put into the list here.
            Me.Data.Value.Add(
                New BLEListElement("CustomActionCollection", 17) _
                    With {
                        .ElementsBinarySizeRepresentation = BLEBinaryCollectionSizeRepresentation.None
                    })

            Me.Save()
        End Sub

    End Class

    <ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLECustomActionsConfigurationCharacteristic
        Inherits BLECharacteristic(Of DefaultSmartSenseBLECustomActionsConfiguration)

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
            ' Base setup, then a new configuration payload, then Save, the same order as the other
            ' characteristics.
            Me.Value.FastSetValue(New DefaultSmartSenseBLECustomActionsConfiguration())
            Me.Save()
        End Sub
    End Class
End Namespace
