' Presents an LCD screen block's settings as grouped, editable properties and writes edits back
' into the configuration holder of a separate inactive customizable resource.
' InitializeViewProperties copies that holder's main and about screen lines, password users,
' favorite groups and language choices into view-side collections. For lines and favorite groups,
' it records in dictionaries which view item stands for which model item. Handlers registered
' afterwards use those dictionaries to add, remove or update the matching model entries. A change
' to the owner's configuration data, or a favorite-group change on the customizable resource,
' rebuilds the whole view; RemoveHandlers detaches everything first, both on rebuild and on
' dispose.
Imports System.Drawing
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Shapes
Imports System.Runtime.InteropServices
Imports Braretix.Shared
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Setup
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel

Namespace Configuration.ShortStack.ViewModel
    ''' <summary>
    ''' Links this view model to the LCD screen block type through the resource block attribute.
    ''' Edits do not go to the owner resource directly; they land in LcdScreenCustomResource's
    ''' configuration holder.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackLcdScreen))>
    Public Class ShortStackLcdScreenResourceViewModel
        Inherits ShortStackResourceViewModel

        ''' <summary>
        ''' Maximum counts passed to ManageableCollection: two main screen lines, eight about screen
        ''' lines and four users, the last matching the four access rights that
        ''' RefreshAccessRightFromModelResource recognizes.
        ''' </summary>
        Private Const MaxMainScreenLines As Integer = 2
        Private Const MaxAboutScreenLines As Integer = 8
        Private Const MaxUsers As Integer = 4
        ''' <summary>
        ''' Category names shared by the property attributes, so related settings are grouped
        ''' together in the grid.
        ''' </summary>
        Private Const MainScreenCategory As String = "Main Screen"
        Private Const AboutScreenCategory As String = "About Screen"
        Private Const SecurityCategory As String = "Security"
        Private Const LanguagesCategory As String = "Display Languages"
        Private Const AboutImageName As String = "LcdAboutImage.png"

        ''' <summary>
        ''' Working copy created in InitializeViewProperties, and the target of the write-back
        ''' handlers below; it is Nothing until initialization has run.
        ''' </summary>
        Public ReadOnly Property LcdScreenCustomResource As ShortStackLcdScreenCustomizableResource
            Get
                Return Me.m_LcdScreenCustomResource
            End Get
        End Property
        Private m_LcdScreenCustomResource As ShortStackLcdScreenCustomizableResource

        ''' <summary>
        ''' Set to True only while OnUserAdded or OnUserRemoved runs; their Finally blocks reset it
        ''' even when the handler throws.
        ''' </summary>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Maps each view-side favorite group to the model group it was built from or created for.
        ''' The removal and property-change handlers find the model object here, so a view group
        ''' missing from the map makes the dictionary indexer throw KeyNotFoundException.
        ''' </summary>
        Private m_FavoritesGroupLinks As Dictionary(Of CommonLcdScreenFavoriteGroupInfo, LcdScreenFavoriteGroupInfo)
        ''' <summary>
        ''' Created on first access, so callers get an empty dictionary rather than Nothing.
        ''' </summary>
        Private ReadOnly Property FavoritesGroupLinks As Dictionary(Of CommonLcdScreenFavoriteGroupInfo, LcdScreenFavoriteGroupInfo)
            Get
                If Me.m_FavoritesGroupLinks Is Nothing Then
                    Me.m_FavoritesGroupLinks = New Dictionary(Of CommonLcdScreenFavoriteGroupInfo, LcdScreenFavoriteGroupInfo)
                End If
                Return Me.m_FavoritesGroupLinks
            End Get
        End Property

        ''' <summary>
        ''' Same linkage for main screen lines, keyed by the view line object;
        ''' OnMainLineValueChanged and OnScreenLinesCollectionRemoved depend on every line in
        ''' MainScreenLines having an entry.
        ''' </summary>
        Private m_MainScreenLineLinks As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
        Private ReadOnly Property MainScreenLineLinks As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
            Get
                If Me.m_MainScreenLineLinks Is Nothing Then
                    Me.m_MainScreenLineLinks = New Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
                End If
                Return Me.m_MainScreenLineLinks
            End Get
        End Property

        ''' <summary>
        ''' About screen counterpart of MainScreenLineLinks, filled both during initialization and
        ''' by OnScreenLinesCollectionAdded.
        ''' </summary>
        Private m_AboutScreenLineLinks As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
        Private ReadOnly Property AboutScreenLineLinks As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
            Get
                If Me.m_AboutScreenLineLinks Is Nothing Then
                    Me.m_AboutScreenLineLinks = New Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
                End If
                Return Me.m_AboutScreenLineLinks
            End Get
        End Property

#Region "View Properties"

#Region "General"

        <Category("General")>
        <DisplayName("Description")>
        Public ReadOnly Property Description As GenericProperty(Of String)
            Get
                Return CType(Me.Properties(NameOf(Me.Description)), GenericProperty(Of String))
            End Get
        End Property

#End Region 'General


#Region "Main Screen"

        <Category(ShortStackLcdScreenResourceViewModel.MainScreenCategory)>
        <DisplayName("Lines")>
        <ManageableCollection(True, MaxCount:=ShortStackLcdScreenResourceViewModel.MaxMainScreenLines)>
        Public ReadOnly Property MainScreenLines As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))
            Get
                ' Each getter casts the entry stored in Properties under its own name, so the
                ' GenericProperty type here must match the one registered in
                ' InitializeViewProperties, or the cast fails at run time.
                Return CType(Me.Properties(NameOf(Me.MainScreenLines)), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))
            End Get
        End Property

#End Region 'Main Screen


