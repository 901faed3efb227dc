' Presents a BACnet LCD screen resource as editable view-model properties and writes every edit
' back into the config holder of a separately created customizable resource.
' InitializeViewProperties copies the holder's screen lines, users, favorite groups and language
' settings into view collections, records which view item came from which model item in three link
' dictionaries, and only then attaches the change handlers. Each handler turns one kind of view
' edit (a collection insert or remove, an item property change, or a scalar value change) into the
' matching holder update, using the link dictionaries to find the model item. A favorite-group
' change raised by that resource, or a change of the owner's ConfigurationData property, removes
' the handlers and rebuilds every property through ReinitializeViewProperties.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports System.Drawing

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Imports StringProperty = Braretix.Shared.Properties.GenericProperty(Of String)
Imports IntProperty = Braretix.Shared.Properties.GenericProperty(Of Integer)
Imports BitmapProperty = Braretix.Shared.Properties.GenericProperty(Of System.Drawing.Bitmap)
Imports EnumPropertyView = Braretix.Shared.Properties.GenericProperty(Of Braretix.Gpl.Model.Configuration.Common.LcdScreenAboutPageDisplayStyle)
Imports BooleanProperty = Braretix.Shared.Properties.GenericProperty(Of Boolean)


Namespace Configuration.Bacnet.ViewModel
	''' -----------------------------------------------------------------------------------------------------------
	''' <summary>
	''' The BacnetLcdScreenResourceViewModel.
	''' </summary>
	''' -----------------------------------------------------------------------------------------------------------
	<ResourceBlockInfo(GetType(BacnetLcdScreen))>
	Public Class BacnetLcdScreenResourceViewModel
		Inherits BacnetResourceViewModel

		''' <summary>
		''' These limits feed the MaxCount of the ManageableCollection attributes on
		''' MainScreenLines, AboutScreenLines and Users below.
		''' </summary>
		Private Const MaxMainScreenLines As Integer = 2
		Private Const MaxAboutScreenLines As Integer = 8
		Private Const MaxUsers As Integer = 4

		''' <summary>
		''' Category names group the properties in the property view; the same constant is used on
		''' every property of a group.
		''' </summary>
		Private Const MainScreenCategory As String = "Main Screen"
		Private Const AboutScreenCategory As String = "About Screen"
		Private Const SecurityCategory As String = "Security"

		Private Const LanguagesCategory As String = "Display Languages"

		Private Const AboutImageName As String = "LcdAboutImage.png"

#Region "Members"

		'No real linked class.
		Private m_LcdScreenCustomResource As BacnetLcdScreenCustomizableResource

		'Favorite groups linking dictionary (used to list/update correct elements).
		Private m_FavoritesGroupLinks As Dictionary(Of CommonLcdScreenFavoriteGroupInfo, LcdScreenFavoriteGroupInfo)

		'Main screen lines linking dictionary (used to list/update correct elements).
		Private m_MainScreenLineLinks As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)

		'About screen lines linking dictionary (used to list/update correct elements).
		Private m_AboutScreenLineLinks As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)

#End Region

#Region "Properties"

		''' <summary>
		''' Exposes the inactive customizable resource created in InitializeViewProperties; its
		''' ConfigHolder is the single store that every change handler in this class writes to.
		''' </summary>
		Public ReadOnly Property LcdScreenCustomResource As BacnetLcdScreenCustomizableResource
			Get
				Return Me.m_LcdScreenCustomResource
			End Get
		End Property

		''' <summary>
		''' Created on first use, so a handler that looks up or records a link never meets a Nothing
		''' dictionary, whichever path reaches it first.
		''' </summary>
		Private ReadOnly Property FavoritesGroupLinks() As Dictionary(Of CommonLcdScreenFavoriteGroupInfo, LcdScreenFavoriteGroupInfo)
			Get
				If (Me.m_FavoritesGroupLinks Is Nothing) Then
					Me.m_FavoritesGroupLinks = New Dictionary(Of CommonLcdScreenFavoriteGroupInfo, LcdScreenFavoriteGroupInfo)
				End If
				Return Me.m_FavoritesGroupLinks
			End Get
		End Property

		''' <summary>
		''' Maps each main-screen view line to the model line it came from or created, so removals
		''' and edits reach the right entry in MainPageStrings.
		''' </summary>
		Private ReadOnly Property MainScreenLineLinks() As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
			Get
				If (Me.m_MainScreenLineLinks Is Nothing) Then
					Me.m_MainScreenLineLinks = New Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
				End If
				Return Me.m_MainScreenLineLinks
			End Get
		End Property

		''' <summary>
		''' Same role as MainScreenLineLinks, but for AboutPageStrings.
		''' </summary>
		Private ReadOnly Property AboutScreenLineLinks() As Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
			Get
				If (Me.m_AboutScreenLineLinks Is Nothing) Then
					Me.m_AboutScreenLineLinks = New Dictionary(Of CommonLcdScreenTextLineInfo, LcdScreenTextLineInfo)
				End If
				Return Me.m_AboutScreenLineLinks
			End Get
		End Property

		''' <summary>
		''' Block description.
		''' </summary>
		<Category("General")>
		<DisplayName("Description")>
		Public ReadOnly Property Description As GenericProperty(Of String)
			Get
				' Looks the property up by key; the key must match the name given when the
				' property was registered.
				Return CType(Properties("Description"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' At most MaxMainScreenLines (2) lines can be added; items map one-to-one onto the
		''' holder's MainPageStrings.
		''' </summary>
		<Category(MainScreenCategory)>
		<DisplayName("Lines")>
		<ManageableCollection(True, MaxCount:=MaxMainScreenLines)>
		Public ReadOnly Property MainScreenLines As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))
			Get
				' The key passed to Properties must match the name used in
				' InitializeViewProperties, or the cast receives the wrong entry.
				Return CType(Properties("MainScreenLines"), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))
			End Get
		End Property

		''' <summary>
		''' Setting this writes AboutPageDisplayStyle and decides whether AboutScreenLines stays
		''' operational.
		''' </summary>
		<Category(AboutScreenCategory)>
		<System.ComponentModel.DefaultValue(1)>
		<DisplayName("Screen style")>
		Public ReadOnly Property AboutScreenStyle As EnumPropertyView
			Get
				Return CType(Properties("AboutScreenStyle"), EnumPropertyView)
			End Get
		End Property

		''' <summary>
		''' Starts non-operational; InitializeViewProperties and OnAboutScreenStyleChanged add an
		''' attribute that turns it on for any style other than ImageOnly.
		''' </summary>
		<Category(AboutScreenCategory)>
		<DisplayName("Lines")>
		<ManageableCollection(True, MaxCount:=MaxAboutScreenLines)>
		<Operational(False)>
		Public ReadOnly Property AboutScreenLines As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))
			Get
				Return CType(Properties("AboutScreenLines"), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))
			End Get
		End Property

		''' <summary>
		''' Hidden from the property view; GetAboutImagePreview reads it together with
		''' AboutImagePadding and AboutScreenStyle.
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property AboutImage As BitmapProperty
			Get
				Return CType(Properties("AboutImage"), BitmapProperty)
			End Get
		End Property

		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property AboutImagePadding As GenericProperty(Of Integer)
			Get
				Return CType(Properties("AboutImagePadding"), GenericProperty(Of Integer))
			End Get
		End Property

		''' <summary>
		''' Up to MaxUsers (4) users; OnFilterUsername keeps any access right from being offered to
		''' a second user.
		''' </summary>
		<Category(SecurityCategory)>
		<DisplayName("Users")>
		<ManageableCollection(True, MaxCount:=MaxUsers)>
		Public ReadOnly Property Users As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
			Get
				Return CType(Properties("Users"), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo)))
			End Get
		End Property

		''' <summary>
		''' Hidden from the property view; items map one-to-one onto the holder's FavoriteGroups
		''' through FavoritesGroupLinks.
		''' </summary>
		<Category(SecurityCategory)>
		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property FavoritesGroups As GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))
			Get
				Return CType(Properties("FavoritesGroups"), GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo)))
			End Get
		End Property

		''' <summary>
		''' The provider string names the private GetDefaultLanguages function below, which builds
		''' the choices from the enabled language flags.
		''' </summary>
		<Category(LanguagesCategory)>
		<DisplayName("Default Language")>
		<CustomEnumProvider("GetDefaultLanguages", False, True)>
		Public ReadOnly Property DefaultLanguage As GenericProperty(Of String)
			Get
				Return CType(Properties("DefaultLanguage"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' Holds a display name, not a file key; handlers convert it with GetLanguageKey before
		''' storing it in OptionalLanguageFileKey.
		''' </summary>
		<Category(LanguagesCategory)>
		<DisplayName("Optional")>
		<CustomEnumProvider("GetOptionalLanguages", False, True)>
		Public ReadOnly Property Languages As GenericProperty(Of String)
			Get
				Return CType(Properties("Languages"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' Each of these three flags is routed through OnLanguageChanged, which stores it and
		''' refreshes the DefaultLanguage choices.
		''' </summary>
		<Category(LanguagesCategory)>
		<DisplayName("Use built-in English")>
		Public ReadOnly Property English As GenericProperty(Of Boolean)
			Get
				Return CType(Properties("English"), GenericProperty(Of Boolean))
			End Get
		End Property

		<Category(LanguagesCategory)>
		<DisplayName("Use built-in French")>
		Public ReadOnly Property French As GenericProperty(Of Boolean)
			Get
				Return CType(Properties("French"), GenericProperty(Of Boolean))
			End Get
		End Property

		<Category(LanguagesCategory)>
		<DisplayName("Use custom language")>
		Public ReadOnly Property CustomLanguage As GenericProperty(Of Boolean)
			Get
				Return CType(Properties("CustomLanguage"), GenericProperty(Of Boolean))
			End Get
		End Property

#End Region

		''' <summary>
		''' Takes the BACnet LCD screen resource whose settings this view model edits.
		''' </summary>
		Public Sub New(ByVal owner As BacnetLcdScreenResource)
			MyBase.New(owner)
		End Sub

#Region "Implementation"

		''' <summary>
		''' Builds every view property from the config holder, fills the collections, sets
		''' operational attributes and only then attaches handlers; doing it in that order keeps the
		''' initial Add calls from reaching the Inserted handlers, which would otherwise add a
		''' second copy of each item to the holder's lists.
		''' </summary>
		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()

			Dim curLcdScreenResource As BacnetLcdScreenResource = CType(Me.ModelResource, BacnetLcdScreenResource)

			' The customizable resource is created inactive with id 0 and owned by this view
			' model; its ConfigHolder supplies the starting values and receives all edits.
			Me.m_LcdScreenCustomResource = DirectCast(Me.ModelResource.ResourceManager.CreateInactiveResource(GetType(BacnetLcdScreenCustomizableResource), 0), BacnetLcdScreenCustomizableResource)

			' The object name is taken from the owner resource rather than the config holder and
			' is limited to 32 characters.
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "ObjectName", curLcdScreenResource.Name),
																				New CategoryAttribute("General"),
																				New DisplayNameAttribute("Object name"),
																				New MaxLengthAttribute(32))
			' All remaining initial values come from this holder.
			Dim configData As LcdScreenCustomizableConfigHolder = Me.m_LcdScreenCustomResource.ConfigHolder

			' Collections start empty and are filled from the holder below, after every property
			' is registered.
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))(Me, "MainScreenLines", New ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))
			Me.AddViewModelPropertyWithReference(Nothing, New EnumPropertyView(Me, "AboutScreenStyle", configData.AboutPageDisplayStyle))
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))(Me, "AboutScreenLines", New ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo)))
			Me.AddViewModelPropertyWithReference(Nothing, New BitmapProperty(Me, "AboutImage", configData.AboutPageImage))
			Me.AddViewModelPropertyWithReference(Nothing, New IntProperty(Me, "AboutImagePadding", configData.AboutPageImagePadding))

			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))(Me, "Users", New ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo)))
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of Boolean)(Me, "English", configData.UseBuiltInEnglish))
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of Boolean)(Me, "French", configData.UseBuiltInFrench))
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of Boolean)(Me, "CustomLanguage", configData.UseOptionalLanguage))
			' The holder stores a file key; the view shows its display name, or an empty string
			' when no language file has that key.
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "Languages", Me.GetLanguageDisplayName(configData.OptionalLanguageFileKey)))
			' Starts as English; the Select Case further down replaces it when DefaultLanguageId
			' is 1 or 2.
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "DefaultLanguage", "English"))
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))(Me, "FavoritesGroups", New ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo)))

			Dim commonMainLineInfo As CommonLcdScreenTextLineInfo
			Dim bacnetMainLineInfo As LcdScreenTextLineInfo
			Dim newMainColor As LcdScreenColorDefinition

			' Each model line becomes a view line; a color name that LcdScreenColorHelper doesn't
			' know becomes color code 0.
			For Each bacnetMainLineInfo In configData.MainPageStrings
				newMainColor = LcdScreenColorHelper.GetColorDefinitionByColorName(bacnetMainLineInfo.ColorName)
				commonMainLineInfo = New CommonLcdScreenTextLineInfo(bacnetMainLineInfo.Text, bacnetMainLineInfo.IsBold, If(newMainColor IsNot Nothing, newMainColor.ColorCodeValue, 0))
				Me.MainScreenLines.Value.Add(commonMainLineInfo)
				' Recording the link lets later removals and edits find this model line again.
				Me.MainScreenLineLinks(commonMainLineInfo) = bacnetMainLineInfo
			Next bacnetMainLineInfo

			' Cleared before filling so only the holder's about lines are shown.
			Me.AboutScreenLines.Value.Clear()

			Dim commonAboutLineInfo As CommonLcdScreenTextLineInfo
			Dim bacnetAboutLineInfo As LcdScreenTextLineInfo
			Dim newAboutColor As LcdScreenColorDefinition

			For Each bacnetAboutLineInfo In configData.AboutPageStrings
				newAboutColor = LcdScreenColorHelper.GetColorDefinitionByColorName(bacnetAboutLineInfo.ColorName)
				commonAboutLineInfo = New CommonLcdScreenTextLineInfo(bacnetAboutLineInfo.Text, bacnetAboutLineInfo.IsBold, If(newAboutColor IsNot Nothing, newAboutColor.ColorCodeValue, 0))
				Me.AboutScreenLines.Value.Add(commonAboutLineInfo)
				Me.AboutScreenLineLinks(commonAboutLineInfo) = bacnetAboutLineInfo
			Next bacnetAboutLineInfo

			' Users are rebuilt only when UsePasswords is set; otherwise the collection stays
			' empty.
			Me.Users.Value.Clear()
			If configData.UsePasswords Then
				' An empty password or the "*" marker means no administrator user;
				' RemoveUserFromModelResource and ResetAccessRightFromModelResource write that
				' same marker.
				If (Not String.IsNullOrEmpty(configData.AdministratorPassword) AndAlso Not configData.AdministratorPassword.Equals("*")) Then
					Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator, configData.AdministratorPassword))
				End If
				' The other three rights have explicit use flags, and their passwords are taken as
				' stored.
				If configData.UseManagerPassword Then
					Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Manager), CommonLcdScreenUserInfo.LcdUserAccessRight.Manager, configData.ManagerPassword))
				End If
				If configData.UseOperatorPassword Then
					Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator), CommonLcdScreenUserInfo.LcdUserAccessRight.Operator, configData.OperatorPassword))
				End If
				If configData.UseGuestPassword Then
					Me.Users.Value.Add(New CommonLcdScreenUserInfo(CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest), CommonLcdScreenUserInfo.LcdUserAccessRight.Guest, configData.GuestPassword))
				End If
			End If


			Dim bacnetFavoriteInfo As LcdScreenFavoriteGroupInfo
			Dim commonFavoriteInfo As CommonLcdScreenFavoriteGroupInfo
			For Each bacnetFavoriteInfo In configData.FavoriteGroups
				' Each access level is the count of roles that lack the right, cast to the
				' access-right enum: operator read on and guest read off gives 0 + 1 = 1;
				' OnFavoritesGroupsCollectionAdded and OnFavoriteGroupPropertyChanged turn 1 back
				' into operator on (1 <= 1) and guest off (1 <= 0 is false).
				commonFavoriteInfo = New CommonLcdScreenFavoriteGroupInfo(bacnetFavoriteInfo.GroupName, CType(If(bacnetFavoriteInfo.OperatorReadAccess, 0, 1) + If(bacnetFavoriteInfo.GuestReadAccess, 0, 1), CommonLcdScreenUserInfo.LcdUserAccessRight), CType(If(bacnetFavoriteInfo.OperatorWriteAccess, 0, 1) + If(bacnetFavoriteInfo.GuestWriteAccess, 0, 1), CommonLcdScreenUserInfo.LcdUserAccessRight))
				Me.FavoritesGroups.Value.Add(commonFavoriteInfo)
				' Links are recorded so group removal and edits reach this model entry.
				Me.FavoritesGroupLinks(commonFavoriteInfo) = bacnetFavoriteInfo
			Next bacnetFavoriteInfo

			Select Case configData.DefaultLanguageId
				Case 0 'DefaultLanguageId = 0 -> "English"
					Me.DefaultLanguage.Value = "English"
				Case 1 'DefaultLanguageId = 1 -> "Français"
					Me.DefaultLanguage.Value = "Français"
				Case 2 'DefaultLanguageId = 2 -> custom language (based on OptionalLanguageFileKey).
					Dim detectedLanguageInfo As LcdScreenLanguageFileInfo = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(configData.GetOptionalLanguageFileDisplayName())
					If detectedLanguageInfo IsNot Nothing Then
						Me.DefaultLanguage.Value = detectedLanguageInfo.DisplayName
					ElseIf Not String.IsNullOrEmpty(Me.Languages.Value) Then
						Me.DefaultLanguage.Value = Me.Languages.Value
					End If
			End Select


			'AboutScreenLines collection is not needed for the ImageOnly display style.
			Me.AboutScreenLines.AddAttribute(New OperationalAttribute(Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageDisplayStyle <> LcdScreenAboutPageDisplayStyle.ImageOnly))
			' The optional language choice is editable only while a custom language is in use, and
			' read-only otherwise.
			Me.Languages.AddAttribute(If(Me.LcdScreenCustomResource.ConfigHolder.UseOptionalLanguage, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))

			' Registration walks the now-filled collections, so every existing item gets its
			' change handler.
			Me.RegisterUsersCollection(Me.Users.Value)
			Me.RegisterFavoritesGroupsCollection(Me.FavoritesGroups.Value)
			Me.RegisterScreenLinesCollection(Me.MainScreenLines.Value)
			Me.RegisterScreenLinesCollection(Me.AboutScreenLines.Value)

			' Scalar edits go straight to the holder through these handlers; all four language
			' properties share OnLanguageChanged.
			AddHandler Me.AboutScreenStyle.ValueChanged, AddressOf Me.OnAboutScreenStyleChanged
			AddHandler Me.AboutImage.ValueChanged, AddressOf Me.OnAboutImageChanged
			AddHandler Me.AboutImagePadding.ValueChanged, AddressOf Me.OnAboutImagePaddingChanged
			AddHandler Me.DefaultLanguage.ValueChanged, AddressOf Me.OnDefaultLanguageChanged
			AddHandler Me.Languages.ValueChanged, AddressOf Me.OnLanguageChanged
			AddHandler Me.English.ValueChanged, AddressOf Me.OnLanguageChanged
			AddHandler Me.French.ValueChanged, AddressOf Me.OnLanguageChanged
			AddHandler Me.CustomLanguage.ValueChanged, AddressOf Me.OnLanguageChanged

			' A favorite-group change on the resource rebuilds this whole view model.
			AddHandler Me.m_LcdScreenCustomResource.FavoriteGroupChanged, AddressOf Me.OnFavoritesGroupChanged
		End Sub

		''' <summary>
		''' Handlers are removed before the base rebuild, so the old properties and collections no
		''' longer write into the holder once their replacements exist.
		''' </summary>
		Protected Overrides Sub OnReinitializeViewProperties()
			Me.RemoveHandlers()
			MyBase.OnReinitializeViewProperties()
		End Sub

		''' <summary>
		''' Undoes every subscription made in InitializeViewProperties; a Nothing AboutScreenStyle
		''' is taken as properties not yet built, so there is nothing to remove.
		''' </summary>
		Private Sub RemoveHandlers()
			If Me.AboutScreenStyle Is Nothing Then Return

			If Me.FavoritesGroups IsNot Nothing Then
				' Item handlers and user delegates are cleared together with the collection
				' handlers.
				Me.UnregisterFavoritesGroupsCollection(Me.FavoritesGroups.Value)
				Me.UnregisterScreenLinesCollection(Me.MainScreenLines.Value)
				Me.UnregisterScreenLinesCollection(Me.AboutScreenLines.Value)
				Me.UnregisterUsersCollection(Me.Users.Value)
			End If

			RemoveHandler Me.AboutScreenStyle.ValueChanged, AddressOf Me.OnAboutScreenStyleChanged
			RemoveHandler Me.AboutImage.ValueChanged, AddressOf Me.OnAboutImageChanged
			RemoveHandler Me.AboutImagePadding.ValueChanged, AddressOf Me.OnAboutImagePaddingChanged
			RemoveHandler Me.DefaultLanguage.ValueChanged, AddressOf Me.OnDefaultLanguageChanged
			RemoveHandler Me.Languages.ValueChanged, AddressOf Me.OnLanguageChanged
			RemoveHandler Me.English.ValueChanged, AddressOf Me.OnLanguageChanged
			RemoveHandler Me.French.ValueChanged, AddressOf Me.OnLanguageChanged
			RemoveHandler Me.CustomLanguage.ValueChanged, AddressOf Me.OnLanguageChanged

			RemoveHandler Me.m_LcdScreenCustomResource.FavoriteGroupChanged, AddressOf Me.OnFavoritesGroupChanged

		End Sub

#Region "FavoritesGroup change support"

		Private Sub OnFavoritesGroupChanged(ByVal sender As Object, ByVal e As EventArgs)
			'Requires ReadOnly property refresh - so reinitializing everything is it.
			Me.ReinitializeViewProperties()
		End Sub

#End Region

#Region "AboutScreen change support"
		''' <summary>
		''' Stores the new style, then sets AboutScreenLines operational only when the style is not
		''' ImageOnly.
		''' </summary>
		Private Sub OnAboutScreenStyleChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageDisplayStyle = CType(e.RootEvent.NewValue, LcdScreenAboutPageDisplayStyle)

			'AboutScreenLines collection is not needed for the ImageOnly display style.
			Me.AboutScreenLines.AddAttribute(New OperationalAttribute(Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageDisplayStyle <> LcdScreenAboutPageDisplayStyle.ImageOnly))
		End Sub

		''' <summary>
		''' The bitmap from the event is stored in the holder as given.
		''' </summary>
		Private Sub OnAboutImageChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageImage = CType(e.RootEvent.NewValue, Bitmap)
		End Sub

		Private Sub OnAboutImagePaddingChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Me.m_LcdScreenCustomResource.ConfigHolder.AboutPageImagePadding = CType(e.RootEvent.NewValue, Integer)
		End Sub
#End Region

#Region "Language support"
		''' <summary>
		''' Maps the chosen display name to DefaultLanguageId: an unknown name logs a warning and
		''' falls back to 0, a file named English gives 0, display name Français gives 1, and any
		''' other gives 2 plus a file key.
		''' </summary>
		Private Sub OnDefaultLanguageChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Dim curLanguageInfo As LcdScreenLanguageFileInfo = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(Me.DefaultLanguage.Value)

			If (curLanguageInfo Is Nothing) Then
				'Should not happen...
				Dim platformLogger As NLog.Logger = NLog.LogManager.GetLogger("PlatformTraceSource")
				platformLogger.Warn(String.Format("Default language information can't be found for language '{0}'.", Me.DefaultLanguage.Value))
				Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 0
			ElseIf (String.Equals(curLanguageInfo.Name, "English", StringComparison.InvariantCultureIgnoreCase)) Then
				Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 0
			ElseIf (String.Equals(curLanguageInfo.DisplayName, "Français", StringComparison.InvariantCultureIgnoreCase)) Then
				Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 1
			Else
				Me.LcdScreenCustomResource.ConfigHolder.DefaultLanguageId = 2
				' The key comes from the optional language selected in Languages, not from
				' DefaultLanguage itself.
				Me.LcdScreenCustomResource.ConfigHolder.OptionalLanguageFileKey = Me.GetLanguageKey(Me.Languages.Value)
			End If
		End Sub

		''' <summary>
		''' One handler for all four language properties, telling them apart by comparing the
		''' raising property with each one in turn.
		''' </summary>
		Private Sub OnLanguageChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Select Case True
				Case e.Property Is Me.English
					Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInEnglish = CType(e.NewValue, Boolean)
				Case e.Property Is Me.French
					Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInFrench = CType(e.NewValue, Boolean)
				Case e.Property Is Me.Languages
					Me.LcdScreenCustomResource.ConfigHolder.OptionalLanguageFileKey = Me.GetLanguageKey(CType(e.NewValue, String))
				Case e.Property Is Me.CustomLanguage
					Me.LcdScreenCustomResource.ConfigHolder.UseOptionalLanguage = CType(e.NewValue, Boolean)
					' Turning the custom language off makes the optional-language choice read-only
					' again.
					Me.Languages.AddAttribute(If(CType(e.NewValue, Boolean), New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.ReadOnly)))
			End Select

			' GetDefaultLanguages reads the flags just written, so the provider is attached again
			' after every language change.
			Me.DefaultLanguage.AddAttribute(New CustomEnumProviderAttribute("GetDefaultLanguages", False, True))
		End Sub

		''' <summary>
		''' Renders the about image as it would appear: style value 0 targets 200 by 180 pixels, any
		''' other value 400 by 180, with the current padding applied; the encoder is disposed once
		''' the bitmap is returned to the caller.
		''' </summary>
		Public Function GetAboutImagePreview() As Bitmap
			Dim newBitmap As Bitmap
			Using imageEncoder As New LcdImageEncoder(Me.AboutImage.Value)
				imageEncoder.ImagePadding = Me.AboutImagePadding.Value
				If CInt(Me.AboutScreenStyle.Value) = 0 Then
					imageEncoder.TargetImageSize = New Size(200, 180)
				Else
					imageEncoder.TargetImageSize = New Size(400, 180)
				End If
				newBitmap = imageEncoder.GetPreferredImage(True)
			End Using

			Return newBitmap
		End Function

#End Region

#Region "Users Change Support"
		''' <summary>
		''' Gives each existing user the username filter and password validator of this view model
		''' and listens to its property changes.
		''' </summary>
		Private Sub RegisterUsersCollection(ByVal usersCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
			AddHandler usersCollection.Inserted, AddressOf Me.OnUserAdded
			AddHandler usersCollection.Removed, AddressOf Me.OnUserRemoved

			For Each currentUserInfo As CommonLcdScreenUserInfo In usersCollection
				currentUserInfo.UsernameFilterDelegate = AddressOf Me.OnFilterUsername
				currentUserInfo.PasswordValidatorDelegate = AddressOf Me.OnValidatePassword
				AddHandler currentUserInfo.PropertyChanged, AddressOf Me.OnUserPropertyChanged
			Next currentUserInfo
		End Sub

		''' <summary>
		''' Clears the delegates and handlers set by RegisterUsersCollection, so removed or replaced
		''' users no longer call into this instance.
		''' </summary>
		Private Sub UnregisterUsersCollection(ByVal usersCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
			RemoveHandler usersCollection.Inserted, AddressOf Me.OnUserAdded
			RemoveHandler usersCollection.Removed, AddressOf Me.OnUserRemoved

			For Each currentUserInfo As CommonLcdScreenUserInfo In usersCollection
				currentUserInfo.UsernameFilterDelegate = Nothing
				currentUserInfo.PasswordValidatorDelegate = Nothing
				RemoveHandler currentUserInfo.PropertyChanged, AddressOf Me.OnUserPropertyChanged
			Next currentUserInfo
		End Sub

		''' <summary>
		''' A newly inserted user gets the same delegates as the existing ones, turns passwords on,
		''' and has its password written under its access right.
		''' </summary>
		Private Sub OnUserAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
			e.Element.UsernameFilterDelegate = AddressOf Me.OnFilterUsername
			e.Element.PasswordValidatorDelegate = AddressOf Me.OnValidatePassword
			AddHandler e.Element.PropertyChanged, AddressOf Me.OnUserPropertyChanged
			Me.LcdScreenCustomResource.ConfigHolder.UsePasswords = True
			Me.RefreshAccessRightFromModelResource(e.Element.AccessRight.Value, e.Element.Password.Value)
		End Sub

		Private Sub OnUserRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
			e.Element.UsernameFilterDelegate = Nothing
			e.Element.PasswordValidatorDelegate = Nothing
			RemoveHandler e.Element.PropertyChanged, AddressOf Me.OnUserPropertyChanged
			' Remaining users are notified that their access right changed, so their choices can
			' be filtered again now that one right is free.
			Me.RefreshAvailableUsers()
			Me.RemoveUserFromModelResource(e.Element)
		End Sub

		''' <summary>
		''' Clears the removed user's right in the holder: the administrator password becomes the
		''' "*" marker and the other rights lose their use flag while their stored password is kept.
		''' </summary>
		Private Sub RemoveUserFromModelResource(ByVal user As CommonLcdScreenUserInfo)
			Select Case True
				Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), StringComparison.InvariantCultureIgnoreCase)
					Me.LcdScreenCustomResource.ConfigHolder.AdministratorPassword = "*"
				Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Manager), StringComparison.InvariantCultureIgnoreCase)
					Me.LcdScreenCustomResource.ConfigHolder.UseManagerPassword = False
				Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator), StringComparison.InvariantCultureIgnoreCase)
					Me.LcdScreenCustomResource.ConfigHolder.UseOperatorPassword = False
				Case String.Equals(user.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest), StringComparison.InvariantCultureIgnoreCase)
					Me.LcdScreenCustomResource.ConfigHolder.UseGuestPassword = False
			End Select

			' Once the collection holds no users, passwords are switched off altogether.
			If (Me.Users.Value.Count = 0) Then
				Me.LcdScreenCustomResource.ConfigHolder.UsePasswords = False
			End If
		End Sub

		''' <summary>
		''' Removes from the offered access-right names every name already held by a user other than
		''' the one being edited; for example, with one user holding Manager, editing another user
		''' no longer offers Manager.
		''' </summary>
		Private Sub OnFilterUsername(ByVal allUsernames As List(Of PropertyEnumMember), ByVal currentlySelectedUser As CommonLcdScreenUserInfo)
			'Too much users usernames values have to be filtered, otherwise, there may be users with the same access right but different 
			'username (ex Administrator, Admin).
			Dim usernameToFilter As New List(Of PropertyEnumMember)()
			' Members to remove are collected first and removed after the loops, so allUsernames
			' is never changed while being enumerated.
			For Each currentEnumMember As PropertyEnumMember In allUsernames
				For Each currentUser As CommonLcdScreenUserInfo In Me.Users.Value
					If (Not currentUser.AccessRight.Equals(currentlySelectedUser.AccessRight) AndAlso currentEnumMember.Name.Equals(currentUser.AccessRight.Value, StringComparison.InvariantCultureIgnoreCase)) Then
						usernameToFilter.Add(currentEnumMember)
					End If
				Next currentUser
			Next currentEnumMember

			'Removing invalids items from list.
			For Each enumMemberToFilter As PropertyEnumMember In usernameToFilter
				allUsernames.Remove(enumMemberToFilter)
			Next enumMemberToFilter
		End Sub

		''' <summary>
		''' Returns the password upper-cased, because passwords are compared without case; a message
		''' about this is appended to the duplicate error only when the typed text had lowercase
		''' letters.
		''' </summary>
		Private Function OnValidatePassword(ByVal newPassword As String, ByVal currentlySelectedUser As CommonLcdScreenUserInfo) As String
			Dim upperCasePassword As String = newPassword.ToUpperInvariant()
			Dim infoMessage As String = String.Empty
			If (Not String.Equals(upperCasePassword, newPassword)) Then
				infoMessage = vbCrLf & "Note that password is not case sensitive."
			End If

			' An administrator user must always have a non-empty password.
			If (String.Equals(currentlySelectedUser.AccessRight.Value, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator)) AndAlso String.IsNullOrEmpty(upperCasePassword)) Then
				Throw New ArgumentException(String.Format("{0} password can't be empty.", CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator)))
			End If

			' Comparing with other users ignores case, so "abc" clashes with another user's "ABC".
			For Each curUser As CommonLcdScreenUserInfo In Me.Users.Value
				If (curUser IsNot currentlySelectedUser AndAlso String.Equals(newPassword, curUser.Password.Value, StringComparison.InvariantCultureIgnoreCase)) Then
					Throw New ArgumentException(String.Format("Password is already in use by '{0}'.{1}", curUser.AccessRight.Value, infoMessage))
				End If
			Next curUser

			Return upperCasePassword
		End Function

		''' <summary>
		''' Any user edit turns passwords on; a change of access right first clears the old right
		''' and then writes the current right and password, so for example moving from Operator to
		''' Guest disables and empties the operator password and enables the guest one.
		''' </summary>
		Private Sub OnUserPropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Dim curUser As CommonLcdScreenUserInfo = CType(sender, CommonLcdScreenUserInfo)

			Me.LcdScreenCustomResource.ConfigHolder.UsePasswords = True

			If e.Property Is curUser.AccessRight Then
				Me.ResetAccessRightFromModelResource(CType(e.OldValue, String))
			End If

			Me.RefreshAccessRightFromModelResource(curUser.AccessRight.Value, curUser.Password.Value)
		End Sub

		''' <summary>
		''' Unlike RemoveUserFromModelResource, this also empties the stored password of the right
		''' being released; the administrator password becomes the "*" marker.
		''' </summary>
		Private Sub ResetAccessRightFromModelResource(ByVal accessRightName As String)
			Select Case True
				Case String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), StringComparison.InvariantCultureIgnoreCase)
					Me.LcdScreenCustomResource.ConfigHolder.AdministratorPassword = "*"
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
		''' The administrator has no use flag, so only its password is stored; the other rights get
		''' their flag set and their password stored.
		''' </summary>
		Private Sub RefreshAccessRightFromModelResource(ByVal accessRightName As String, ByVal password As String)
			If (String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Administrator), StringComparison.InvariantCultureIgnoreCase)) Then
				Me.LcdScreenCustomResource.ConfigHolder.AdministratorPassword = password
			ElseIf (String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Manager), StringComparison.InvariantCultureIgnoreCase)) Then
				Me.LcdScreenCustomResource.ConfigHolder.UseManagerPassword = True
				Me.LcdScreenCustomResource.ConfigHolder.ManagerPassword = password
			ElseIf (String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Operator), StringComparison.InvariantCultureIgnoreCase)) Then
				Me.LcdScreenCustomResource.ConfigHolder.UseOperatorPassword = True
				Me.LcdScreenCustomResource.ConfigHolder.OperatorPassword = password
			ElseIf (String.Equals(accessRightName, CommonLcdScreenUserInfo.GetAccessRightName(CommonLcdScreenUserInfo.LcdUserAccessRight.Guest), StringComparison.InvariantCultureIgnoreCase)) Then
				Me.LcdScreenCustomResource.ConfigHolder.UseGuestPassword = True
				Me.LcdScreenCustomResource.ConfigHolder.GuestPassword = password
			End If
		End Sub

		Private Sub RefreshAvailableUsers()
			'Refreshing value for remaining users...
			For Each currentUserInfo As CommonLcdScreenUserInfo In Me.Users.Value
				' A change notification with a Nothing value is raised on each remaining user's
				' access right, without changing the value.
				currentUserInfo.AccessRight.NotifyValueChanged(currentUserInfo.AccessRight, Nothing)
			Next currentUserInfo
		End Sub
