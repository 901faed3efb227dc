' Holds, for one favorite group, the pair of LCD user access rights that apply to it: one level
' for reading and one for reading and writing. Both levels are generic properties registered in
' InitializeProperties and fetched back from Properties by key. The FavoriteGroup constructor
' takes only the group's name and starts both levels at Guest. The three-argument constructor sets
' the name and both levels explicitly.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.Common.ViewModel
    ''' <summary>
    ''' Class having a screen user access allowed for a favorite group
    ''' </summary>
    <DisplayName("")>
    Public Class CommonLcdScreenFavoriteGroupInfo
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' Hidden from property browsers, but it still returns the base Name, which the
        ''' constructors fill with the group name.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <DisplayName("Read")>
        <ValueRepresentation(ValueRepresentation.IntegerValue)>
        <BindableProperty(False)>
        Public ReadOnly Property ReadOnlyAccess As GenericProperty(Of CommonLcdScreenUserInfo.LcdUserAccessRight)
            Get
                ' The key must match the name registered in InitializeProperties, or this lookup
                ' and cast cannot return the access property.
                Return CType(Properties("ReadOnlyAccess"), GenericProperty(Of CommonLcdScreenUserInfo.LcdUserAccessRight))
            End Get
        End Property

        <DisplayName("Read/Write")>
        <ValueRepresentation(ValueRepresentation.IntegerValue)>
        <BindableProperty(False)>
        Public ReadOnly Property ReadWriteAccess As GenericProperty(Of CommonLcdScreenUserInfo.LcdUserAccessRight)
            Get
                Return CType(Properties("ReadWriteAccess"), GenericProperty(Of CommonLcdScreenUserInfo.LcdUserAccessRight))
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(fav As FavoriteGroup)
            ' Only the name comes from the group; both access levels start at Guest until changed.
            Me.New(fav.Name.Value, CommonLcdScreenUserInfo.LcdUserAccessRight.Guest, CommonLcdScreenUserInfo.LcdUserAccessRight.Guest)
        End Sub

        Public Sub New(groupName As String, readOnlyAccess As CommonLcdScreenUserInfo.LcdUserAccessRight, readWiteAccess As CommonLcdScreenUserInfo.LcdUserAccessRight)
            ' Writing through these accessors needs the properties from InitializeProperties to
            ' exist already when this body runs.
            Me.Name.Value = groupName
            Me.ReadOnlyAccess.Value = readOnlyAccess
            Me.ReadWriteAccess.Value = readWiteAccess
        End Sub

        Protected Overrides Sub InitializeProperties()
            ' The base registrations run first, so Name exists alongside the two access properties
            ' added here.
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of CommonLcdScreenUserInfo.LcdUserAccessRight)(Me, "ReadOnlyAccess"))
            AddProperty(New GenericProperty(Of CommonLcdScreenUserInfo.LcdUserAccessRight)(Me, "ReadWriteAccess"))
        End Sub
    End Class

End Namespace