#Region "About Screen"

        <Category(ShortStackLcdScreenResourceViewModel.AboutScreenCategory)>
        <DefaultValue(LcdScreenAboutPageDisplayStyle.ImageAndText)>
        <DisplayName("Screen style")>
        Public ReadOnly Property AboutScreenStyle As GenericProperty(Of LcdScreenAboutPageDisplayStyle)
            Get
                Return CType(Me.Properties(NameOf(Me.AboutScreenStyle)), GenericProperty(Of LcdScreenAboutPageDisplayStyle))
            End Get
        End Property

        ''' <summary>
        ''' Starts non-operational; InitializeViewProperties and OnAboutScreenStyleChanged replace
        ''' this with an attribute that is operational unless the style is ImageOnly.
        ''' </summary>
        <Category(ShortStackLcdScreenResourceViewModel.AboutScreenCategory)>
        <DisplayName("Lines")>
        <ManageableCollection(True, MaxCount:=ShortStackLcdScreenResourceViewModel.MaxAboutScreenLines)>
        <Operational(False)>
        Public ReadOnly Property AboutScreenLines As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))
            Get
                Return CType(Me.Properties(NameOf(Me.AboutScreenLines)), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the grid; together with AboutImagePadding and AboutScreenStyle it feeds
        ''' GetAboutImagePreview, and its changes are mirrored into the holder's AboutPageImage.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property AboutImage As GenericProperty(Of Bitmap)
            Get
                Return CType(Me.Properties(NameOf(Me.AboutImage)), GenericProperty(Of Bitmap))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AboutImagePadding As GenericProperty(Of Integer)
            Get
                Return CType(Me.Properties(NameOf(Me.AboutImagePadding)), GenericProperty(Of Integer))
            End Get
        End Property

#End Region 'About Screen


#Region "Security"

        ''' <summary>
        ''' Password edits on these users go through OnValidatePassword and username choices through
        ''' OnFilterUsername, delegates attached in RegisterUsersCollection and OnUserAdded.
        ''' </summary>
        <Category(ShortStackLcdScreenResourceViewModel.SecurityCategory)>
        <DisplayName("Users")>
        <ManageableCollection(True, MaxCount:=ShortStackLcdScreenResourceViewModel.MaxUsers)>
        Public ReadOnly Property Users As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            Get
                Return CType(Me.Properties(NameOf(Me.Users)), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo)))
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the grid; its items are built from the holder's FavoriteGroups and converted
        ''' back by the favorite group handlers.
        ''' </summary>
        <Browsable(False)>
        <Category(ShortStackLcdScreenResourceViewModel.SecurityCategory)>
        Public ReadOnly Property FavoritesGroups As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))
            Get
                Return CType(Me.Properties(NameOf(Me.FavoritesGroups)), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo)))
            End Get
        End Property

#End Region 'Security


#Region "Display Languages"

        ''' <summary>
        ''' Choices come from GetDefaultLanguages, which lists only the languages currently enabled
        ''' in the holder; OnLanguageChanged re-adds this provider after each language flag change.
        ''' </summary>
        <Category(ShortStackLcdScreenResourceViewModel.LanguagesCategory)>
        <DisplayName("Default Language")>
        <CustomEnumProvider("GetDefaultLanguages", False, True)>
        Public ReadOnly Property DefaultLanguage As GenericProperty(Of String)
            Get
                Return CType(Me.Properties(NameOf(Me.DefaultLanguage)), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Choices come from GetOptionalLanguages, which leaves out the English and French files;
        ''' the value is a display name that GetLanguageKey turns back into a file key.
        ''' </summary>
        <Category(ShortStackLcdScreenResourceViewModel.LanguagesCategory)>
        <DisplayName("Optional")>
        <CustomEnumProvider("GetOptionalLanguages", False, True)>
        Public ReadOnly Property Languages As GenericProperty(Of String)
            Get
                Return CType(Me.Properties(NameOf(Me.Languages)), GenericProperty(Of String))
            End Get
        End Property

        <Category(ShortStackLcdScreenResourceViewModel.LanguagesCategory)>
        <DisplayName("Use built-in English")>
        Public ReadOnly Property English As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties(NameOf(Me.English)), GenericProperty(Of Boolean))
            End Get
        End Property

        <Category(ShortStackLcdScreenResourceViewModel.LanguagesCategory)>
        <DisplayName("Use built-in French")>
        Public ReadOnly Property French As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties(NameOf(Me.French)), GenericProperty(Of Boolean))
            End Get
        End Property

        <Category(ShortStackLcdScreenResourceViewModel.LanguagesCategory)>
        <DisplayName("Use custom language")>
        Public ReadOnly Property CustomLanguage As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties(NameOf(Me.CustomLanguage)), GenericProperty(Of Boolean))
            End Get
        End Property

#End Region 'Display Languages

#End Region 'View Properties


        ''' <summary>
        ''' Passes the owner resource to the base view model; the view properties themselves are
        ''' built in InitializeViewProperties.
        ''' </summary>
        Public Sub New(owner As ShortStackLcdScreenResource)
            MyBase.New(owner)

        End Sub

        ''' <summary>
        ''' Builds every view property from the customizable resource's holder, fills the
        ''' collections, then registers handlers. Collections are filled and initial values are set
        ''' before any Inserted or ValueChanged handler is attached, so the initial load does not
        ''' echo back into the holder.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim mdl As ShortStackLcdScreenResource = CType(Me.ModelResource, ShortStackLcdScreenResource)
            ' The customizable resource comes from the owner's resource manager as an inactive
            ' resource; it, not the owner, holds the configuration that the grid edits.
            Me.m_LcdScreenCustomResource = CType(Me.ModelResource.ResourceManager.CreateInactiveResource(GetType(ShortStackLcdScreenCustomizableResource), 0), ShortStackLcdScreenCustomizableResource)

            Dim modelConfig As LcdScreenCustomizableConfigHolder = Me.m_LcdScreenCustomResource.ConfigHolder

            'Main Screen
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))(Me, NameOf(Me.MainScreenLines), New ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))

            'About Screen
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of LcdScreenAboutPageDisplayStyle)(Me, NameOf(Me.AboutScreenStyle), modelConfig.AboutPageDisplayStyle))
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))(Me, NameOf(Me.AboutScreenLines), New ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of Bitmap)(Me, NameOf(Me.AboutImage), modelConfig.AboutPageImage))
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of Integer)(Me, NameOf(Me.AboutImagePadding), modelConfig.AboutPageImagePadding))

            'Security
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))(Me, NameOf(Me.Users), New ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo)))

            'Display Language
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of Boolean)(Me, NameOf(Me.English), modelConfig.UseBuiltInEnglish))
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of Boolean)(Me, NameOf(Me.French), modelConfig.UseBuiltInFrench))
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of Boolean)(Me, NameOf(Me.CustomLanguage), modelConfig.UseOptionalLanguage))
            ' The optional language is stored as a file key but shown as its display name; an
            ' unknown key yields an empty string.
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of String)(Me, NameOf(Me.Languages), Me.GetLanguageDisplayName(modelConfig.OptionalLanguageFileKey)))
            ' English is the starting default; the Select Case on DefaultLanguageId below
            ' overwrites it for ids 0, 1 and 2 and leaves it for any other id.
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of String)(Me, NameOf(Me.DefaultLanguage), "English"))
            Me.AddViewModelPropertyWithReference(Nothing,
                                                 New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))(Me, NameOf(Me.FavoritesGroups), New ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo)))


            'MAIN SCREEN strings
            For Each info As LcdScreenTextLineInfo In modelConfig.MainPageStrings
                ' Model lines store a color name, view lines a color code; a name with no color
                ' definition becomes code 0.
                Dim definition As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorName(info.ColorName)
                Dim line As CommonLcdScreenTextLineInfo = New CommonLcdScreenTextLineInfo(info.Text, info.IsBold, If(definition IsNot Nothing, definition.ColorCodeValue, 0))
                Me.MainScreenLines.Value.Add(line)
                ' Linking the new view line to its source model line lets later edits and removals
                ' reach that same LcdScreenTextLineInfo held in MainPageStrings.
                Me.MainScreenLineLinks(line) = info
            Next

            'ABOUT SCREEN strings
            Me.AboutScreenLines.Value.Clear()
            For Each info As LcdScreenTextLineInfo In modelConfig.AboutPageStrings
                Dim definition As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorName(info.ColorName)
                ' Same name-to-code conversion as the main screen loop, linked through
                ' AboutScreenLineLinks instead.
                Dim line As New CommonLcdScreenTextLineInfo(info.Text, info.IsBold, If(definition IsNot Nothing, definition.ColorCodeValue, 0))
                Me.AboutScreenLines.Value.Add(line)
                Me.AboutScreenLineLinks(line) = info
            Next

            'USERS
            Me.Users.Value.Clear()
            ' Users are listed only when the holder has passwords switched on; otherwise the
            ' collection stays empty, whatever the individual role flags say.
            If (modelConfig.UsePasswords) Then
                ' An administrator entry appears only for a non-empty password other than "*", the
                ' marker that ResetAccessRightFromModelResource and RemoveUserFromModelResource
                ' write to switch that access off. Manager, operator and guest entries depend on
                ' their own Use flags instead.
                If Not String.IsNullOrEmpty(modelConfig.AdministratorPassword) AndAlso modelConfig.AdministratorPassword.Equals("*") = False Then
                    Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator, modelConfig.AdministratorPassword))
                End If
                If modelConfig.UseManagerPassword Then
                    Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Manager), CommonLcdScreenUserInfo.LcdUserAccessRight.Manager, modelConfig.ManagerPassword))
                End If
                If modelConfig.UseOperatorPassword Then
                    Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator), CommonLcdScreenUserInfo.LcdUserAccessRight.Operator, modelConfig.OperatorPassword))
                End If
                If modelConfig.UseGuestPassword Then
                    Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest), CommonLcdScreenUserInfo.LcdUserAccessRight.Guest, modelConfig.GuestPassword))
                End If
            End If

            'FAVORITES GROUPS
            For Each groupInfo As LcdScreenFavoriteGroupInfo In modelConfig.FavoriteGroups
                ' Each group's read and write levels are counts of the roles that lack that
                ' access, cast to the access right enum. An operator with read and a guest without
                ' it gives 0 + 1 = 1; both without gives 2; both with gives 0.
                ' OnFavoritesGroupsCollectionAdded reverses this by comparing the level against
                ' the numeric values of Guest and Operator.
                Dim oSecurityGroup As New CommonLcdScreenFavoriteGroupInfo(groupInfo.GroupName, CType(If(groupInfo.OperatorReadAccess = False, 1, 0) + If(groupInfo.GuestReadAccess = False, 1, 0), CommonLcdScreenUserInfo.LcdUserAccessRight), CType(If(groupInfo.OperatorWriteAccess = False, 1, 0) + If(groupInfo.GuestWriteAccess = False, 1, 0), CommonLcdScreenUserInfo.LcdUserAccessRight))
                Me.FavoritesGroups.Value.Add(oSecurityGroup)
                Me.FavoritesGroupLinks(oSecurityGroup) = groupInfo
            Next

            'LANGUAGES
            Select Case modelConfig.DefaultLanguageId
                ' Ids 0 and 1 map to the two built-in names. Id 2 looks up the optional file by
                ' its display name; if no file info is found, it falls back to the optional
                ' language currently shown in Languages, and it keeps English when that is empty
                ' too.
                Case 0
                    Me.DefaultLanguage.Value = "English"
                Case 1
                    Me.DefaultLanguage.Value = "Français"
                Case 2
                    Dim info As LcdScreenLanguageFileInfo = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(modelConfig.GetOptionalLanguageFileDisplayName())
                    If info IsNot Nothing Then
                        Me.DefaultLanguage.Value = info.DisplayName
                    ElseIf String.IsNullOrEmpty(Me.Languages.Value) = False Then
                        Me.DefaultLanguage.Value = Me.Languages.Value
                    End If
            End Select

            ' About lines are editable only when the style shows text, that is, anything but
            ' ImageOnly.
            Me.AboutScreenLines.AddAttribute(New OperationalAttribute(Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageDisplayStyle <> LcdScreenAboutPageDisplayStyle.ImageOnly))
            ' Without a custom language, the optional choice is non-operational yet still accepts
            ' a value, through the Enabled_SetValueAllowed state.
            Me.Languages.AddAttribute(If(Me.LcdScreenCustomResource.ConfigHolder.UseOptionalLanguage, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Enabled_SetValueAllowed)))

            ' Registration comes after the collections are filled. Registered earlier, the
            ' Inserted handlers would append each loaded line and group to the holder's lists
            ' again and rewrite each user's password settings.
            Me.RegisterUsersCollection(Me.Users.Value)
            Me.RegisterFavoritesGroupsCollection(Me.FavoritesGroups.Value)
            Me.RegisterScreenLinesCollection(Me.MainScreenLines.Value)
            Me.RegisterScreenLinesCollection(Me.AboutScreenLines.Value)
            Me.AddLonWorksProperties()

            ' Value handlers are attached last, so the DefaultLanguage assignments above do not
            ' run OnDefaultLanguageChanged and rewrite the holder's language id.
            AddHandler Me.AboutScreenStyle.ValueChanged, AddressOf OnAboutScreenStyleChanged
            AddHandler Me.AboutImage.ValueChanged, AddressOf OnAboutImageChanged
            AddHandler Me.AboutImagePadding.ValueChanged, AddressOf OnAboutImagePaddingChanged
            AddHandler Me.DefaultLanguage.ValueChanged, AddressOf OnDefaultLanguageChanged
            AddHandler Me.Languages.ValueChanged, AddressOf OnLanguageChanged
            AddHandler Me.English.ValueChanged, AddressOf OnLanguageChanged
            AddHandler Me.French.ValueChanged, AddressOf OnLanguageChanged
            AddHandler Me.CustomLanguage.ValueChanged, AddressOf OnLanguageChanged
            ' A favorite group change on the customizable resource triggers a full rebuild through
            ' ReinitializeViewProperties.
            AddHandler Me.m_LcdScreenCustomResource.FavoriteGroupChanged, AddressOf Me.OnFavoritesGroupChanged
        End Sub

        ''' <summary>
        ''' Detaches handlers before the base reinitialization, so property objects and collections
        ''' from the previous build stop forwarding edits to the holder.
        ''' </summary>
        Protected Overrides Sub OnReinitializeViewProperties()
            Me.RemoveHandlers()
            MyBase.OnReinitializeViewProperties()
        End Sub

        ''' <summary>
        ''' Undoes what the end of InitializeViewProperties registered; it runs both before a
        ''' rebuild and from Dispose.
        ''' </summary>
        Private Sub RemoveHandlers()
            If Me.AboutScreenStyle Is Nothing = False Then 'Testing with any unique object to know if hanlders have been added
                If Me.FavoritesGroups Is Nothing = False Then
                    Me.UnregisterFavoritesGroupsCollection(Me.FavoritesGroups.Value)
                    Me.UnregisterScreenLinesCollection(Me.MainScreenLines.Value)
                    Me.UnregisterScreenLinesCollection(Me.AboutScreenLines.Value)
                    Me.UnregisterUsersCollection(Users.Value)
                End If

                RemoveHandler Me.AboutScreenStyle.ValueChanged, AddressOf OnAboutScreenStyleChanged
                RemoveHandler Me.AboutImage.ValueChanged, AddressOf OnAboutImageChanged
                RemoveHandler Me.AboutImagePadding.ValueChanged, AddressOf OnAboutImagePaddingChanged
                RemoveHandler Me.DefaultLanguage.ValueChanged, AddressOf OnDefaultLanguageChanged
                RemoveHandler Me.Languages.ValueChanged, AddressOf OnLanguageChanged
                RemoveHandler Me.English.ValueChanged, AddressOf OnLanguageChanged
                RemoveHandler Me.French.ValueChanged, AddressOf OnLanguageChanged
                RemoveHandler Me.CustomLanguage.ValueChanged, AddressOf OnLanguageChanged
                RemoveHandler Me.m_LcdScreenCustomResource.FavoriteGroupChanged, AddressOf Me.OnFavoritesGroupChanged
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the whole view when the customizable resource reports a favorite group change,
        ''' rather than patching FavoritesGroups item by item.
        ''' </summary>
        Private Sub OnFavoritesGroupChanged(sender As Object, e As EventArgs)
            Me.ReinitializeViewProperties()
        End Sub

        ''' <summary>
        ''' Only a change of the owner's ConfigurationData property rebuilds the view; other
        ''' property names just pass through the base handler.
        ''' </summary>
        Protected Overrides Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            MyBase.OnModelResourceResourcePropertyChanged(sender, e)

            'Handle property changes
            Select Case True
                Case e.Property.Name.Equals(NameOf(ShortStackLcdScreenResource.ConfigurationData))
                    Me.UpdateViewModel()
            End Select
        End Sub
        ''' <summary>
        ''' Public entry point for the same full rebuild.
        ''' </summary>
        Public Sub UpdateViewModel()
            Me.ReinitializeViewProperties()
        End Sub


#Region "About Screen"

        ''' <summary>
        ''' Writes the new style into the holder, then replaces AboutScreenLines' operational
        ''' attribute using the same ImageOnly test as at initialization.
        ''' </summary>
        Private Sub OnAboutScreenStyleChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageDisplayStyle = CType(e.RootEvent.NewValue, LcdScreenAboutPageDisplayStyle)
            Me.AboutScreenLines.AddAttribute(New OperationalAttribute(Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageDisplayStyle <> LcdScreenAboutPageDisplayStyle.ImageOnly))
        End Sub

        Private Sub OnAboutImageChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageImage = CType(e.RootEvent.NewValue, Bitmap)
        End Sub

        Private Sub OnAboutImagePaddingChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageImagePadding = CInt(e.RootEvent.NewValue)
        End Sub

#End Region 'About Screen

#Region "Display Language"

        ''' <summary>
        ''' Maps the chosen display name back to a language id. English, matched on the file's Name,
        ''' gives 0, and so does an unknown language, which is also logged as a warning. The file
        ''' whose display name is Français gives 1. Anything else gives 2 and also stores the key
        ''' derived from the display name in Languages.
        ''' </summary>
        Private Sub OnDefaultLanguageChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Dim info As LcdScreenLanguageFileInfo = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(Me.DefaultLanguage.Value)
            If info Is Nothing Then
                Dim logger As NLog.Logger = NLog.LogManager.GetLogger("PlatformTraceSource")
                logger.Warn($"Default language information can't be found for language '{Me.DefaultLanguage.Value}'.")
                Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 0
            ElseIf String.Equals(info.Name, "English", StringComparison.InvariantCultureIgnoreCase) Then
                Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 0
            ElseIf String.Equals(info.DisplayName, "Français", StringComparison.InvariantCultureIgnoreCase) Then
                Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 1
            Else
                Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 2
                Me.LcdScreenCustomResource.ConfigHolder.OptionalLanguageFileKey = Me.GetLanguageKey(Me.Languages.Value)
            End If
        End Sub

        ''' <summary>
        ''' Dispatches on which of the four properties raised the event and writes the matching
        ''' holder field. It then re-adds the GetDefaultLanguages provider to DefaultLanguage, so
        ''' its choices are rebuilt from the flags just written.
        ''' </summary>
        Private Sub OnLanguageChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Select Case True
                Case e.Property Is Me.English
                    Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInEnglish = CBool(e.NewValue)
                Case e.Property Is Me.French
                    Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInFrench = CBool(e.NewValue)
                Case e.Property Is Me.Languages
                    ' The display name chosen in the grid is stored as the file key; an unmatched
                    ' name stores an empty key.
                    Me.LcdScreenCustomResource.ConfigHolder.OptionalLanguageFileKey = Me.GetLanguageKey(CStr(e.NewValue))
                Case e.Property Is Me.CustomLanguage
                    Me.LcdScreenCustomResource.ConfigHolder.UseOptionalLanguage = CBool(e.NewValue)
                    ' Toggling the custom language switches Languages between operational and the
                    ' disabled-but-settable state, as at initialization.
                    Me.Languages.AddAttribute(If(CBool(e.NewValue), New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Enabled_SetValueAllowed)))
            End Select

            Me.DefaultLanguage.AddAttribute(New CustomEnumProviderAttribute("GetDefaultLanguages", False, True))
        End Sub

        ''' <summary>
        ''' Renders a preview of the about image through LcdImageEncoder with the current padding;
        ''' the target is 200 by 180 pixels when the style is ImageOnly and 400 by 180 otherwise.
        ''' </summary>
        Public Function GetAboutImagePreview() As Bitmap
            Using encoder As New LcdImageEncoder(Me.AboutImage.Value)
                encoder.ImagePadding = Me.AboutImagePadding.Value
                If Me.AboutScreenStyle.Value = LcdScreenAboutPageDisplayStyle.ImageOnly Then
                    encoder.TargetImageSize = New Size(200, 180)
                Else
                    encoder.TargetImageSize = New Size(400, 180)
                End If

                Return encoder.GetPreferredImage(True)
            End Using
        End Function