#End Region

#Region "FavoritesGroups change Support"

		''' <summary>
		''' Listens for inserts and removals on the group collection and for property changes on
		''' each existing group.
		''' </summary>
		Private Sub RegisterFavoritesGroupsCollection(ByVal value As ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))
			AddHandler value.Inserted, AddressOf Me.OnFavoritesGroupsCollectionAdded
			AddHandler value.Removed, AddressOf Me.OnFavoritesGroupsCollectionRemoved

			For Each curView As CommonLcdScreenFavoriteGroupInfo In value
				AddHandler curView.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged
			Next curView
		End Sub

		''' <summary>
		''' Undoes RegisterFavoritesGroupsCollection: item handlers first, then collection handlers.
		''' </summary>
		Private Sub UnregisterFavoritesGroupsCollection(ByVal value As ObjectPropertyContainerCollection(Of CommonLcdScreenFavoriteGroupInfo))

			For Each curView As CommonLcdScreenFavoriteGroupInfo In value
				RemoveHandler curView.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged
			Next curView

			RemoveHandler value.Inserted, AddressOf Me.OnFavoritesGroupsCollectionAdded
			RemoveHandler value.Removed, AddressOf Me.OnFavoritesGroupsCollectionRemoved
		End Sub

		''' <summary>
		''' Uses the link to remove the matching model group; the Dictionary indexer throws
		''' KeyNotFoundException for a view item that was never linked.
		''' </summary>
		Private Sub OnFavoritesGroupsCollectionRemoved(ByVal sender As Object, ByVal e As Object)
			Dim removedView As CommonLcdScreenFavoriteGroupInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenFavoriteGroupInfo)).Element
			Dim removedModel As LcdScreenFavoriteGroupInfo = Me.FavoritesGroupLinks(removedView)

			Me.LcdScreenCustomResource.ConfigHolder.FavoriteGroups.Remove(removedModel)

			RemoveHandler removedView.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged

			' The link is dropped last, after the model entry and the handler are gone.
			Me.FavoritesGroupLinks.Remove(removedView)
		End Sub

		''' <summary>
		''' Builds a model group from the new view item: a level of 0 grants guest and operator, 1
		''' grants operator only, and any higher level grants neither.
		''' </summary>
		Private Sub OnFavoritesGroupsCollectionAdded(ByVal sender As Object, ByVal e As Object)
			Dim addedView As CommonLcdScreenFavoriteGroupInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenFavoriteGroupInfo)).Element

			Dim addedModel As New LcdScreenFavoriteGroupInfo(addedView.Name.Value)
			addedModel.GuestReadAccess = CInt(addedView.ReadOnlyAccess.Value) <= 0
			addedModel.GuestWriteAccess = CInt(addedView.ReadWriteAccess.Value) <= 0
			addedModel.OperatorReadAccess = CInt(addedView.ReadOnlyAccess.Value) <= 1
			addedModel.OperatorWriteAccess = CInt(addedView.ReadWriteAccess.Value) <= 1

			Me.LcdScreenCustomResource.ConfigHolder.FavoriteGroups.Add(addedModel)

			AddHandler addedView.PropertyChanged, AddressOf Me.OnFavoriteGroupPropertyChanged

			Me.FavoritesGroupLinks(addedView) = addedModel
		End Sub

		''' <summary>
		''' Copies one changed view field into the linked model group, using the same level rules as
		''' OnFavoritesGroupsCollectionAdded; for example ReadWriteAccess 1 gives operator write on
		''' and guest write off.
		''' </summary>
		Private Sub OnFavoriteGroupPropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Dim ownerView As CommonLcdScreenFavoriteGroupInfo = CType(sender, CommonLcdScreenFavoriteGroupInfo)
			Dim ownerModel As LcdScreenFavoriteGroupInfo = Me.FavoritesGroupLinks(CType(sender, CommonLcdScreenFavoriteGroupInfo))

			Select Case True
				Case e.RootEvent.Property Is ownerView.Name
					ownerModel.GroupName = ownerView.Name.Value
				Case e.RootEvent.Property Is ownerView.ReadOnlyAccess
					ownerModel.GuestReadAccess = CInt(ownerView.ReadOnlyAccess.Value) <= 0
					ownerModel.OperatorReadAccess = CInt(ownerView.ReadOnlyAccess.Value) <= 1
				Case e.RootEvent.Property Is ownerView.ReadWriteAccess
					ownerModel.GuestWriteAccess = CInt(ownerView.ReadWriteAccess.Value) <= 0
					ownerModel.OperatorWriteAccess = CInt(ownerView.ReadWriteAccess.Value) <= 1
			End Select
		End Sub

