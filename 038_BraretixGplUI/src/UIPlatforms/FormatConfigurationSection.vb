' Defines a writable configuration section, registered as "UIPlatforms/Format", that holds two
' lists of format elements: recent formats and favorite formats. Each list is read from the base
' section's item store, using a shared property descriptor as the key. If the list is missing, the
' getter creates an empty one and stores it back, so callers always get a collection they can add
' to.
Imports System.Configuration
Imports Braretix.Shared.Configuration

Namespace UIPlatforms
    <ConfigurationSectionName("UIPlatforms/Format")> Public Class FormatConfigurationSection
        Inherits WritableSection

        ''' <summary>
        ''' These shared descriptors are the lookup keys into the base item store. Their names must
        ''' match the attribute names on the two properties below.
        ''' </summary>
        Private Shared _RecentFormats As New ConfigurationProperty("recentFormats", GetType(GenericElementCollection(Of FormatConfigurationElement)))
        Private Shared _FavoriteFormats As New ConfigurationProperty("favoriteFormats", GetType(GenericElementCollection(Of FormatConfigurationElement)))

        <ConfigurationProperty("recentFormats")> _
        Public ReadOnly Property RecentFormats() As GenericElementCollection(Of FormatConfigurationElement)
            Get
                Dim col As GenericElementCollection(Of FormatConfigurationElement) = DirectCast(MyBase.Item(_RecentFormats), GenericElementCollection(Of FormatConfigurationElement))
                ' Storing the new collection back makes later reads return this same instance, so
                ' items added through it stay in the section.
                If col Is Nothing Then
                    col = New GenericElementCollection(Of FormatConfigurationElement)()
                    MyBase.Item(_RecentFormats) = col
                End If
                Return col
            End Get
        End Property

        <ConfigurationProperty("favoriteFormats")> _
        Public ReadOnly Property FavoriteFormats() As GenericElementCollection(Of FormatConfigurationElement)
            Get
                Dim col As GenericElementCollection(Of FormatConfigurationElement) = DirectCast(MyBase.Item(_FavoriteFormats), GenericElementCollection(Of FormatConfigurationElement))
                If col Is Nothing Then
                    col = New GenericElementCollection(Of FormatConfigurationElement)()
                    MyBase.Item(_FavoriteFormats) = col
                End If
                Return col
            End Get
        End Property

    End Class

End Namespace
