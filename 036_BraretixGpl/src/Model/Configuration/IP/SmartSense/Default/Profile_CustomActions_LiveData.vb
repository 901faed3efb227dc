' Models SmartSense custom-action live data for BLE in three types: a group element holding one
' signed 8-bit status, a structured value holding a list named CustomActionCollection, and the
' characteristic carrying that structured value. Each type adds its children in
' InitializeProperties, after the base setup and before Save, and its read-only properties fetch
' those children back by name.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Model.Configuration.IP.SmartSense.Default
    <ObjectXmlWriter(GetType(BLEGroupElementXmlWriter))>
    Public Class DefaultSmartSenseBLECustomActionLiveData
        Inherits BLEGroupElement

#Region "Public Properties"
        Public ReadOnly Property CustomActionStatus As BLESignedInt8ValueElement
            Get
                ' The lookup key must match the name given in InitializeProperties exactly;
                ' renaming only one side means the property no longer finds the element.
                Return Me.Elements.Value.Item("CustomActionStatus")
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.New("CustomAction", 1)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' The status defaults to -1, the last constructor argument. The middle 0 plays the
            ' same role as the numbers 0 to 23 in the schedule group.
            Me.Elements.Value.Add(
                New BLESignedInt8ValueElement("CustomActionStatus", 0, -1))
            Me.Save()
        End Sub

#End Region

    End Class

    <ObjectXmlWriter(GetType(BLEStructuredValueXmlWriter))>
    Public Class DefaultSmartSenseBLECustomActionsLiveData
        Inherits BLEStructuredValue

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

            ' Nothing is put into the list here. BLEBinaryCollectionSizeRepresentation.None is
            ' chosen explicitly instead of the element's default.
            Me.Data.Value.Add(
                New BLEListElement("CustomActionCollection", 0) _
                    With {
                        .ElementsBinarySizeRepresentation = BLEBinaryCollectionSizeRepresentation.None
                    })

            Me.Save()
        End Sub

    End Class

    <ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLECustomActionsLiveDataCharacteristic
        Inherits BLECharacteristic(Of DefaultSmartSenseBLECustomActionsLiveData)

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

            ' Same order as the sunblinds characteristic: base setup first, then a fresh payload,
            ' then Save.
            Me.Value.FastSetValue(New DefaultSmartSenseBLECustomActionsLiveData())
            Me.Save()
        End Sub
    End Class

    ''' <summary>
    ''' Adds only a parameterless constructor; all writing behaviour comes from
    ''' BLEProfileSectionXmlWriter.
    ''' </summary>
    Public Class DefaultSmartSenseBLELiveDataSectionXmlWriter
        Inherits BLEProfileSectionXmlWriter

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