#End Region 'Display Language


#Region "Security"

#Region "Users"

        ''' <summary>
        ''' Hooks collection insert and remove, and gives each existing user the username filter,
        ''' password validator and change handler; OnUserAdded does the same for users added later.
        ''' </summary>
        Private Sub RegisterUsersCollection(usersCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            'Register changes to collection and items
            AddHandler usersCollection.Inserted, AddressOf Me.OnUserAdded
            AddHandler usersCollection.Removed, AddressOf Me.OnUserRemoved

            For Each user As CommonLcdScreenUserInfo In usersCollection
                user.UsernameFilterDelegate = AddressOf Me.OnFilterUsername
                user.PasswordValidatorDelegate = AddressOf Me.OnValidatePassword
                AddHandler user.PropertyChanged, AddressOf Me.OnUserPropertyChanged
            Next
        End Sub

        ''' <summary>
        ''' Mirror of RegisterUsersCollection: delegates are set to Nothing and handlers are removed
        ''' for every current user.
        ''' </summary>
        Private Sub UnregisterUsersCollection(usersCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            RemoveHandler usersCollection.Inserted, AddressOf Me.OnUserAdded
            RemoveHandler usersCollection.Removed, AddressOf Me.OnUserRemoved

            For Each user As CommonLcdScreenUserInfo In usersCollection
                user.UsernameFilterDelegate = Nothing
                user.PasswordValidatorDelegate = Nothing
                RemoveHandler user.PropertyChanged, AddressOf Me.OnUserPropertyChanged
            Next
        End Sub

        ''' <summary>
        ''' A new user turns password use on and writes its access right and password into the
        ''' holder through RefreshAccessRightFromModelResource.
        ''' </summary>
        Private Sub OnUserAdded(sender As Object, e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
            'Add handlers to user properties
            Me.m_ManualChange = True

            Try
                e.Element.UsernameFilterDelegate = AddressOf Me.OnFilterUsername
                e.Element.PasswordValidatorDelegate = AddressOf Me.OnValidatePassword
                AddHandler e.Element.PropertyChanged, AddressOf Me.OnUserPropertyChanged
                Me.LcdScreenCustomResource.ConfigHolder.UsePasswords = True
                Me.RefreshAccessRightFromModelResource(e.Element.AccessRight.Value, e.Element.Password.Value)
            Finally
                Me.m_ManualChange = False
            End Try
        End Sub

        ''' <summary>
        ''' Detaches the removed user, re-notifies the remaining users' access rights, then clears
        ''' the removed right in the holder.
        ''' </summary>
        Private Sub OnUserRemoved(sender As Object, e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
            Me.m_ManualChange = True

            Try
                e.Element.UsernameFilterDelegate = Nothing
                e.Element.PasswordValidatorDelegate = Nothing
                RemoveHandler e.Element.PropertyChanged, AddressOf Me.OnUserPropertyChanged
                Me.RefreshAvailableUsers()
                Me.RemoveUserFromModelResource(e.Element)
            Finally
                Me.m_ManualChange = False
            End Try
        End Sub

        ''' <summary>
        ''' Removes from the offered names every access right already held by another user, so each
        ''' right can be picked by at most one user. The edited user is recognized by its
        ''' AccessRight property object, so its own current right stays in the list. With a manager
        ''' and a guest, editing the manager keeps the manager name and drops the guest's.
        ''' </summary>
        Private Sub OnFilterUsername(allUsernames As List(Of PropertyEnumMember), currentlySelectedUser As CommonLcdScreenUserInfo)
            Dim toRemove As New List(Of PropertyEnumMember)

            For Each definedUsername As PropertyEnumMember In allUsernames
                For Each user As CommonLcdScreenUserInfo In Me.Users.Value
                    If user.AccessRight.Equals(currentlySelectedUser.AccessRight) = False AndAlso definedUsername.Name.Equals(user.AccessRight.Value, StringComparison.InvariantCultureIgnoreCase) Then
                        toRemove.Add(definedUsername)
                    End If
                Next
            Next

            ' Matches are collected first and removed afterwards, because removing from
            ' allUsernames inside the For Each over it would throw InvalidOperationException.
            For Each filtered As PropertyEnumMember In toRemove
                allUsernames.Remove(filtered)
            Next
        End Sub

        ''' <summary>
        ''' Validates a new password and returns its uppercase form. An empty administrator password
        ''' is rejected, and so is any password equal, ignoring case, to another user's. When
        ''' uppercasing changed the input, the duplicate message gains a note that passwords ignore
        ''' case. Example: "abc" becomes "ABC", and if the guest already has "ABC" the call throws
        ''' with that note.
        ''' </summary>
        Private Function OnValidatePassword(newPassword As String, currentlySelectedUser As CommonLcdScreenUserInfo) As String
            Dim corrected As String = newPassword.ToUpperInvariant()
            Dim suffix As String = String.Empty
            If String.Equals(corrected, newPassword) = False Then
                suffix = vbCrLf & "Note that password is not case sensitive."
            End If

            'Check administrator validy
            If String.Equals(currentlySelectedUser.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator)) Then
                If String.IsNullOrEmpty(corrected) = True Then
                    Throw New ArgumentException($"{CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator)} password can't be empty.")
                End If
            End If

            'Check for duplicate passwords
            For Each user As CommonLcdScreenUserInfo In Me.Users.Value
                ' The edited user is skipped by reference, so re-entering its own current password
                ' is not reported as a duplicate.
                If user IsNot currentlySelectedUser AndAlso String.Equals(newPassword, user.Password.Value, StringComparison.InvariantCultureIgnoreCase) = True Then
                    Throw New ArgumentException($"Password is already in use by '{user.AccessRight.Value}'.{suffix}")
                End If
            Next
            Return corrected
        End Function

        ''' <summary>
        ''' Any user edit turns passwords on. When the access right itself changed, the holder entry
        ''' for the old right in e.OldValue is cleared first, and the new right then receives the
        ''' user's password. A manager moved to operator ends with the manager flag off and its
        ''' password empty, and the operator flag on.
        ''' </summary>
        Private Sub OnUserPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Dim senderUser As CommonLcdScreenUserInfo = CType(sender, CommonLcdScreenUserInfo)
            'Update model resource based on enabled access
            Me.LcdScreenCustomResource.ConfigHolder.UsePasswords = True
            If e.Property Is senderUser.AccessRight Then
                Me.ResetAccessRightFromModelResource(CStr(e.OldValue))
            End If
            Me.RefreshAccessRightFromModelResource(senderUser.AccessRight.Value, senderUser.Password.Value)
        End Sub

        ''' <summary>
        ''' Clears one role in the holder by access right name, ignoring case. Manager, operator and
        ''' guest lose their Use flag and password, while the administrator gets the "*" marker; an
        ''' unknown name changes nothing.
        ''' </summary>
        Private Sub ResetAccessRightFromModelResource(accessRightName As String)
            Select Case True
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.AdministratorPassword = "*"  'Since we want to disable the administrator access, we remove the password
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Manager), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseManagerPassword = False
                    Me.LcdScreenCustomResource.ConfigHolder.ManagerPassword = String.Empty
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseOperatorPassword = False
                    Me.LcdScreenCustomResource.ConfigHolder.OperatorPassword = String.Empty
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseGuestPassword = False
                    Me.LcdScreenCustomResource.ConfigHolder.GuestPassword = String.Empty
            End Select
        End Sub

        ''' <summary>
        ''' Counterpart of ResetAccessRightFromModelResource: it turns the role's Use flag on and
        ''' stores the password. The administrator has no flag, so its password alone decides
        ''' whether it is loaded as a user.
        ''' </summary>
        Private Sub RefreshAccessRightFromModelResource(accessRightName As String, password As String)
            Select Case True
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.AdministratorPassword = password
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Manager), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseManagerPassword = True
                    Me.LcdScreenCustomResource.ConfigHolder.ManagerPassword = password
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseOperatorPassword = True
                    Me.LcdScreenCustomResource.ConfigHolder.OperatorPassword = password
                Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseGuestPassword = True
                    Me.LcdScreenCustomResource.ConfigHolder.GuestPassword = password
            End Select
        End Sub

        ''' <summary>
        ''' Raises a value change notification on each remaining user's AccessRight without changing
        ''' the value, so listeners of those properties re-read them after a removal.
        ''' </summary>
        Private Sub RefreshAvailableUsers()
            For Each user As CommonLcdScreenUserInfo In Me.Users.Value
                user.AccessRight.NotifyValueChanged(user.AccessRight, Nothing)
            Next
        End Sub

        ''' <summary>
        ''' Unlike ResetAccessRightFromModelResource, this drops only the Use flag and leaves the
        ''' stored password in place; the administrator again gets "*". When Users holds no entries
        ''' at this point, password use is switched off entirely.
        ''' </summary>
        Private Sub RemoveUserFromModelResource(user As CommonLcdScreenUserInfo)
            Select Case True
                Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.AdministratorPassword = "*"  'Since we want to disable the administrator access, we remove the password
                Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Manager), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseManagerPassword = False
                Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseOperatorPassword = False
                Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest), StringComparison.InvariantCultureIgnoreCase)
                    Me.LcdScreenCustomResource.ConfigHolder.UseGuestPassword = False
            End Select
            'If last user, remove passwords usage
            If Me.Users.Value.Count = 0 Then Me.LcdScreenCustomResource.ConfigHolder.UsePasswords = False
        End Sub