#End Region

#Region "ScreenLines Change Support"
		''' <summary>
		''' Both screen-line collections share the insert and remove handlers, but item changes go
		''' to a main or about handler chosen by which collection is passed in.
		''' </summary>
		Private Sub RegisterScreenLinesCollection(ByVal screenLinesCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))
			AddHandler screenLinesCollection.Inserted, AddressOf Me.OnScreenLinesCollectionAdded
			AddHandler screenLinesCollection.Removed, AddressOf Me.OnScreenLinesCollectionRemoved

			For Each curView As CommonLcdScreenTextLineInfo In screenLinesCollection
				If ((screenLinesCollection Is Me.MainScreenLines.Value)) Then
					AddHandler curView.PropertyChanged, AddressOf Me.OnMainLineValueChanged
				Else
					AddHandler curView.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
				End If
			Next curView
		End Sub

		''' <summary>
		''' Mirrors RegisterScreenLinesCollection, picking the handler to remove by comparing the
		''' collection with MainScreenLines.
		''' </summary>
		Private Sub UnregisterScreenLinesCollection(ByVal screenLinesCollection As ObjectPropertyContainerCollection(Of CommonLcdScreenTextLineInfo))

			For Each curView As CommonLcdScreenTextLineInfo In screenLinesCollection
				If ((screenLinesCollection Is Me.MainScreenLines.Value)) Then
					RemoveHandler curView.PropertyChanged, AddressOf Me.OnMainLineValueChanged
				Else
					RemoveHandler curView.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
				End If
			Next curView

			RemoveHandler screenLinesCollection.Inserted, AddressOf Me.OnScreenLinesCollectionAdded
			RemoveHandler screenLinesCollection.Removed, AddressOf Me.OnScreenLinesCollectionRemoved
		End Sub

		''' <summary>
		''' The sender identifies the collection, which selects both the link dictionary and the
		''' holder list to remove from; a sender that is neither collection changes nothing.
		''' </summary>
		Private Sub OnScreenLinesCollectionRemoved(ByVal sender As Object, ByVal e As Object)
			Dim removedView As CommonLcdScreenTextLineInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenTextLineInfo)).Element
			Dim removedModel As LcdScreenTextLineInfo

			If (sender Is Me.MainScreenLines.Value) Then
				removedModel = Me.MainScreenLineLinks(removedView)
				Me.LcdScreenCustomResource.ConfigHolder.MainPageStrings.Remove(removedModel)
				RemoveHandler removedView.PropertyChanged, AddressOf Me.OnMainLineValueChanged
				Me.MainScreenLineLinks.Remove(removedView)
			ElseIf (sender Is Me.AboutScreenLines.Value) Then
				removedModel = Me.AboutScreenLineLinks(removedView)
				Me.LcdScreenCustomResource.ConfigHolder.AboutPageStrings.Remove(removedModel)
				RemoveHandler removedView.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
				Me.AboutScreenLineLinks.Remove(removedView)
			End If
		End Sub

		''' <summary>
		''' A view color code that LcdScreenColorHelper doesn't know is stored as the color name
		''' Black.
		''' </summary>
		Private Sub OnScreenLinesCollectionAdded(ByVal sender As Object, ByVal e As Object)
			Dim addedView As CommonLcdScreenTextLineInfo = CType(e, PowerListEventArgs(Of CommonLcdScreenTextLineInfo)).Element
			Dim newScreenLineColor As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorCode(addedView.ColorIndex.Value)
			Dim addedModel As New LcdScreenTextLineInfo(addedView.Text.Value, If(newScreenLineColor IsNot Nothing, newScreenLineColor.ColorName, "Black"), addedView.IsBold.Value)

			If (sender Is Me.MainScreenLines.Value) Then
				Me.MainScreenLineLinks(addedView) = addedModel
				Me.LcdScreenCustomResource.ConfigHolder.MainPageStrings.Add(addedModel)

				AddHandler addedView.PropertyChanged, AddressOf Me.OnMainLineValueChanged
			ElseIf (sender Is Me.AboutScreenLines.Value) Then
				Me.AboutScreenLineLinks(addedView) = addedModel
				Me.LcdScreenCustomResource.ConfigHolder.AboutPageStrings.Add(addedModel)
				AddHandler addedView.PropertyChanged, AddressOf Me.OnAboutLineValueChanged
			End If
		End Sub

		''' <summary>
		''' Finds the model line linked to the raising view line and lets ChangeLineValue copy the
		''' changed field.
		''' </summary>
		Private Sub OnMainLineValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Me.ChangeLineValue(Me.MainScreenLineLinks(CType(sender, CommonLcdScreenTextLineInfo)), CType(sender, CommonLcdScreenTextLineInfo), e)
		End Sub

		Private Sub OnAboutLineValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
			Me.ChangeLineValue(Me.AboutScreenLineLinks(CType(sender, CommonLcdScreenTextLineInfo)), CType(sender, CommonLcdScreenTextLineInfo), e)
		End Sub

		''' <summary>
		''' Copies the one changed field onto the model line; the color is stored by name, falling
		''' back to Black when the code is unknown.
		''' </summary>
		Private Sub ChangeLineValue(ByVal modelInfo As LcdScreenTextLineInfo, ByVal viewInfo As CommonLcdScreenTextLineInfo, ByVal e As PropertyValueChangedEventArgs)
			Select Case True
				Case e.RootEvent.Property Is viewInfo.IsBold
					modelInfo.IsBold = CType(e.NewValue, Boolean)
				Case e.RootEvent.Property Is viewInfo.Text
					modelInfo.Text = CType(e.NewValue, String)
				Case e.RootEvent.Property Is viewInfo.ColorIndex
					Dim newScreenLineColor As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorCode(CType(e.NewValue, Integer))
					modelInfo.ColorName = If(newScreenLineColor IsNot Nothing, newScreenLineColor.ColorName, "Black")
			End Select
		End Sub

