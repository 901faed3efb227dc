' Defines a BACnet object, marked as an ASN sequence, whose only added property holds a collection
' of string-value entries. The constructor fixes its object identifier. InitializeProperties runs
' the base setup and then creates that property with an empty collection, which the two read-only
' accessors expose.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Network.Data

Namespace Model.Data.IP
<Asn.AsnSequence()>
Public Class BacnetIPEnumeration
    Inherits StandardBacnetObject


    Public ReadOnly Property ListOfObjectPropertyStringValueProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of BacnetIPStringValue))
        Get
            Return m_ListOfObjectPropertyStringValueProperty
        End Get
    End Property
    Private m_ListOfObjectPropertyStringValueProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of BacnetIPStringValue))

    Public ReadOnly Property ListOfObjectPropertyStringValue As ObjectPropertyCollection(Of BacnetIPStringValue)
        Get
            ' Reads through the field assigned in InitializeProperties; until that override has
            ' run the field is Nothing.
            Return Me.m_ListOfObjectPropertyStringValueProperty.Value
        End Get
    End Property


    Public Sub New(device As IDevice)
        MyBase.New(device, New Network.Data.Bacnet.ObjectIdentifier(1029UI))
    End Sub


    Protected Overrides Sub InitializeProperties()
        ' The base properties are set up before this object's own property is added.
        MyBase.InitializeProperties()

        m_ListOfObjectPropertyStringValueProperty = New GenericBacnetProperty(Of ObjectPropertyCollection(Of BacnetIPStringValue))(
            Me, "ListOfObjectPropertyStringValue", New ObjectPropertyCollection(Of BacnetIPStringValue)
        )

    End Sub

End Class
End Namespace
