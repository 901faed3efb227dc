Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Properties
Imports System.Xml

Namespace Configuration.IP
    ''' <summary>
    ''' Defines a favorite managing a SmartVueModule object.
    ''' </summary>
    <Serializable()>
    Public Class SmartVueFavorite
        Inherits Favorite

        Public ReadOnly Property ModuleObjectType As GenericProperty(Of SmartVueInputType)
            Get
                Return CType(Properties("ModuleObjectType"), GenericProperty(Of SmartVueInputType))
            End Get
        End Property

        Public Sub New(resource As AdvancedConfigurableResource, moduleObjectType As SmartVueInputType)
            MyBase.New(resource)
            ' Relies on ModuleObjectType having been registered by InitializeProperties before
            ' this assignment, otherwise the property lookup fails.
            Me.ModuleObjectType.Value = moduleObjectType
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of SmartVueInputType)(Me, "ModuleObjectType"))
        End Sub

        ''' <summary>
        ''' Retrieves the name of the favorite depending on the module input/output type.
        ''' </summary>
        ''' <returns>The formatted name.</returns>
        Protected Overrides Function InternalGetName() As String
            ' Resource.Value must be an IPSmartVueModuleResource, otherwise the cast throws.
            Return CType(Resource.Value, IPSmartVueModuleResource).GetInputResource(ModuleObjectType.Value, True).ObjectName.Value
        End Function

        ''' <summary>
        ''' Gets the format of the favorite depending on the module input/output type.
        ''' </summary>
        ''' <returns>The format.</returns>
        Protected Overrides Function InternalGetFormat() As Shapes.Blocks.PortFormat
            ' A sensor input is shown as a boolean. Every other input type uses the engineering
            ' unit of its bound object.
            If ModuleObjectType.Value = SmartVueInputType.Sensor_Input Then
                Return New Shapes.Blocks.BooleanFormat()
            Else
                Return New Shapes.Blocks.EngineeringUnitsFormat(CType(Resource.Value, IPSmartVueModuleResource).GetInputResource(ModuleObjectType.Value, True).ObjectUnit.Value)
            End If
        End Function

        ''' <summary>
        ''' Gets the BACnet object's value formatted as the <see cref="Shapes.Blocks.PortFormat"/>.
        ''' </summary>
        ''' <returns>The formatted value.</returns>
        Protected Overrides Function InternalGetValue() As String
            ' Any failure, such as no device, no BACnet service or a failed read, returns the
            ' exception message as the displayed value instead of throwing.
            Try
                Dim service = CType(CType(Resource.Value, ResourceUsageInfo).DevicePlatform.Device, Network.Data.INetworkObject).GetService(Of IBacnetService)()
                Dim objectId = CType(Resource.Value, IPSmartVueModuleResource).GetObjectIdentifier(ModuleObjectType.Value)
                ' The present value is always read as Single, even when it is then shown with
                ' BooleanFormat.
                Dim presentValue = CSng(service.ReadObjectProperty(objectId, PropertyIdentifier.PresentValue, GetType(Single)))
                Return InternalGetFormat().GetFormattedText(presentValue, CType(Resource.Value, ResourceUsageInfo).Project)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Indicates whether the current favorite matches target object.
        ''' </summary>
        ''' <param name="obj">The target.</param>
        ''' <returns>true if the values match.</returns>
        Public Overrides Overloads Function Equals(obj As Object) As Boolean
            If TypeOf obj Is SmartVueFavorite Then
                Dim fav = CType(obj, SmartVueFavorite)
                ' Two favorites are equal only when they reference the same resource instance and
                ' the same input type.
                Return ReferenceEquals(fav.Resource.Value, Resource.Value) AndAlso (fav.ModuleObjectType.Value = ModuleObjectType.Value)
            Else
                Return MyBase.Equals(obj)
            End If
        End Function

        ''' <summary>
        '''     Writes the XML representation of the current instance.
        ''' </summary>
        ''' <param name="writer">The <see cref="XmlWriter" /> used to write the XML data.</param>
        Public Overrides Sub WriteToXml(writer As XmlWriter)
            ' The identifier is resolved before any output is written, so a failure here leaves no
            ' partial Favorite element.
            Dim objectId = CType(Resource.Value, IPSmartVueModuleResource).GetObjectIdentifier(ModuleObjectType.Value)
            writer.WriteStartElement("Favorite")
            ' Spaces are removed from the display name, so "A B" is written as "AB".
            writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(Resource.Value.GetType()).Replace(" ", String.Empty))
            writer.WriteAttributeString("index", CStr(CType(Resource.Value, ResourceUsageInfo).Index))
            writer.WriteAttributeString("name", GetName())
            ' The BACnet object type is written as its integer value, alongside the instance
            ' number.
            writer.WriteAttributeString("typeId", CStr(CInt(objectId.ObjectType)))
            writer.WriteAttributeString("networkInstance", CStr(objectId.InstanceId))
            writer.WriteEndElement()
        End Sub
    End Class

End Namespace