#End Region

		''' <summary>
		''' Lists language files other than those keyed English or French (compared without case)
		''' and skips any with an empty display name, numbering the rest from 0; for files keyed
		''' English, French, X and Y, X gets 0 and Y gets 1.
		''' </summary>
		Private Function GetOptionalLanguages() As List(Of PropertyEnumMember)
			Dim languagesList As New List(Of PropertyEnumMember)

			Dim index As Integer = 0
			For Each currentLanguageFileInfo As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.LanguageFiles
				Dim isCurrentLanguage As Boolean = String.Equals(currentLanguageFileInfo.Key, Me.LcdScreenCustomResource.ConfigHolder.OptionalLanguageFileKey, StringComparison.InvariantCultureIgnoreCase)

				If (Not String.Equals(currentLanguageFileInfo.Key, "English", StringComparison.InvariantCultureIgnoreCase) AndAlso _
					Not String.Equals(currentLanguageFileInfo.Key, "French", StringComparison.InvariantCultureIgnoreCase)) Then
					If (Not String.IsNullOrEmpty(currentLanguageFileInfo.DisplayName)) Then
						languagesList.Add(New PropertyEnumMember(index, currentLanguageFileInfo.DisplayName))
						index += 1
					End If
				End If
			Next currentLanguageFileInfo

			Return languagesList
		End Function

		''' <summary>
		''' Returns the display name of the first language file whose key matches without case, or
		''' an empty string when none matches.
		''' </summary>
		Private Function GetLanguageDisplayName(ByVal key As String) As String
			For Each currentLanguageFileInfo As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.LanguageFiles
				If (String.Equals(currentLanguageFileInfo.Key, key, StringComparison.InvariantCultureIgnoreCase)) Then
					Return currentLanguageFileInfo.DisplayName
				End If
			Next currentLanguageFileInfo

			Return String.Empty
		End Function

		''' <summary>
		''' Reverse of GetLanguageDisplayName: matches display names without case and returns an
		''' empty string when none matches.
		''' </summary>
		Private Function GetLanguageKey(ByVal name As String) As String

			For Each currentLanguageFileInfo As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.LanguageFiles
				If (String.Equals(currentLanguageFileInfo.DisplayName, name, StringComparison.InvariantCultureIgnoreCase)) Then
					Return currentLanguageFileInfo.Key
				End If
			Next currentLanguageFileInfo

			Return String.Empty
		End Function

		''' <summary>
		''' Offers only the enabled languages, numbered consecutively: with English off, French on
		''' and an optional language named N, Français gets 0 and N gets 1; an optional language
		''' with no display name is left out.
		''' </summary>
		Private Function GetDefaultLanguages() As List(Of PropertyEnumMember)
			Dim languagesList As New List(Of PropertyEnumMember)
			Dim index As Integer = 0
			If (Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInEnglish) Then
				languagesList.Add(New PropertyEnumMember(index, "English"))
				index += 1
			End If

			If (Me.LcdScreenCustomResource.ConfigHolder.UseBuiltInFrench) Then
				languagesList.Add(New PropertyEnumMember(index, "Français"))
				index += 1
			End If

			If (Me.LcdScreenCustomResource.ConfigHolder.UseOptionalLanguage) Then
				Dim languageName As String = Me.LcdScreenCustomResource.ConfigHolder.GetOptionalLanguageFileDisplayName()
				If (Not String.IsNullOrEmpty(languageName)) Then
					languagesList.Add(New PropertyEnumMember(index, languageName))
					index += 1
				End If
			End If

			Return languagesList
		End Function

		''' <summary>
		''' Handlers are removed only on explicit disposal, before the base class releases its own
		''' state.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				Me.RemoveHandlers()
			End If
			MyBase.Dispose(disposing)
		End Sub


#End Region

		''' <summary>
		''' A change of the owner's ConfigurationData property rebuilds the view from the holder;
		''' the name comparison is case-sensitive.
		''' </summary>
		Protected Overrides Sub OnModelResourceResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
			MyBase.OnModelResourceResourcePropertyChanged(sender, e)

			If e.Property.Name.Equals("ConfigurationData") Then
				Me.UpdateViewModel()
			End If
		End Sub

#Region "Public API"
		''' <summary>
		''' Updates viewmodel.
		''' </summary>
		Public Sub UpdateViewModel()
			' Updating means removing every handler and rebuilding all properties, so any object
			' taken from the old properties is no longer connected to the holder.
			Me.ReinitializeViewProperties()
		End Sub
#End Region
	End Class
End Namespace
