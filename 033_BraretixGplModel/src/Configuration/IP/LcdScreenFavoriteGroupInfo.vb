Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    ''' <summary>
    ''' Favorite group component that holds the allowed access rights of the group
    ''' </summary>
    <Serializable>
    <XmlElementName("Group")>
    <DisplayName("")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class LcdScreenFavoriteGroupInfo
        Inherits [Shared].Properties.Component

#Region " Properties "

        ''' <summary>
        ''' The name is hidden from the property grid but is still written as an element.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Element)>
        <Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Written as the enum name text in a Read element.
        ''' </summary>
        <DisplayName("Read")>
        <XmlElementName("Read")>
        <XmlRepresentation(XmlRepresentation.Element)>
        <ValueRepresentation(ValueRepresentation.Text)>
        <BindableProperty(False)>
        Public ReadOnly Property ReadOnlyAccess As GenericProperty(Of LcdUserAccessRight)
            Get
                Return DirectCast(Properties("ReadOnlyAccess"), GenericProperty(Of LcdUserAccessRight))
            End Get
        End Property

        ''' <summary>
        ''' Written as the enum name text in a ReadWrite element.
        ''' </summary>
        <DisplayName("Read/Write")>
        <XmlElementName("ReadWrite")>
        <XmlRepresentation(XmlRepresentation.Element)>
        <ValueRepresentation(ValueRepresentation.Text)>
        <BindableProperty(False)>
        Public ReadOnly Property ReadWriteAccess As GenericProperty(Of LcdUserAccessRight)
            Get
                Return DirectCast(Properties("ReadWriteAccess"), GenericProperty(Of LcdUserAccessRight))
            End Get
        End Property

#End Region 'Properties

#Region " Methods "

        ''' <summary>
        ''' The getters look these properties up by these exact keys, so the strings must match.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of LcdUserAccessRight)(Me, "ReadOnlyAccess"))
            AddProperty(New GenericProperty(Of LcdUserAccessRight)(Me, "ReadWriteAccess"))
        End Sub

#End Region 'Methods

#Region " Overrides "

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds a LcdScreenFavoriteGroupInfo from a Favorite Group
        ''' </summary>
        ''' <param name="fav">A FavoriteGroup object</param>
        Public Sub New(fav As FavoriteGroup)
            ' Both rights start at ReadOnly1. The group name is copied once and is not kept in
            ' step with the FavoriteGroup afterwards.
            Me.New(fav.Name.Value, LcdUserAccessRight.ReadOnly1, LcdUserAccessRight.ReadOnly1)
        End Sub

        ''' <summary>
        '''   Builds a LcdScreenFavoriteGroupInfo 
        ''' </summary>
        ''' <param name="groupName">The name of the favorite group</param>
        ''' <param name="readOnlyAccess">The minimum access rights authorized to read only the favorites of the group</param>
        ''' <param name="readWiteAccess">The minimum access rights authorized to read/write the favorites of the group</param>
        Public Sub New(groupName As String, readOnlyAccess As LcdUserAccessRight, readWiteAccess As LcdUserAccessRight)
            ' Name is what WriteFavoritesToXmlNode matches in its Group[@name] lookup, so the two
            ' must agree.
            Name.Value = groupName
            Me.ReadOnlyAccess.Value = readOnlyAccess
            Me.ReadWriteAccess.Value = readWiteAccess
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region 'Overrides

    End Class
End Namespace
