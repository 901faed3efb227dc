Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Properties

''' <summary>
''' Base of the standard BACnet objects (clause 12) held by a device. A property value not read
''' yet is read from the owner device on first access (ReadProperty), and a saved change is
''' written back to it (WriteProperty). An object made without an owner only keeps its values in
''' memory.
''' </summary>
<Serializable()> _
Public MustInherit Class StandardBacnetObject
    Inherits BacnetObject
    Implements INetworkObject

#Region "Fields"

    <NonSerialized()> _
    Private m_Owner As IDevice

    Private m_ObjectIdentifier As ObjectIdentifier

    <NonSerialized()> _
    Private m_Services As New List(Of IService)()

    ''' <summary>
    ''' Object_Name. The field carries the BACnet property name, so Properties("ObjectName")
    ''' finds it.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.ObjectName), AsnTagNumber(77), ReadOnce()> _
    Protected ObjectName As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Object_Identifier. Holds the identifier given at construction; changing it (a new device
    ''' instance) changes the identifier the object is read and written under.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.ObjectIdentifier), AsnTagNumber(75), ReadOnce()> _
    Protected m_ObjectIdentifierProperty As GenericBacnetProperty(Of ObjectIdentifier)

#End Region

#Region "Constructors"

    Protected Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        MyBase.New()
        m_Owner = owner
        m_ObjectIdentifier = identifier
        m_ObjectIdentifierProperty.FastSetValue(identifier)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        m_ObjectIdentifier = CType(info.GetValue("ObjectIdentifier", GetType(ObjectIdentifier)), ObjectIdentifier)
        m_ObjectIdentifierProperty.FastSetValue(m_ObjectIdentifier)
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("ObjectIdentifier", Me.ObjectIdentifier)
    End Sub

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        ObjectName = New GenericBacnetProperty(Of String)(Me, "ObjectName")
        m_ObjectIdentifierProperty = New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifierProperty")
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Owner As INetworkObject Implements INetworkObject.Owner
        Get
            Return m_Owner
        End Get
    End Property

    ''' <summary>
    ''' The device that holds this object; its services read and write the object.
    ''' </summary>
    Public ReadOnly Property Device As IDevice
        Get
            Return m_Owner
        End Get
    End Property

    ''' <summary>
    ''' The owner device's path and the object identifier, which is unique in the device.
    ''' </summary>
    Public ReadOnly Property Path As String Implements INetworkObject.Path
        Get
            If m_Owner Is Nothing Then Return Me.ObjectIdentifier.ToString()
            Return m_Owner.Path & DataObjectServer.ObjectPathSeparator & Me.ObjectIdentifier.ToString()
        End Get
    End Property

    Public ReadOnly Property ObjectIdentifier As ObjectIdentifier
        Get
            Return m_ObjectIdentifierProperty.Value
        End Get
    End Property

    Public ReadOnly Property ObjectIdentifierProperty As GenericBacnetProperty(Of ObjectIdentifier)
        Get
            Return m_ObjectIdentifierProperty
        End Get
    End Property

    Public ReadOnly Property ObjectType As ObjectType
        Get
            Return Me.ObjectIdentifier.ObjectType
        End Get
    End Property

    ''' <summary>
    ''' The Object_Name of the object.
    ''' </summary>
    Public Shadows Property Name As String Implements INetworkObject.Name
        Get
            Return ObjectName.Value
        End Get
        Set(value As String)
            ObjectName.Value = value
        End Set
    End Property

    Public ReadOnly Property ObjectNameProperty As GenericBacnetProperty(Of String)
        Get
            Return ObjectName
        End Get
    End Property

    ''' <summary>
    ''' ReadOnlyProperty(True) marks a property read-only on the protocol side only (it is never
    ''' written to the device); code still sets it locally, so no validator stops the setters.
    ''' </summary>
    Public Overrides Property PropertyValidatorsEnabled As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Whether the object sends change-of-value notifications. False unless a derived object says
    ''' otherwise.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsCovNotifications As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Device access"

    ''' <summary>
    ''' Reads the value of one of the object's properties from the owner device.
    ''' </summary>
    Public Sub ReadProperty(ByVal prop As BacnetProperty)
        Dim service As IBacnetService = TryCast(m_Owner, IBacnetService)
        If service Is Nothing Then Exit Sub

        prop.FastSetValue(service.ReadObjectProperty(Me.ObjectIdentifier, prop.PropertyIdentifier, prop.ValueType, -1, prop.NetworkTimeOut))
    End Sub

    ''' <summary>
    ''' Writes the value of one of the object's properties to the owner device.
    ''' </summary>
    Public Sub WriteProperty(ByVal prop As BacnetProperty)
        Dim service As IBacnetService = TryCast(m_Owner, IBacnetService)
        If service Is Nothing Then Exit Sub

        ' A property with units gives its value as a Double; it is written as the property's own type (REAL for a Single).
        Dim value As Object = prop.Value
        If TypeOf prop Is IPropertyWithUnits Then value = Convert.ChangeType(value, prop.ValueType, Globalization.CultureInfo.InvariantCulture)
        service.WriteObjectProperty(Me.ObjectIdentifier, prop.PropertyIdentifier, value, -1, -1, prop.NetworkTimeOut)
    End Sub

    ''' <summary>
    ''' Reads several of the object's properties from the owner device at once, keyed by property.
    ''' </summary>
    Public Function ReadMultipleObjectProperties(ByVal properties As PropertyIdentifier()) As Dictionary(Of PropertyIdentifier, Object)
        Return DirectCast(m_Owner, IBacnetService).ReadObjectProperties(Me.ObjectIdentifier, properties)
    End Function

#End Region

#Region "INetworkObject"

    Public Function GetOwnerOfType(Of T As INetworkObject)() As T Implements INetworkObject.GetOwnerOfType
        If m_Owner Is Nothing Then Return Nothing
        If TypeOf CObj(m_Owner) Is T Then Return DirectCast(CObj(m_Owner), T)
        Return m_Owner.GetOwnerOfType(Of T)()
    End Function

    Public Function GetOwnerOfType(ByVal type As Type) As INetworkObject Implements INetworkObject.GetOwnerOfType
        If m_Owner Is Nothing Then Return Nothing
        If type.IsAssignableFrom(m_Owner.GetType()) Then Return m_Owner
        Return m_Owner.GetOwnerOfType(type)
    End Function

    ''' <summary>
    ''' A BACnet object holds no child objects.
    ''' </summary>
    Private Function GetChildLists() As IEnumerable(Of IEnumerable(Of INetworkObject)) Implements INetworkObject.GetChildLists
        Return New List(Of IEnumerable(Of INetworkObject))()
    End Function

    Public Function GetRoot() As INetworkObject Implements INetworkObject.GetRoot
        If m_Owner Is Nothing Then Return Me
        Return m_Owner.GetRoot()
    End Function

    Public Sub AddService(ByVal service As IService) Implements INetworkObject.AddService
        If service Is Nothing Then Return

        Dim existingService As IService = Me.GetService(service.GetType())
        If existingService IsNot Nothing Then m_Services.Remove(existingService)

        m_Services.Add(service)
    End Sub

    Public Function GetService(Of T As IService)() As T Implements INetworkObject.GetService
        Return CType(Me.GetService(GetType(T)), T)
    End Function

    Public Function GetService(ByVal serviceType As Type) As IService Implements INetworkObject.GetService
        Return m_Services.Find(Function(service As IService) serviceType.IsAssignableFrom(service.GetType()))
    End Function

    Public Function RemoveService(Of T As IService)() As T Implements INetworkObject.RemoveService
        Return CType(Me.RemoveService(GetType(T)), T)
    End Function

    Public Function RemoveService(ByVal serviceType As Type) As IService Implements INetworkObject.RemoveService
        Dim service As IService = Me.GetService(serviceType)
        If service IsNot Nothing Then
            m_Services.Remove(service)
        End If

        Return service
    End Function

    ''' <summary>
    ''' A BACnet object holds no child objects, so nothing is found.
    ''' </summary>
    Public Function FindFirstObject(Of T As INetworkObject)(ByVal predicate As Predicate(Of T)) As T Implements INetworkObject.FindFirstObject
        Return Nothing
    End Function

    Public Function FindObjects(Of T As INetworkObject)(ByVal predicate As Predicate(Of T), ByVal result As IList(Of T), ByVal maximum As Integer) As IEnumerable(Of T) Implements INetworkObject.FindObjects
        Return result
    End Function

    ''' <summary>
    ''' The path from the given object to this one, built as the other network objects build it.
    ''' </summary>
    Public Function GetRelativePath(ByVal relativeToObject As INetworkObject) As String Implements INetworkObject.GetRelativePath
        If relativeToObject Is Me Then
            Return Me.ObjectIdentifier.ToString()
        End If

        Return Braretix.Shared.Tools.FileSystem.GetRelativePath(Path, relativeToObject.Path).TrimStart("."c, "\"c, "/"c)
    End Function

#End Region

End Class