#End Region 'Users

#Region "Favorites Groups"

        ''' <summary>
        ''' Hooks insert and remove on the group collection and property changes on each existing
        ''' group; OnFavoritesGroupsCollectionAdded hooks groups added later.
        ''' </summary>
        Private Sub RegisterFavoritesGroupsCollection(value As ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))
            AddHandler value.Inserted, AddressOf Me.OnFavoritesGroupsCollectionAdded
            AddHandler value.Removed, AddressOf Me.OnFavoritesGroupsCollectionRemoved

            For Each groupInfo As CommonLcdScreenFavoriteGroupInfo In value
                AddHandler groupInfo.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged
            Next
        End Sub

        Private Sub UnregisterFavoritesGroupsCollection(value As ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))
            For Each info As CommonLcdScreenFavoriteGroupInfo In value
                RemoveHandler info.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged
            Next
            RemoveHandler value.Inserted, AddressOf Me.OnFavoritesGroupsCollectionAdded
            RemoveHandler value.Removed, AddressOf Me.OnFavoritesGroupsCollectionRemoved
        End Sub

        ''' <summary>
        ''' Looks up the linked model group, removes it from the holder's list, detaches the item
        ''' and drops the link; the group must have been linked, otherwise the dictionary indexer
        ''' throws.
        ''' </summary>
        Private Sub OnFavoritesGroupsCollectionRemoved(sender As Object, e As Object)
            Dim vmInfo As CommonLcdScreenFavoriteGroupInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenFavoriteGroupInfo)).Element
            Dim modelInfo As LcdScreenFavoriteGroupInfo = Me.FavoritesGroupLinks(vmInfo)
            Me.LcdScreenCustomResource.ConfigHolder.FavoriteGroups.Remove(modelInfo)
            RemoveHandler vmInfo.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged
            Me.FavoritesGroupLinks.Remove(vmInfo)
        End Sub

        ''' <summary>
        ''' Builds a model group from a new view group. A role gets read or write access when the
        ''' view level's number is not greater than that role's enum number, the inverse of the
        ''' counting used in InitializeViewProperties. The model group is then added to the holder,
        ''' hooked and linked.
        ''' </summary>
        Private Sub OnFavoritesGroupsCollectionAdded(sender As Object, e As Object)
            Dim vmInfo As CommonLcdScreenFavoriteGroupInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenFavoriteGroupInfo)).Element
            Dim modelInfo As New LcdScreenFavoriteGroupInfo(vmInfo.Name.Value)
            modelInfo.GuestReadAccess = CInt(vmInfo.ReadOnlyAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest)
            modelInfo.GuestWriteAccess = CInt(vmInfo.ReadWriteAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest)
            modelInfo.OperatorReadAccess = CInt(vmInfo.ReadOnlyAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator)
            modelInfo.OperatorWriteAccess = CInt(vmInfo.ReadWriteAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator)

            Me.LcdScreenCustomResource.ConfigHolder.FavoriteGroups.Add(modelInfo)
            AddHandler vmInfo.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged
            Me.FavoritesGroupLinks(vmInfo) = modelInfo
        End Sub

        ''' <summary>
        ''' Keeps the linked model group in step with one edited view property. Name changes copy
        ''' straight across, and level changes recompute both roles' flags with the same comparison
        ''' as OnFavoritesGroupsCollectionAdded.
        ''' </summary>
        Private Sub OnFavoriteGroupPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Dim vmInfo As CommonLcdScreenFavoriteGroupInfo = CType(sender, CommonLcdScreenFavoriteGroupInfo)
            Dim modelInfo As LcdScreenFavoriteGroupInfo = Me.FavoritesGroupLinks(CType(sender, CommonLcdScreenFavoriteGroupInfo))

            Select Case True
                Case e.RootEvent.Property Is vmInfo.Name
                    modelInfo.GroupName = vmInfo.Name.Value
                Case e.RootEvent.Property Is vmInfo.ReadOnlyAccess
                    modelInfo.GuestReadAccess = CInt(vmInfo.ReadOnlyAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest)
                    modelInfo.OperatorReadAccess = CInt(vmInfo.ReadOnlyAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator)
                Case e.RootEvent.Property Is vmInfo.ReadWriteAccess
                    modelInfo.GuestWriteAccess = CInt(vmInfo.ReadWriteAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest)
                    modelInfo.OperatorWriteAccess = CInt(vmInfo.ReadWriteAccess.Value) <= CInt(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator)
            End Select
        End Sub

