' Supplies JSON attributes for IP2 LCD screen resources in two layers. GetPropertiesAttributes
' first adds the IP resource attributes from the base provider, then the names, paths and array
' form that hold in every context. It then passes the same dictionary to one of two private
' helpers, chosen by the context string fixed at construction. The writer for these screens names
' this provider and its Default context in a class attribute, which ties the pair together.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Supplies the JSON names, paths and visibility for LCD screens. ProviderContext decides
    ''' whether the screen content (lines, users, favorites, languages) is shown or hidden.
    ''' </summary>
    Public Class IP2LcdScreenResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

#Region "Fields - Constants"
        ''' <summary>
        ''' These two names are matched by the Select Case in GetPropertiesAttributes. Passing
        ''' either one to the constructor selects the hiding or the showing helper.
        ''' </summary>
        Public Const DefaultContext As String = "Default"
        Public Const StoreContext As String = "Store"
#End Region

#Region "Properties"
        ''' <summary>
        ''' Only the constructor sets this, so an instance keeps one context for its whole lifetime.
        ''' </summary>
        Private _ProviderContext As String
        Public ReadOnly Property ProviderContext As String
            Get
                Return _ProviderContext
            End Get
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' The empty context matches neither Default nor Store, so only the common attributes are
        ''' added.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        ''' <summary>
        ''' The string is stored unchanged. A Nothing context behaves like the empty one, because VB
        ''' compares Nothing as an empty string in Select Case, so it also matches neither constant.
        ''' </summary>
        Public Sub New(providerContext As String)
            MyBase.New()
            _ProviderContext = providerContext
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Matches IP2LcdScreenResource and any type derived from it.
        ''' </summary>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2LcdScreenResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Base attributes go in first. A container that is not an IP2LcdScreenResource leaves
            ' the dictionary holding only those.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)
            Dim ip2lcd = TryCast(container, IP2LcdScreenResource)
            If ip2lcd IsNot Nothing Then
                ' These four stay hidden in every context. The file writer emits the about image
                ' itself under "about\image-filename".
                propertyAttributes.AddAttribute(ip2lcd.ObjectDescription, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(ip2lcd.AboutScreenStyle, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(ip2lcd.AboutImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(ip2lcd.AboutImagePadding, New JsonVisibleAttribute(False))

                ' Both line lists share the name "lines". They do not collide because their paths
                ' differ: "header" and "about".
                propertyAttributes.AddAttribute(ip2lcd.MainScreenLines, New JsonPropertyNameAttribute("lines"))
                propertyAttributes.AddAttribute(ip2lcd.AboutScreenLines, New JsonPropertyNameAttribute("lines"))
                propertyAttributes.AddAttribute(ip2lcd.AboutImage, New JsonPropertyNameAttribute("image-filename"))
                propertyAttributes.AddAttribute(ip2lcd.Users, New JsonPropertyNameAttribute("users"))
                propertyAttributes.AddAttribute(ip2lcd.FavoritesGroups, New JsonPropertyNameAttribute("favorites"))
                propertyAttributes.AddAttribute(ip2lcd.DefaultLanguage, New JsonPropertyNameAttribute("default-language"))
                propertyAttributes.AddAttribute(ip2lcd.Languages, New JsonPropertyNameAttribute("languages"))

                ' Each path nests the named property under a parent node. The main lines therefore
                ' land at header/lines and the about lines at about/lines.
                propertyAttributes.AddAttribute(ip2lcd.MainScreenLines, New JsonPropertyPathAttribute("header"))
                propertyAttributes.AddAttribute(ip2lcd.AboutScreenLines, New JsonPropertyPathAttribute("about"))
                propertyAttributes.AddAttribute(ip2lcd.AboutImage, New JsonPropertyPathAttribute("about"))
                ' Favorites are written as a JSON array.
                propertyAttributes.AddAttribute(ip2lcd.FavoritesGroups, New JsonCollectionRepresentationAttribute(JsonCollectionRepresentation.AsArray))

                ' Default hides the screen content and Store shows it. Any other context adds
                ' neither.
                Select Case ProviderContext
                    ' Only the six content properties get a context-dependent visibility entry.
                    ' Everything added above is the same whichever context is used.
                    Case DefaultContext
                        GetDefaultPropertiesAttributes(ip2lcd, propertyAttributes)

                    Case StoreContext
                        GetStorePropertiesAttributes(ip2lcd, propertyAttributes)
                    ' This branch is reached by the parameterless constructor and by any
                    ' unrecognized string. The content properties then carry only the attributes
                    ' added above.
                    Case Else
                        'do nothing
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Marks all six content properties hidden: both line lists, users, favorites, the default
        ''' language and the languages. These six match, one for one, the ones the Store helper
        ''' marks visible.
        ''' </summary>
        Private Sub GetDefaultPropertiesAttributes(resource As IP2LcdScreenResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.MainScreenLines, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AboutScreenLines, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Users, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.FavoritesGroups, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.DefaultLanguage, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Languages, New JsonVisibleAttribute(False))
        End Sub

        ''' <summary>
        ''' Covers the same six properties as the Default helper but with visibility True. Because
        ''' both helpers cover the same set, each context decides visibility for exactly those
        ''' properties and no others.
        ''' </summary>
        Private Sub GetStorePropertiesAttributes(resource As IP2LcdScreenResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.MainScreenLines, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.AboutScreenLines, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Users, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.FavoritesGroups, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.DefaultLanguage, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Languages, New JsonVisibleAttribute(True))
        End Sub
#End Region

   End Class

End Namespace
