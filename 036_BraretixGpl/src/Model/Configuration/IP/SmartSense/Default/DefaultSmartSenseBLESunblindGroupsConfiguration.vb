' Holds the binary value for sunblind group configuration as a single list element named
' 'BlindGroupCollection'. InitializeProperties adds that element to Data, and Groups casts Data
' back to a collection of BLEElement to fetch it by name.
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common.BLE

Namespace Model.Configuration.IP.SmartSense.Default
    <ObjectXmlWriter(GetType(BLEXmlBinaryValueXmlWriter))>
    Public Class DefaultSmartSenseBLESunblindGroupsConfiguration
        Inherits BLEXmlBinaryValue

#Region " Public Properties "
        Public ReadOnly Property Groups() As BLEListElement
            Get
                ' DirectCast throws if Data.Value is not an ObjectPropertyContainerCollection(Of
                ' BLEElement); the key must match the element added in InitializeProperties.
                Return DirectCast(Me.Data.Value, ObjectPropertyContainerCollection(Of BLEElement))("BlindGroupCollection")
            End Get
        End Property
#End Region

#Region " Construction "

        Public Sub New()

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub


        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The element is created with ElementsBinarySizeRepresentation set to None instead of
            ' being left at its default.
            Me.Data.Value.Add(New BLEListElement("BlindGroupCollection", 16) With {.ElementsBinarySizeRepresentation = BLEBinaryCollectionSizeRepresentation.None})
            Save()
        End Sub


#End Region ' Construction

    End Class
End Namespace
