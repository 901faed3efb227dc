' Reads the properties of an M-Bus device resource from JSON. Two properties get special handling
' and all others fall through to the base resource reader. The addressing mode is stored as text
' and mapped onto MBusDeviceAddressingMode. The points are handed to a collection helper that
' builds IP2MBusPoint objects, and the collection is saved only when the node actually held
' points.
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP.JSon.Synchronization
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP2.Synchronization.MBus
    <ObjectAttributeProvider(GetType(IP2MBusDeviceResourceJsonAttributeProvider))>
    Public Class IP2MBusDeviceResourceJsonReader
        Inherits IPResourceJsonReader

        Public Overloads Property ObjectToRead As IP2MBusDeviceResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2MBusDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2MBusDeviceResource).IsAssignableFrom(objectType)
        End Function


        ''' <summary>
        ''' Properties are matched by reference to the instances owned by the current ObjectToRead,
        ''' so ObjectToRead must be set before reading starts.
        ''' </summary>
        Protected Overrides Sub ReadPropertyFromJObject([property] As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
            Select Case True
                Case [property] Is ObjectToRead.AddressingMode
                    ReadAddressingModeFromJObject(node)
                Case [property] Is ObjectToRead.Points
                    ReadPointsFromJObject(node)
                Case Else
                    MyBase.ReadPropertyFromJObject([property], node)
            End Select
        End Sub


        ''' <summary>
        ''' A missing key leaves the current addressing mode untouched. Any text other than the two
        ''' accepted names throws a JSonReadException that names the JSON property.
        ''' </summary>
        Private Sub ReadAddressingModeFromJObject(node As Newtonsoft.Json.Linq.JContainer)
            Dim propertyName = Me.AttributeResolver.GetJsonPropertyName(Me.ObjectToRead.AddressingMode)
            Dim stringValue As String = Nothing
            If JsonTools.ReadIfAvailable(node, propertyName, stringValue) Then

                Select Case stringValue

                    ' The JSON name "Secondary" corresponds to the Full enum member, so the text
                    ' and the enum names differ on purpose.
                    Case "Secondary"
                        Me.ObjectToRead.AddressingMode.FastSetValue(Configuration.IP.MBus.MBusDeviceAddressingMode.Full)

                    Case "Primary"
                        Me.ObjectToRead.AddressingMode.FastSetValue(Configuration.IP.MBus.MBusDeviceAddressingMode.PrimaryAddress)

                    Case Else
                        Throw New JSonReadException(node, propertyName, $"{stringValue} is not a valid {GetType(Configuration.IP.MBus.MBusDeviceAddressingMode).Name} enum member")

                End Select
            End If
        End Sub

        Private Sub ReadPointsFromJObject(node As Newtonsoft.Json.Linq.JContainer)
            ' The helper fills the existing points collection value. The resource supplies runtime
            ' ids and new point ids, and the shared resolver lets each point be read by the reader
            ' registered for its type.
            Dim pointsReader As New IP2PointCollectionJsonReadHelper(Of IP2MBusPoint)(ObjectToRead.Points.Value) With
            {
                .PointRuntimeIdProvider = ObjectToRead,
                .PointIdGenerator = ObjectToRead,
                .ReaderResolver = ReaderResolver
            }

            ' Save runs only when the helper reports that a points entry was found, so a node
            ' without points leaves the stored collection as it was.
            If pointsReader.ReadPointsFromJObjectIfAvailable(node) Then
                ObjectToRead.Points.Save()
            End If
        End Sub
    End Class
End Namespace
