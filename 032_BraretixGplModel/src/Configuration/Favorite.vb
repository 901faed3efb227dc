' Wraps a reference to a configurable resource as a favorite that belongs to one group. It can
' report the resource's name, display format and formatted present value. The resource is held in
' a registered "Resource" property, while the group link is kept outside serialization and is set
' through SetGroup. Each public getter delegates to an overridable Internal method, so derived
' favorites can supply their own answers. Favorites compare equal when they point to the same
' resource object, and each exports itself as one XML element with point information.
Imports System.IO
Imports System.Xml

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration
''' <summary>
''' Represents a favorite resource object.
''' </summary>
<Serializable()> Public Class Favorite
    Inherits Component

#Region "Private members"
    ''' <summary>
    ''' Not serialized, so after deserialization it stays Nothing until SetGroup is called again.
    ''' </summary>
    <NonSerialized()> Private m_Group As FavoriteGroup
#End Region

#Region "Properties"
    Public ReadOnly Property Resource() As GenericProperty(Of AdvancedConfigurableResource)
        Get
            ' Looks up, by its name, the property registered in InitializeProperties.
            Return DirectCast(Properties("Resource"), GenericProperty(Of AdvancedConfigurableResource))
        End Get
    End Property
    Public ReadOnly Property [Group]() As FavoriteGroup
        Get
            Return m_Group
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(resource As AdvancedConfigurableResource)
        MyBase.New("Favorite")
        ' Writes into the property that InitializeProperties registered under "Resource".
        Me.Resource.Value = resource
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Overriden methods"
    ''' <summary>
    ''' Initializes the object properties. Override to define the object's properties.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        AddProperty(New GenericProperty(Of AdvancedConfigurableResource)(Me, "Resource"))
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Sets the favorite's <see cref="Group" /> property.
    ''' </summary>
    Friend Sub SetGroup(ByVal group As FavoriteGroup)
        Me.m_Group = group
    End Sub
    ''' <summary>
    ''' Gets the name of the favorite.
    ''' </summary>
    Public Function GetName() As String
        Return InternalGetName()
    End Function
    Protected Overridable Function InternalGetName() As String
        ' Requires a resource to have been assigned, since its Name is read directly.
        Return Resource.Value.Name
    End Function
    ''' <summary>
    ''' Gets the default name of the favorite.
    ''' </summary>
    Public Function GetDefaultNameToDisplay() As String
        Return InternalGetDefaultNameToDisplay()
    End Function
    Protected Overridable Function InternalGetDefaultNameToDisplay() As String
        Return Resource.Value.GetDefaultNameToDisplay()
    End Function
    ''' <summary>
    ''' Gets the favorite's format.
    ''' </summary>
    Public Function GetFormat() As Shapes.Blocks.PortFormat
        Return InternalGetFormat()
    End Function
    Protected Overridable Function InternalGetFormat() As Shapes.Blocks.PortFormat
        ' A present-value holder's own format takes precedence over the resource's general format.
        If TypeOf Resource.Value Is Common.IPresentValueHolder Then
            Return DirectCast(Resource.Value, Common.IPresentValueHolder).GetFormat()
        End If
        Return Resource.Value.ResourceFormat
    End Function
    ''' <summary>
    ''' Gets the favorite's formatted value.
    ''' </summary>
    Public Function GetValue() As String
        Return InternalGetValue()
    End Function
    Protected Overridable Function InternalGetValue() As String
        If TypeOf Resource.Value Is Common.IPresentValueHolder Then
            Return DirectCast(Resource.Value, Common.IPresentValueHolder).GetFormattedValue()
        End If
        ' Resources without a present value show an empty string.
        Return String.Empty
    End Function
    Public Overrides Function Equals(obj As Object) As Boolean
        If Not TypeOf obj Is Favorite Then
            Return False
        End If
        ' Compares the referenced resources by identity, not the favorites themselves, so two
        ' Favorite objects for the same resource are equal.
        Return DirectCast(obj, Favorite).Resource.Value Is Resource.Value
    End Function
    ''' <summary>
    ''' Exports the favorite to the export XML file.
    ''' </summary>
    Public Overridable Sub WriteToXml(writer As XmlWriter)
        ' Resources without point information are skipped, and no element is written for them.
        If TypeOf Resource.Value Is IPointInfoProvider Then
            Dim info As PointInfo = DirectCast(Resource.Value, IPointInfoProvider).GetPointInformation()
            ' Writes one empty element that holds type, index, name, type id and network instance
            ' as attributes.
            writer.WriteStartElement("Favorite")
            writer.WriteAttributeString("type", info.TypeName)
            writer.WriteAttributeString("index", CStr(info.ResourceIndex))
            writer.WriteAttributeString("name", info.Name)
            writer.WriteAttributeString("typeId", CStr(info.TypeId))
            writer.WriteAttributeString("networkInstance", CStr(info.NetworkInstanceNumber))
            writer.WriteEndElement()
        End If
    End Sub
#End Region

End Class
End Namespace
