' Marks one input of a SmartVue module as a favorite by storing the module resource and the input
' type. Name, format, live value and XML export all resolve that pair through the module. The
' module's ModuleObjects entry for the input type supplies the name and unit, and its
' GetObjectIdentifier supplies the BACnet object. The live value is read from the device on every
' call.
Imports System.Runtime.Serialization
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet
    <Serializable()>
    Public Class SmartVueFavorite
        Inherits Favorite

        Public ReadOnly Property ModuleObjectType As GenericProperty(Of SmartVueInputType)
            Get
                Return DirectCast(Me.Properties("ModuleObjectType"), GenericProperty(Of SmartVueInputType))
            End Get
        End Property

        ''' <summary>
        ''' Runs after base construction; the assignment needs the ModuleObjectType property to
        ''' already exist in Properties.
        ''' </summary>
        Public Sub New(ByVal resource As AdvancedConfigurableResource, ByVal moduleObjectType As SmartVueInputType)
            MyBase.New(resource)

            Me.ModuleObjectType.Value = moduleObjectType
        End Sub
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub


        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            MyBase.AddProperty(New GenericProperty(Of SmartVueInputType)(Me, "ModuleObjectType"))
        End Sub

        Protected Overrides Function InternalGetName() As String
            ' Resource must be a BacnetSmartVueModuleResource whose entry for this input type is a
            ' BacnetObjectAndAlarmParametersProperty, or the casts throw.
            Return DirectCast(DirectCast(Me.Resource.Value, BacnetSmartVueModuleResource).ModuleObjects.Value(Me.ModuleObjectType.Value), BacnetObjectAndAlarmParametersProperty).ObjectName.Value
        End Function

        Protected Overrides Function InternalGetFormat() As PortFormat
            ' Motion is shown as a boolean; every other input uses the engineering unit held in
            ' its entry's ObjectUnit.
            If Me.ModuleObjectType.Value = SmartVueInputType.Motion Then
                Return New BooleanFormat()
            Else
                Return New EngineeringUnitsFormat(CType(CInt(DirectCast(DirectCast(Me.Resource.Value, BacnetSmartVueModuleResource).ModuleObjects.Value(Me.ModuleObjectType.Value), BacnetObjectAndAlarmParametersProperty).ObjectUnit.Value), EngineeringUnits))
            End If
        End Function

        Protected Overrides Function InternalGetValue() As String
            ' Reads PresentValue as a Single, Motion included, and formats it with
            ' InternalGetFormat. Any failure returns the exception message as the displayed text
            ' instead of propagating.
            Try
                Dim objectId As ObjectIdentifier = DirectCast(Me.Resource.Value, BacnetSmartVueModuleResource).GetObjectIdentifier(Me.ModuleObjectType.Value)
                Dim value As Single = CSng(DirectCast(Me.Resource.Value.DevicePlatform.Device, Braretix.Network.Data.INetworkObject).GetService(Of Braretix.Network.Data.Bacnet.Services.IBacnetService)().ReadObjectProperty(objectId, PropertyIdentifier.PresentValue, GetType(Single)))
                Return Me.InternalGetFormat.GetFormattedText(value, Me.Resource.Value.Project)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If (TypeOf (obj) Is SmartVueFavorite) Then
                Dim other As SmartVueFavorite = DirectCast(obj, SmartVueFavorite)

                ' Two favorites match when they share the same resource instance and input type;
                ' other objects fall back to the base comparison.
                Return Object.ReferenceEquals(other.Resource.Value, Me.Resource.Value) AndAlso other.ModuleObjectType.Value = Me.ModuleObjectType.Value
            Else
                Return MyBase.Equals(obj)
            End If
        End Function

        Public Overrides Sub WriteToXml(ByVal writer As XmlWriter)
            ' The identifier is resolved before anything is written, so if that lookup fails no
            ' partial Favorite element is left in the writer.
            Dim objectId As ObjectIdentifier = DirectCast(Me.Resource.Value, BacnetSmartVueModuleResource).GetObjectIdentifier(Me.ModuleObjectType.Value)

            writer.WriteStartElement("Favorite")
            ' The resource display name has its spaces removed, so "A B" becomes "AB".
            writer.WriteAttributeString("type", Configuration.ResourceManager.GetResourceDisplayName(Me.Resource.Value.GetType).Replace(" ", ""))
            writer.WriteAttributeString("index", CStr(Me.Resource.Value.Index))
            writer.WriteAttributeString("name", Me.GetName)
            writer.WriteAttributeString("typeId", CStr(CInt(objectId.ObjectType)))
            writer.WriteAttributeString("networkInstance", CStr(objectId.InstanceId))
            writer.WriteEndElement()
        End Sub
    End Class
End Namespace
