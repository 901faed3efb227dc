' Defines a BLE characteristic whose value is a BLEStringValue; its constructors only forward the
' name, id or serialization data to BLECharacteristic, and one of them also copies a default value
' in.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Factory
Imports Braretix.Gpl.Model.Configuration.Common.BLE

Namespace Model.Configuration.IP.SmartSense.Default

    Friend Class BLEStringCharacteristic
        Inherits BLECharacteristic(Of BLEStringValue)

#Region " Construction "

        Public Sub New()

        End Sub

        Public Sub New(ByVal name As String, ByVal id As UInteger)
            MyBase.New(name, id)
        End Sub

        ' Construction
        Public Sub New(ByVal name As String, ByVal id As UInteger, ByVal defaultValue As BLEStringValue)
            MyBase.New(name, id)
            ' FastSetValue runs only after MyBase.New has returned, since Visual Basic requires
            ' the base constructor call to come first.
            Me.Value.FastSetValue(defaultValue)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region ' Construction 

    End Class
End Namespace