#End Region 'Favorites Groups

#End Region 'Security

#Region "Screen Lines"

        ''' <summary>
        ''' The per-line handler depends on which collection is passed, decided by reference against
        ''' MainScreenLines; any other collection, here only AboutScreenLines, gets the about
        ''' handler.
        ''' </summary>
        Private Sub RegisterScreenLinesCollection(screenLinesCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))
            AddHandler screenLinesCollection.Inserted, AddressOf Me.OnScreenLinesCollectionAdded
            AddHandler screenLinesCollection.Removed, AddressOf Me.OnScreenLinesCollectionRemoved

            For Each info As CommonLcdScreenTextLineInfo In screenLinesCollection
                If screenLinesCollection Is Me.MainScreenLines.Value Then
                    AddHandler info.PropertyChanged, AddressOf Me.OnMainLineValueChanged
                Else
                    AddHandler info.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
                End If
            Next
        End Sub

        Private Sub UnregisterScreenLinesCollection(screenLinesCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))
            For Each info As CommonLcdScreenTextLineInfo In screenLinesCollection
                If screenLinesCollection Is Me.MainScreenLines.Value Then
                    RemoveHandler info.PropertyChanged, AddressOf Me.OnMainLineValueChanged
                Else
                    RemoveHandler info.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
                End If
            Next

            RemoveHandler screenLinesCollection.Inserted, AddressOf Me.OnScreenLinesCollectionAdded
            RemoveHandler screenLinesCollection.Removed, AddressOf Me.OnScreenLinesCollectionRemoved
        End Sub

        ''' <summary>
        ''' The sender identifies the collection. Each branch removes the linked model line from the
        ''' matching holder list, detaches the line handler and forgets the link; a sender that is
        ''' neither collection is ignored.
        ''' </summary>
        Private Sub OnScreenLinesCollectionRemoved(sender As Object, e As Object)
            Dim vmInfo As CommonLcdScreenTextLineInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenTextLineInfo)).Element
            Dim modelInfo As LcdScreenTextLineInfo

            If sender Is Me.MainScreenLines.Value Then
                modelInfo = Me.MainScreenLineLinks(vmInfo)
                Me.LcdScreenCustomResource.ConfigHolder.MainPageStrings.Remove(modelInfo)
                RemoveHandler vmInfo.PropertyChanged, AddressOf Me.OnMainLineValueChanged
                Me.MainScreenLineLinks.Remove(vmInfo)
            ElseIf sender Is Me.AboutScreenLines.Value Then
                modelInfo = Me.AboutScreenLineLinks(vmInfo)
                Me.LcdScreenCustomResource.ConfigHolder.AboutPageStrings.Remove(modelInfo)
                RemoveHandler vmInfo.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
                Me.AboutScreenLineLinks.Remove(vmInfo)
            End If
        End Sub

        ''' <summary>
        ''' Converts a new view line into a model line, turning the color code into a color name,
        ''' with "Black" when the code has no definition. It then links the line and appends it to
        ''' the holder list matching the sender.
        ''' </summary>
        Private Sub OnScreenLinesCollectionAdded(sender As Object, e As Object)
            Dim vmInfo As CommonLcdScreenTextLineInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenTextLineInfo)).Element
            Dim definition As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorCode(vmInfo.ColorIndex.Value)
            Dim info As New LcdScreenTextLineInfo(vmInfo.Text.Value, If(definition IsNot Nothing, definition.ColorName, "Black"), vmInfo.IsBold.Value)

            If sender Is Me.MainScreenLines.Value Then
                Me.MainScreenLineLinks(vmInfo) = info
                Me.LcdScreenCustomResource.ConfigHolder.MainPageStrings.Add(info)
                AddHandler vmInfo.PropertyChanged, AddressOf Me.OnMainLineValueChanged
            ElseIf sender Is Me.AboutScreenLines.Value Then
                Me.AboutScreenLineLinks(vmInfo) = info
                Me.LcdScreenCustomResource.ConfigHolder.AboutPageStrings.Add(info)
                AddHandler vmInfo.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
            End If
        End Sub

        ''' <summary>
        ''' The sender must be a linked main screen line; the lookup finds the model line that
        ''' ChangeLineValue updates.
        ''' </summary>
        Private Sub OnMainLineValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Me.ChangeLineValue(Me.MainScreenLineLinks(CType(sender, CommonLcdScreenTextLineInfo)), CType(sender, CommonLcdScreenTextLineInfo), e)
        End Sub

        Private Sub OnAboutLineValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Me.ChangeLineValue(Me.AboutScreenLineLinks(CType(sender, CommonLcdScreenTextLineInfo)), CType(sender, CommonLcdScreenTextLineInfo), e)
        End Sub

        ''' <summary>
        ''' Applies one edited field to the model line, chosen by the root event's property; color
        ''' codes become color names, "Black" when unknown. Changes to any other property are
        ''' ignored.
        ''' </summary>
        Private Sub ChangeLineValue(modelInfo As LcdScreenTextLineInfo, viewInfo As CommonLcdScreenTextLineInfo, e As PropertyValueChangedEventArgs)
            Select Case True
                Case e.RootEvent.Property Is viewInfo.IsBold
                    modelInfo.IsBold = CBool(e.NewValue)
                Case e.RootEvent.Property Is viewInfo.Text
                    modelInfo.Text = CStr(e.NewValue)
                Case e.RootEvent.Property Is viewInfo.ColorIndex
                    Dim definition As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorCode(CInt(e.NewValue))
                    modelInfo.ColorName = If(definition IsNot Nothing, definition.ColorName, "Black")
            End Select
        End Sub

        ''' <summary>
        ''' Lists the language files usable as the optional language: every file whose key is
        ''' neither English nor French and whose display name is not empty, numbered from 0 in file
        ''' order. With files keyed English, French and one other named file, the list holds that
        ''' one file at index 0.
        ''' </summary>
        Private Function GetOptionalLanguages() As List(Of PropertyEnumMember)
            Dim values As New List(Of PropertyEnumMember)
            Dim index As Integer = 0

            For Each lang As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.LanguageFiles
                String.Equals(lang.Key, Me.LcdScreenCustomResource.ConfigHolder.OptionalLanguageFileKey, StringComparison.InvariantCultureIgnoreCase)
                If String.Equals(lang.Key, "English", StringComparison.InvariantCultureIgnoreCase) = False AndAlso String.Equals(lang.Key, "French", StringComparison.InvariantCultureIgnoreCase) = False AndAlso String.IsNullOrEmpty(lang.DisplayName) = False Then
                    values.Add(New PropertyEnumMember(index, lang.DisplayName))
                    index += 1
                End If
            Next
            Return values
        End Function

        ''' <summary>
        ''' Returns the display name of the first file whose key matches, ignoring case, or an empty
        ''' string when none does.
        ''' </summary>
        Private Function GetLanguageDisplayName(key As String) As String
            For Each info As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.LanguageFiles
                If String.Equals(info.Key, key, StringComparison.InvariantCultureIgnoreCase) Then
                    Return info.DisplayName
                End If
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' Inverse of GetLanguageDisplayName: matches on display name and returns an empty key when
        ''' nothing matches.
        ''' </summary>
        Private Function GetLanguageKey(name As String) As String
            For Each info As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.LanguageFiles
                If String.Equals(info.DisplayName, name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return info.Key
                End If
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' Offers only the languages the holder currently enables, with consecutive indexes.
        ''' English off, French on and a named optional language on gives Français at 0 and the
        ''' optional name at 1; an optional language with no display name is left out.
        ''' </summary>
        Private Function GetDefaultLanguages() As List(Of PropertyEnumMember)
            Dim values As New List(Of PropertyEnumMember)
            Dim index As Integer = 0

            If Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInEnglish = True Then
                values.Add(New PropertyEnumMember(index, "English"))
                index += 1
            End If
            If Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInFrench = True Then
                values.Add(New PropertyEnumMember(index, "Français"))
                index += 1
            End If

            If Me.LcdScreenCustomResource.ConfigHolder.UseOptionalLanguage = True Then
                Dim optionalName As String = Me.LcdScreenCustomResource.ConfigHolder.GetOptionalLanguageFileDisplayName()
                If String.IsNullOrEmpty(optionalName) = False Then
                    values.Add(New PropertyEnumMember(index, optionalName))
                    index += 1
                End If
            End If
            Return values
        End Function

#End Region 'Screen Lines

        ''' <summary>
        ''' Detaches handlers only for an explicit dispose, before calling the base Dispose.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing = True Then
                Me.RemoveHandlers()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
