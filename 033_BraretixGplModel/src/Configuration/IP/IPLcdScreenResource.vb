' Holds the configuration of an LCD screen resource: main and about screen text lines, an about
' image, users with access rights and passwords, favorites groups and display languages, each
' stored as a GenericProperty registered in InitializeProperties and fetched by name in the
' getters. Serialization writes the about image as a PNG entry and, when users exist, an extra XML
' document pairing users with favorites group access rights. Once a project is attached, favorites
' groups are mirrored from the project's resource manager through insert, remove, move and rename
' handlers, kept matched by name and by order. The users and languages collections get per-item
' filter and validator delegates that hide values already taken by another entry, with
' m_ManualChange guarding against re-entrant change notifications. A cloned backup bitmap and a
' changed flag let Save, Cancel and HasChanged cover the about image, and BuildDeviceFileEntries
' emits one file per language plus an encoded about image.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Collections

Namespace Configuration.IP
''' <summary>
''' The attributes tie the resource to the IPLcdScreen block type and to dedicated XML reader and
''' writer types; the resource mode flags are OR-combined into a single value.
''' </summary>
<Serializable> _
<Description("Lcd Screen")> _
<ResourceConfigurationInfo("Lcd")> _
<ResourceBlockInfo(GetType(IPLcdScreen))> _
<DefaultResourceMode(ResourceMode.ShowAsBlock Or ResourceMode.ProjectWithShapeOnly Or ResourceMode.ConfigurationGroupOnly Or ResourceMode.ConfigurationOnly Or ResourceMode.Deployment Or ResourceMode.CanBeReadonlyInBlockEditor)> _
<ObjectXmlReader(GetType(IPLcdScreenResourceXmlReader))> _
<ObjectXmlWriter(GetType(IPLcdScreenResourceXmlWriter))> _
Public Class IPLcdScreenResource
    Inherits IPResource
    Implements ICustomProjectResourceInsertion

    #Region "Constants"
    ''' <summary>
    ''' Caps passed to ManageableCollection MaxCount for the main lines, about lines and users; the
    ''' Languages cap is set at run time by SetLanguagesCollectionMaxCount instead.
    ''' </summary>
    Private Const MaxMainScreenLines As Integer = 2
    Private Const MaxAboutScreenLines As Integer = 8
    Private Const MaxUsers As Integer = 4
    ''' <summary>
    ''' Category names used to group the properties below in a property grid.
    ''' </summary>
    Private Const MainScreenCategory As String = "Main Screen"
    Private Const AboutScreenCategory As String = "About Screen"
    Private Const SecurityCategory As String = "Security"
    Private Const LanguagesCategory As String = "Display Languages"
    ''' <summary>
    ''' XML element paths under which each group of properties is written; AboutScreenXmlPath and
    ''' ColorsXmlPath are public, the rest private.
    ''' </summary>
    Private Const ConfigurationXmlPath As String = "Configuration"
    Private Const MainScreenXmlPath As String = "Configuration/Header" ' Defines the name of the header folder in the XML project file
    Public Const AboutScreenXmlPath As String = "Configuration/About" ' Defines the name of the about folder in the XML project file
    Private Const UsersXmlPath As String = "Configuration/Users"
    Private Const FavoritesXmlPath As String = "Configuration/Favorites"
    Private Const LanguagesXmlPath As String = "Configuration/Languages"
    Public Const ColorsXmlPath As String = "Configuration/Colors"
    #End Region

    #Region "Properties"
    ''' <summary>
    ''' Each getter casts the entry registered under the same string in InitializeProperties, so
    ''' those names must stay identical in both places.
    ''' </summary>
    <Category(MainScreenCategory)> _
    <DisplayName("Lines")> _
    <XmlElementPath(MainScreenXmlPath)> _
    <[Shared].Properties.XmlElementName("")> _
    <ManageableCollection(True, MaxCount:=MaxMainScreenLines)> _
    Public ReadOnly Property MainScreenLines() As GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo))
        Get
            Return CType(Me.Properties("MainScreenLines"), GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo)))
        End Get
    End Property

    ''' <summary>
    ''' The chosen style decides, in OnResourcePropertyChanged, whether padding and about lines are
    ''' operational, and in BuildDeviceFileEntries whether the image file is produced.
    ''' </summary>
    <Category(AboutScreenCategory)> _
    <DefaultValue(LcdScreenAboutPageDisplayStyle.ImageAndText)> _
    <DisplayName("Screen style")> _
    <XmlElementPath(AboutScreenXmlPath)> _
    <XmlVisible(False)> _
    Public Overridable ReadOnly Property AboutScreenStyle() As GenericProperty(Of LcdScreenAboutPageDisplayStyle)
        Get
            Return CType(Me.Properties("AboutScreenStyle"), GenericProperty(Of LcdScreenAboutPageDisplayStyle))
        End Get
    End Property

    ''' <summary>
    ''' Starts non-operational and hidden from XML, which fits the ImageAndText default style;
    ''' OnResourcePropertyChanged turns both on for any other style.
    ''' </summary>
    <Category(AboutScreenCategory)> _
    <DisplayName("Lines")> _
    <XmlVisible(False)> _
    <XmlElementPath(AboutScreenXmlPath)> _
    <[Shared].Properties.XmlElementName("")> _
    <ManageableCollection(True, MaxCount:=MaxAboutScreenLines)> _
    <[Operational](False)> _
    Public ReadOnly Property AboutScreenLines() As GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo))
        Get
            Return CType(Me.Properties("AboutScreenLines"), GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo)))
        End Get
    End Property
    ''' <summary>
    ''' Used both for the serialized image entry under Config\IP\LCD and for the device file placed
    ''' beside the resource's device file.
    ''' </summary>
    Public Const AboutImageName As String = "LcdAboutImage.png"
    ''' <summary>
    ''' Marked not cancellable; Save and Cancel instead handle this image through BackupAboutImage
    ''' and RestoreAboutImage.
    ''' </summary>
    <Browsable(False)> _
    <XmlVisible(False)> _
    <XmlElementPath(AboutScreenXmlPath)> _
    <Cancellable(False)> _
    Public ReadOnly Property AboutImage() As GenericProperty(Of Bitmap)
        Get
            Return CType(Me.Properties("AboutImage"), GenericProperty(Of Bitmap))
        End Get
    End Property

    ''' <summary>
    ''' Fed to the encoder in GetAboutImagePreview; designer-operational only when the style is not
    ''' TextLeftImageRight.
    ''' </summary>
    <Browsable(False)> _
    <XmlVisible(False)> _
    Public ReadOnly Property AboutImagePadding() As GenericProperty(Of Integer)
        Get
            Return CType(Me.Properties("AboutImagePadding"), GenericProperty(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Each user gets its access-right filter and password validator through
    ''' RegisterUsersCollection or OnUserAdded, and the list is also written into the favorites
    ''' security XML.
    ''' </summary>
    <Category(SecurityCategory)> _
    <DisplayName("Users")> _
    <XmlElementPath(UsersXmlPath)> _
    <[Shared].Properties.XmlElementName("")> _
<ManageableCollection(True, MaxCount:=MaxUsers)> _
    Public ReadOnly Property Users() As GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenUserInfo))
        Get
            Return CType(Me.Properties("Users"), GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenUserInfo)))
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid: entries are created, renamed, moved and removed by the favorites
    ''' handlers so they track the project's groups by name.
    ''' </summary>
    <Category(SecurityCategory)> _
    <Browsable(False)> _
    <[Shared].Properties.XmlElementName("")> _
    <XmlElementPath(FavoritesXmlPath)> _
    Public ReadOnly Property FavoritesGroups() As GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenFavoriteGroupInfo))
        Get
            Return CType(Properties("FavoritesGroups"), GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenFavoriteGroupInfo)))
        End Get
    End Property

    ''' <summary>
    ''' Choices come from GetSelectedLanguages, so only display names present in Languages are
    ''' offered; RefreshDefaultLanguages re-raises its notification when that list changes.
    ''' </summary>
    <Category(LanguagesCategory)> _
    <DisplayName("Default Language")> _
    <XmlElementPath(LanguagesXmlPath)> _
    <CustomEnumProvider("GetSelectedLanguages", False, True)> _
    Public ReadOnly Property DefaultLanguage() As GenericProperty(Of String)
        Get
            Return CType(Me.Properties("DefaultLanguage"), GenericProperty(Of String))
        End Get
    End Property

    ''' <summary>
    ''' The cap is assigned at run time from the count of all language files, and OnLanguageRemoving
    ''' refuses to remove the last entry.
    ''' </summary>
    <Category(LanguagesCategory)> _
    <DisplayName("Available languages")> _
    <XmlElementPath(LanguagesXmlPath)> _
    <[Shared].Properties.XmlElementName("")> _
    <ManageableCollection(True)> _
    <CollectionValidationMode(CollectionValidationMode.ShowEdit)> _
    Public ReadOnly Property Languages() As GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo))
        Get
            Return CType(Me.Properties("Languages"), GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo)))
        End Get
    End Property
    #End Region

    ' This constructor is used to create the resource and set the properties
    Public Sub New(ByVal index As Integer)
        MyBase.New(index)
    End Sub

    ' This constructor is used for serialization purposes.
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Registers every backing property with its default, seeds one main line and the default
    ''' languages, attaches collection handlers, then calls Save; Save runs InternalSave, so the
    ''' default image also becomes the first backup.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' The property name strings here must match those used by the getters.
        Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo))(Me, "MainScreenLines", New ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo)))
        Properties.Add(New GenericProperty(Of LcdScreenAboutPageDisplayStyle)(Me, "AboutScreenStyle"))
        Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo))(Me, "AboutScreenLines", New ObjectPropertyContainerCollection(Of LcdScreenTextLineInfo)))
        ' Starts from DefaultAboutImage, which returns OdmInfo.CompanyLogo.
        Properties.Add(New GenericProperty(Of Bitmap)(Me, "AboutImage", DefaultAboutImage))
        Properties.Add(New GenericProperty(Of Integer)(Me, "AboutImagePadding", 0))
        Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenUserInfo))(Me, "Users", New ObjectPropertyContainerCollection(Of LcdScreenUserInfo)))
        Properties.Add(New GenericProperty(Of String)(Me, "DefaultLanguage", "English"))
        Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo))(Me, "Languages", New ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo)))
        Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of LcdScreenFavoriteGroupInfo))(Me, "FavoritesGroups", New ObjectPropertyContainerCollection(Of LcdScreenFavoriteGroupInfo)))

        ' One starting main line built from OdmInfo.CompanyName, leaving room for one more under
        ' MaxMainScreenLines.
        MainScreenLines.Value.Add(New LcdScreenTextLineInfo(OdmInfo.CompanyName, False))

        ' One entry per default language file, keyed by its display name.
        For Each language As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.DefaultLanguageFiles
            Languages.Value.Add(New LcdScreenLanguageInfo(language.DisplayName, True))
        Next
        ' The cap counts AllLanguageFiles, not only the defaults, so the collection can grow past
        ' the seeded entries up to that number.
        SetLanguagesCollectionMaxCount()

        ' Registration happens after seeding, so neither the duplicate check in OnLanguageAdding
        ' nor the refresh in OnLanguageAdded runs for the default entries.
        RegisterLanguageCollection(Languages.Value)
        RegisterUsersCollection(Users.Value)

        'Initialization completed, save properties to setup operational flags
        Save()
    End Sub

    ''' <summary>
    ''' Base validation runs first, then each language's own ValidateConfiguration in collection
    ''' order.
    ''' </summary>
    Public Overrides Sub ValidateConfiguration(ByVal platform As Model.Platforms.Platform)
        MyBase.ValidateConfiguration(platform)
        For Each language As LcdScreenLanguageInfo In Languages.Value
            language.ValidateConfiguration()
        Next
    End Sub

    ''' <summary>
    ''' The FavoritesGroupsSecurity entry is added only when at least one user exists; with zero
    ''' users no security document is written.
    ''' </summary>
    Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        If Users.Value.Count > 0 Then
            info.AddValue("FavoritesGroupsSecurity", New OuterableObject("Info\FavoritesGroupsSecurity.xml", GetFavoritesGroupsSecurityXml()))
        End If
    End Sub

    ''' <summary>
    ''' Builds an indented document shaped as FavoritesGroupsSecurity containing Users with one User
    ''' element each, then Groups with one Group element each. User attribute names come from each
    ''' property's Name, so renaming those properties changes the output. Group Read and ReadWrite
    ''' values are the descriptions of LcdUserAccessRight members.
    ''' </summary>
    Private Function GetFavoritesGroupsSecurityXml() As String
        Using writer As New StringWriter()
            Using xmlWriter As New XmlTextWriter(writer)
                xmlWriter.Formatting = Formatting.Indented
                xmlWriter.WriteStartElement("FavoritesGroupsSecurity")
                xmlWriter.WriteStartElement("Users")
                For Each user As LcdScreenUserInfo In Users.Value
                    xmlWriter.WriteStartElement("User")
                    xmlWriter.WriteAttributeString(user.Name.Name, user.Name.Value)
                    xmlWriter.WriteAttributeString(user.AccessRight.Name, user.AccessRight.Value)
                    xmlWriter.WriteAttributeString(user.Password.Name, user.Password.Value)
                    xmlWriter.WriteEndElement()
                Next
                ' Closes Users, then Groups opens as its sibling under the root.
                xmlWriter.WriteEndElement()
                xmlWriter.WriteStartElement("Groups")
                For Each group As LcdScreenFavoriteGroupInfo In FavoritesGroups.Value
                    xmlWriter.WriteStartElement("Group")
                    xmlWriter.WriteAttributeString(group.Name.Name, group.Name.Value)
                    xmlWriter.WriteAttributeString("Read", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), group.ReadOnlyAccess.Value))
                    xmlWriter.WriteAttributeString("ReadWrite", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), group.ReadWriteAccess.Value))
                    xmlWriter.WriteEndElement()
                Next
                ' Closes Groups, then the root element.
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndElement()
            End Using
            ' Read only after the inner Using ends, because disposing the XmlTextWriter flushes
            ' its pending output into the StringWriter.
            Return writer.ToString()
        End Using
    End Function

    ''' <summary>
    ''' AboutImage is written as PNG bytes in an outerable entry under Config\IP\LCD; when the image
    ''' is Nothing nothing is added, which DeserializeProperty treats as no image. Every other
    ''' property uses the base behaviour.
    ''' </summary>
    Protected Overrides Sub SerializeProperty(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
        If prop Is AboutImage Then
            If AboutImage.Value IsNot Nothing Then
                ' Here we make sure that the compressed about image is always the same among all platform
                ' We thus clone the original image into a new one before saving it in the output project file
                Using stream As New MemoryStream
                    Using clonedImage As New Bitmap(AboutImage.Value)
                        clonedImage.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
                        info.AddValue("AboutImage", New OuterableObject("Config\IP\LCD\" & AboutImageName, stream.ToArray()))
                    End Using
                End Using
            End If
        Else
            MyBase.SerializeProperty(prop, info)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors SerializeProperty: for AboutImage the bytes are decoded into a Bitmap, and every
    ''' other property goes to the base.
    ''' </summary>
    Protected Overrides Sub DeserializeProperty(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
        If prop Is AboutImage Then
            Using stream As New MemoryStream
                Dim rawImage As Byte() = Nothing
                SerializationTools.TryGetElementInSerializationInfo(info, "AboutImage", rawImage)
                ' Covers both a missing entry and an empty array; in either case the property
                ' keeps its current value.
                If rawImage IsNot Nothing AndAlso rawImage.Length > 0 Then
                    stream.Write(rawImage, 0, rawImage.Length)
                    ' Rewinds after writing so FromStream decodes from the first byte.
                    stream.Position = 0
                    Try
                        AboutImage.Value = CType(Bitmap.FromStream(stream), Bitmap)
                        ' Taking a backup straight after loading makes a later Cancel restore the
                        ' loaded image and clears the changed flag.
                        BackupAboutImage()
                    Catch ex As Exception
                        ' Invalid bytes are only logged as a warning, so the project still loads
                        ' and the image keeps its earlier value.
                        ErrorManager.LogMessage("Unable to load the LCD about image from the project. The data is invalid.", "LCD Image File Loading Error", MessageSeverity.Warning)
                    End Try
                End If
            End Using
        Else
            MyBase.DeserializeProperty(prop, info)
        End If
    End Sub

    ''' <summary>
    ''' Runs only after deserialization completes and only when a project is attached: subscribes to
    ''' the project's favorites events, adds missing local groups, reorders them to the project's
    ''' order and re-applies the language cap.
    ''' </summary>
    Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
        MyBase.OnDeserializationProcessCompleted(context)
        If Project IsNot Nothing Then
            AddHandler Project.ResourceManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
            AddHandler Project.ResourceManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
            AddHandler Project.ResourceManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved
            ' Sync runs before sort so newly added entries, appended at the end, are also moved to
            ' their project index.
            SynchronizeFavoritesGroups()
            SortFavoritesGroups()
            SetLanguagesCollectionMaxCount()
        End If
    End Sub

    ''' <summary>
    ''' Moves the three favorites subscriptions from the old manager to the new one, so a detached
    ''' manager no longer reaches this resource, then adds any missing groups from the new manager;
    ''' no reordering happens on this path.
    ''' </summary>
    Protected Overrides Sub OnResourceManagerChanged(ByVal oldManager As ResourceManager, ByVal newManager As ResourceManager)
        MyBase.OnResourceManagerChanged(oldManager, newManager)
        If oldManager IsNot Nothing Then ' Unregister favorites change events
            RemoveHandler oldManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
            RemoveHandler oldManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
            RemoveHandler oldManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved
        End If

        If newManager IsNot Nothing Then ' Register favorites change events to keep groups synchronized
            AddHandler newManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
            AddHandler newManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
            AddHandler newManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved
            SynchronizeFavoritesGroups()
        End If
    End Sub

    ''' <summary>
    ''' When the Users or Languages collection object itself is replaced, handlers and delegates
    ''' move from the old instance to the new one. The base handler is called at the end in every
    ''' case.
    ''' </summary>
    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As Braretix.Gpl.Model.Configuration.ResourcePropertyChangedEventArgs)
        If e.RootEvent.Property Is Users AndAlso e.RootEvent.ValueChanged Then
            If e.RootEvent.OldValue IsNot Nothing Then
                UnregisterUsersCollection(CType(e.RootEvent.OldValue, ObjectPropertyContainerCollection(Of LcdScreenUserInfo)))
            End If

            If e.RootEvent.NewValue IsNot Nothing Then
                RegisterUsersCollection(CType(e.RootEvent.NewValue, ObjectPropertyContainerCollection(Of LcdScreenUserInfo)))
            End If
        End If

        If e.RootEvent.Property Is Languages AndAlso e.RootEvent.ValueChanged Then
            If e.RootEvent.OldValue IsNot Nothing Then
                UnregisterLanguageCollection(CType(e.RootEvent.OldValue, ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo)))
            End If

            If e.RootEvent.NewValue IsNot Nothing Then
                RegisterLanguageCollection(CType(e.RootEvent.NewValue, ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo)))
            End If
        End If

        ' The guard stops the refresh notifications raised below, or by the collection handlers,
        ' from re-entering this branch while it is already running.
        If (Not m_ManualChange AndAlso e.RootEvent.ValueChanged) Then
            Try
                m_ManualChange = True
                If e.Property Is AboutScreenStyle Then
                    ' Padding is designer-operational for every style except TextLeftImageRight;
                    ' switching to that style disables it.
                    AboutImagePadding.AddAttribute(New OperationalAttribute(AboutScreenStyle.Value <> LcdScreenAboutPageDisplayStyle.TextLeftImageRight, PropertyOperationState.Designer))
                    ' For every style except ImageAndText the about lines become operational and
                    ' XML visible; switching back to ImageAndText hides them again.
                    AboutScreenLines.AddAttribute(New OperationalAttribute(AboutScreenStyle.Value <> LcdScreenAboutPageDisplayStyle.ImageAndText, PropertyOperationState.Validity))
                    AboutScreenLines.AddAttribute(New XmlVisibleAttribute(AboutScreenStyle.Value <> LcdScreenAboutPageDisplayStyle.ImageAndText))
                ElseIf e.Property Is Languages Then
                    ' A changed language list alters both the default-language choices and the
                    ' choices each language entry may pick.
                    RefreshDefaultLanguages()
                    RefreshAvailableLanguages()
                ElseIf e.Property Is Users Then
                    RefreshAvailableUsers()
                ElseIf e.Property Is AboutImage Then
                    ' Recorded because HasChanged ORs this flag with the base result.
                    m_AboutImageChanged = True
                End If
            Finally
                m_ManualChange = False
            End Try
        End If
        MyBase.OnResourcePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Adds, after the base entries, one generated file per language and, unless the style is
    ''' TextLeftImageRight, one encoded about image, provided an image is set.
    ''' </summary>
    Protected Overrides Function BuildDeviceFileEntries() As System.Collections.Generic.List(Of Braretix.Gpl.Model.Platforms.IP.IDeviceFileEntry)
        Dim result As List(Of IDeviceFileEntry) = MyBase.BuildDeviceFileEntries()

        For Each language As LcdScreenLanguageInfo In Languages.Value
            result.Add(CreateDeviceFileEntryForLanguage(language))
        Next

        If AboutImage.Value IsNot Nothing AndAlso AboutScreenStyle.Value <> LcdScreenAboutPageDisplayStyle.TextLeftImageRight Then
            result.Add(CreateDeviceFileEntryForAboutImage())
        End If

        Return result
    End Function

    ''' <summary>
    ''' Places the language file in the directory of this resource's own device file and converts
    ''' backslashes to slashes; for example a resource file a\b\res.bin and a language file fr.xml
    ''' give a/b/fr.xml. The content is the UTF-8 bytes of the XML built from the display name and
    ''' LanguageFilters.
    ''' </summary>
    Protected Overridable Function CreateDeviceFileEntryForLanguage(ByVal language As LcdScreenLanguageInfo) As IDeviceFileEntry
        Dim useUpdateFile As Boolean = False
        Dim filePath As String = Path.Combine(Path.GetDirectoryName(GetResourceDeviceFilePath(DirectCast(DevicePlatform, IPPlatform), Me, useUpdateFile)), language.LanguageFile.Value).Replace("\", "/")
        If String.IsNullOrEmpty(filePath) = False Then
            Dim stream As New MemoryStream
            Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(LcdScreenLanguageHelper.GetLcdScreenLanguageXmlContent(language.DisplayName.Value, LanguageFilters))
            stream.Write(buffer, 0, buffer.Length)
            Return New DeviceFileEntry(filePath, stream, False, Me)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes the encoder preview rather than the raw image, so the device file matches the size
    ''' chosen for the current style; it is saved as PNG next to the resource's device file.
    ''' </summary>
    Protected Overridable Function CreateDeviceFileEntryForAboutImage() As IDeviceFileEntry
        Dim useUpdateFile As Boolean = False
        Dim filePath As String = Path.Combine(Path.GetDirectoryName(GetResourceDeviceFilePath(DirectCast(DevicePlatform, IPPlatform), Me, useUpdateFile)), AboutImageName).Replace("\", "/")
        Dim stream As New MemoryStream
        ' Both the preview and its clone are disposed once saved; only the PNG bytes remain in the
        ' stream.
        Using previewImage As Bitmap = GetAboutImagePreview()
            Using clonedImage As New Bitmap(previewImage)
                clonedImage.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End Using
        Return New DeviceFileEntry(filePath, stream, False, Me)
    End Function

    ''' <summary>
    ''' Prepares this configuration for a target project, then copies it into that project's LCD
    ''' resource when allowed. The result carries the target resource and whether it was
    ''' overwritten.
    ''' </summary>
    Public Function InsertIntoProject(ByVal placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, ByVal prj As Project, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
        ' Favorites entries whose group name does not exist in the target project are collected
        ' here and removed in a second loop, so the collection is not altered while being
        ' enumerated.
        Dim favoritesGroupToRemove As New List(Of LcdScreenFavoriteGroupInfo)
        For Each favoritesGroup As LcdScreenFavoriteGroupInfo In Me.FavoritesGroups.Value
            If prj.ResourceManager.Favorites.Groups.Item(favoritesGroup.Name.Value) Is Nothing Then
                favoritesGroupToRemove.Add(favoritesGroup)
            End If
        Next
        For Each favoritesGroupInfo As LcdScreenFavoriteGroupInfo In favoritesGroupToRemove
            Me.FavoritesGroups.Value.Remove(favoritesGroupInfo)
        Next
        ' Reorders the remaining entries to the target project's group order, not this resource's
        ' own project.
        SortFavoritesGroups(prj)

        ' Both the existence lookup and the creation use index 0.
        Dim lcdScreenInProject As ResourceUsageInfo = prj.ResourceManager.GetResourceInfo(GetType(IPLcdScreenResource), 0)
        Dim isNewResource As Boolean = lcdScreenInProject Is Nothing
        Dim resource As IPLcdScreenResource = DirectCast(prj.ResourceManager.CreateInactiveResource(GetType(IPLcdScreenResource), 0), IPLcdScreenResource)
        Dim changed As Boolean = False
        If resource IsNot Nothing Then
            ' The copy happens only when overwriting is requested or the project had no LCD
            ' resource yet; incoming bindings on the target are disposed before CopyTo overwrites
            ' it.
            If overrideConfiguration OrElse isNewResource Then
                ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(resource, True)
                Me.CopyTo(resource)
                changed = True
            End If
        End If

        ' changed stays False when an existing resource is kept, or when no resource could be
        ' created.
        Return New CustomProjectResourceInsertionResult(resource, changed)
    End Function

    #Region "About Image Preview"
    ''' <summary>
    ''' Re-entrancy guard shared by OnResourcePropertyChanged and the collection handlers; each sets
    ''' it inside Try and clears it in Finally. As a NonSerialized field it starts False after
    ''' deserialization.
    ''' </summary>
    <NonSerialized> _
    Private m_ManualChange As Boolean
    Public Shared ReadOnly Property DefaultAboutImage As Bitmap
        Get
            Return OdmInfo.CompanyLogo
        End Get
    End Property

    ''' <summary>
    ''' Classic style targets 200x180 and every other style 400x180, with padding from
    ''' AboutImagePadding. The returned bitmap leaves the encoder's Using block, and its caller
    ''' disposes it, as CreateDeviceFileEntryForAboutImage does.
    ''' </summary>
    Public Function GetAboutImagePreview() As Bitmap
        Using encoder As New LcdImageEncoder(Me.AboutImage.Value)
            encoder.ImagePadding = Me.AboutImagePadding.Value
            If AboutScreenStyle.Value = LcdScreenAboutPageDisplayStyle.Classic Then
                encoder.TargetImageSize = New Size(200, 180)
            Else
                encoder.TargetImageSize = New Size(400, 180)
            End If
            Return encoder.GetPreferredImage(True)
        End Using
    End Function
    #End Region

    #Region "Users"
    ''' <summary>
    ''' Subscribes to insert and remove, and attaches both delegates to users already present; later
    ''' additions receive them in OnUserAdded.
    ''' </summary>
    Private Sub RegisterUsersCollection(ByVal usersCollection As ObjectPropertyContainerCollection(Of LcdScreenUserInfo))
        AddHandler usersCollection.Inserted, AddressOf OnUserAdded
        AddHandler usersCollection.Removed, AddressOf OnUserRemoved
        For Each user As LcdScreenUserInfo In usersCollection
            user.UsernameFilterDelegate = AddressOf OnFilterUsername
            user.PasswordValidatorDelegate = AddressOf OnValidatePassword
        Next
    End Sub

    ''' <summary>
    ''' Exact reverse of RegisterUsersCollection, used when the Users collection object is replaced.
    ''' </summary>
    Private Sub UnregisterUsersCollection(ByVal usersCollection As ObjectPropertyContainerCollection(Of LcdScreenUserInfo))
        RemoveHandler usersCollection.Inserted, AddressOf OnUserAdded
        RemoveHandler usersCollection.Removed, AddressOf OnUserRemoved
        For Each user As LcdScreenUserInfo In usersCollection
            user.UsernameFilterDelegate = Nothing
            user.PasswordValidatorDelegate = Nothing
        Next
    End Sub

    Private Sub OnUserAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenUserInfo))
        Try
            m_ManualChange = True
            e.Element.UsernameFilterDelegate = AddressOf OnFilterUsername
            e.Element.PasswordValidatorDelegate = AddressOf OnValidatePassword
        Finally
            m_ManualChange = False
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the removed user's delegates, then refreshes the remaining users so the freed
    ''' access right can be offered again.
    ''' </summary>
    Private Sub OnUserRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenUserInfo))
        Try
            m_ManualChange = True
            e.Element.UsernameFilterDelegate = Nothing
            e.Element.PasswordValidatorDelegate = Nothing
            RefreshAvailableUsers()
        Finally
            m_ManualChange = False
        End Try
    End Sub

    ''' <summary>
    ''' Removes from the candidate list every access right held by another user while keeping the
    ''' current user's own, comparing names case-insensitively. Example: users hold A and B;
    ''' filtering for the B user drops A and keeps B.
    ''' </summary>
    Private Sub OnFilterUsername(ByVal allUsernames As List(Of PropertyEnumMember), ByVal currentlySelectedUser As LcdScreenUserInfo)
        Dim usernameToRemove As New List(Of PropertyEnumMember)
        For Each username As PropertyEnumMember In allUsernames
            For Each user As LcdScreenUserInfo In Users.Value
                If Not user.AccessRight.Equals(currentlySelectedUser.AccessRight) AndAlso username.Name.Equals(user.AccessRight.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    usernameToRemove.Add(username)
                End If
            Next
        Next

        ' Removal runs after both loops, so the list is not changed during enumeration.
        For Each item As PropertyEnumMember In usernameToRemove
            allUsernames.Remove(item)
        Next
    End Sub

    ''' <summary>
    ''' Returns the upper-cased password as the value to store, which makes passwords
    ''' case-insensitive. Throws ArgumentException for an empty Programmer password, or when another
    ''' user already has the same password ignoring case. Example: typing abc while another user
    ''' holds ABC throws, and the message carries the case note because upper-casing changed the
    ''' input.
    ''' </summary>
    Private Function OnValidatePassword(ByVal newPassword As String, ByVal currentlySelectedUser As LcdScreenUserInfo) As String
        ' We need to avoid useless comparison when only the first letter change from uppercase to lowercase
        Dim newPasswordUpper As String = newPassword.ToUpperInvariant()
        Dim validationHelp As String = String.Empty
        If String.Equals(newPasswordUpper, newPassword) = False Then
            validationHelp = vbNewLine & "Note that password is not case sensitive."
        End If
        ' Only the Programmer access right requires a non-empty password.
        If String.Equals(currentlySelectedUser.AccessRight.Value, LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Programmer)) AndAlso String.IsNullOrEmpty(newPasswordUpper) Then
            Throw New ArgumentException(String.Format("'{0}' password can't be empty.", LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Programmer)))
        End If

        For Each user As LcdScreenUserInfo In Users.Value
            ' The user being edited is skipped by reference, so keeping one's own password is
            ' allowed.
            If Not user Is currentlySelectedUser AndAlso String.Equals(newPassword, user.Password.Value, StringComparison.InvariantCultureIgnoreCase) Then
                Throw New ArgumentException(String.Format("Password is already in use by '{0}'.{1}", user.AccessRight.Value, validationHelp))
            End If
        Next
        Return newPasswordUpper
    End Function

    ''' <summary>
    ''' Raises a value-changed notification on each AccessRight without altering any value, so
    ''' anything listening can recompute its available choices.
    ''' </summary>
    Private Sub RefreshAvailableUsers()
        For Each user As LcdScreenUserInfo In Users.Value
            user.AccessRight.NotifyValueChanged(user.AccessRight, Nothing)
        Next
    End Sub
    #End Region

    #Region "Favorites Groups"
    ''' <summary>
    ''' Adds a local entry only when no entry has that name yet, but always subscribes to the
    ''' project group's rename event.
    ''' </summary>
    Private Sub OnFavoritesGroupAdded(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Braretix.Gpl.Model.Configuration.FavoriteGroup))
        If FindFavoriteGroupInfo(e.Element.Name.Value) Is Nothing Then
            Me.FavoritesGroups.Value.Add(New LcdScreenFavoriteGroupInfo(e.Element))
            Me.FavoritesGroups.Save()
        End If
        AddHandler e.Element.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
    End Sub

    ''' <summary>
    ''' Looks up the entry by the old name. If an entry with the new name already exists, the
    ''' old-name entry is removed instead of renamed, leaving one entry for that name; otherwise it
    ''' is renamed in place and saved.
    ''' </summary>
    Private Sub OnFavoritesGroupRenamed(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        Dim groupInfoToRename As LcdScreenFavoriteGroupInfo = FindFavoriteGroupInfo(CType(e.OldValue, String))
        ' Sanity checks
        If FindFavoriteGroupInfo(CType(e.NewValue, String)) IsNot Nothing Then
            Me.FavoritesGroups.Value.Remove(groupInfoToRename)
            Me.FavoritesGroups.Save()
            Return
        End If
        groupInfoToRename.Name.Value = CType(e.NewValue, String)
        groupInfoToRename.Save()
    End Sub

    ''' <summary>
    ''' Removes the matching entry when present and always drops the rename subscription for that
    ''' project group.
    ''' </summary>
    Private Sub OnFavoritesGroupRemoved(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Braretix.Gpl.Model.Configuration.FavoriteGroup))
        Dim favoritesGroupToRemove As LcdScreenFavoriteGroupInfo = FindFavoriteGroupInfo(e.Element.Name.Value)
        If favoritesGroupToRemove IsNot Nothing Then
            Me.FavoritesGroups.Value.Remove(favoritesGroupToRemove)
            Me.FavoritesGroups.Save()
        End If
        RemoveHandler e.Element.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
    End Sub

    ''' <summary>
    ''' Applies the same indices locally, so it only mirrors the project's move while both lists
    ''' share one order, as SortFavoritesGroups arranges.
    ''' </summary>
    Private Sub OnFavoritesGroupMoved(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListMoveEventArgs(Of Braretix.Gpl.Model.Configuration.FavoriteGroup))
        Me.FavoritesGroups.Value.MoveItemToIndex(e.CurrentIndex, e.NewIndex)
    End Sub

    ''' <summary>
    ''' Linear search with an exact, case-sensitive name comparison; returns Nothing when no entry
    ''' matches.
    ''' </summary>
    Private Function FindFavoriteGroupInfo(ByVal groupName As String) As LcdScreenFavoriteGroupInfo
        For i As Integer = 0 To FavoritesGroups.Value.Count - 1
            If String.Equals(FavoritesGroups.Value(i).Name.Value, groupName) Then
                Return FavoritesGroups.Value(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds an entry for each project group that has none, in project order; existing entries are
    ''' never removed here. Removing before adding leaves exactly one rename subscription per group,
    ''' even when this runs repeatedly.
    ''' </summary>
    Public Sub SynchronizeFavoritesGroups()
        For Each favoriteGroup As Braretix.Gpl.Model.Configuration.FavoriteGroup In Me.ResourceManager.Favorites.Groups
            If FindFavoriteGroupInfo(favoriteGroup.Name.Value) Is Nothing Then
                Me.FavoritesGroups.Value.Add(New LcdScreenFavoriteGroupInfo(favoriteGroup))
                Me.FavoritesGroups.Save()
            End If
            RemoveHandler favoriteGroup.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
            AddHandler favoriteGroup.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
        Next
    End Sub

    Private Sub SortFavoritesGroups()
        SortFavoritesGroups(Me.Project)
    End Sub

    ''' <summary>
    ''' Walks the project's groups in order and moves each matching local entry to the same index.
    ''' Example: project [A, B] and local [B, A]; at index 0, A moves from 1 to 0, giving [A, B].
    ''' </summary>
    Private Sub SortFavoritesGroups(ByVal prj As Project)
        Dim favoriteGroupCollection As FavoriteGroupCollection = prj.ResourceManager.Favorites.Groups
        For i As Integer = 0 To favoriteGroupCollection.Count - 1
            Dim favoriteGroup As Braretix.Gpl.Model.Configuration.FavoriteGroup = favoriteGroupCollection.Item(i)
            Dim favoritesInfo As LcdScreenFavoriteGroupInfo = FindFavoriteGroupInfo(favoriteGroup.Name.Value)
            If favoritesInfo IsNot Nothing Then
                Me.FavoritesGroups.Value.MoveItemToIndex(Me.FavoritesGroups.Value.IndexOf(favoritesInfo), i)
                Me.FavoritesGroups.Save()
            End If
        Next
    End Sub
    #End Region

    #Region "Language"
    ''' <summary>
    ''' Attaches the four collection handlers and sets the filter delegate on languages already
    ''' present; new ones get it in OnLanguageAdded.
    ''' </summary>
    Private Sub RegisterLanguageCollection(ByVal languageCollection As ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo))
        AddHandler languageCollection.Inserting, AddressOf OnLanguageAdding
        AddHandler languageCollection.Inserted, AddressOf OnLanguageAdded
        AddHandler languageCollection.Removed, AddressOf OnLanguageRemoved
        AddHandler languageCollection.Removing, AddressOf OnLanguageRemoving
        For Each language As LcdScreenLanguageInfo In languageCollection
            language.LanguagesFilterDelegate = AddressOf OnFilterLanguages
        Next
    End Sub

    ''' <summary>
    ''' Exact reverse of RegisterLanguageCollection, used when the Languages collection object is
    ''' replaced.
    ''' </summary>
    Private Sub UnregisterLanguageCollection(ByVal languageCollection As ObjectPropertyContainerCollection(Of LcdScreenLanguageInfo))
        RemoveHandler languageCollection.Inserting, AddressOf OnLanguageAdding
        RemoveHandler languageCollection.Inserted, AddressOf OnLanguageAdded
        RemoveHandler languageCollection.Removed, AddressOf OnLanguageRemoved
        RemoveHandler languageCollection.Removing, AddressOf OnLanguageRemoving
        For Each language As LcdScreenLanguageInfo In languageCollection
            language.LanguagesFilterDelegate = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Skipped during deserialization so loaded entries are accepted as they are; otherwise cancels
    ''' an insert whose Name matches an existing entry ignoring case.
    ''' </summary>
    Private Sub OnLanguageAdding(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of LcdScreenLanguageInfo))
        If InDeserializationProcess Then Exit Sub
        Try
            m_ManualChange = True
            For Each language As LcdScreenLanguageInfo In Languages.Value
                If String.Equals(language.Name.Value, e.Element.Name.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Returning inside Try still runs Finally, so the guard is cleared.
                    e.Cancel = True
                    Return
                End If
            Next
        Finally
            m_ManualChange = False
        End Try
    End Sub

    ''' <summary>
    ''' New entries get the filter delegate, and the default-language choices are refreshed to
    ''' include them.
    ''' </summary>
    Private Sub OnLanguageAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenLanguageInfo))
        Try
            m_ManualChange = True
            e.Element.LanguagesFilterDelegate = AddressOf OnFilterLanguages
            RefreshDefaultLanguages()
        Finally
            m_ManualChange = False
        End Try
    End Sub

    ''' <summary>
    ''' Outside deserialization, refuses any removal that would leave the list empty; with a count
    ''' of 1 the removal is cancelled.
    ''' </summary>
    Private Sub OnLanguageRemoving(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of LcdScreenLanguageInfo))
        If InDeserializationProcess Then Exit Sub
        Try
            m_ManualChange = True
            If Me.Languages.Value.Count <= 1 Then
                e.Cancel = True
            End If
        Finally
            m_ManualChange = False
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes both the default-language choices and every entry's choices, so the removed
    ''' language can be picked again.
    ''' </summary>
    Private Sub OnLanguageRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenLanguageInfo))
        Try
            m_ManualChange = True
            e.Element.LanguagesFilterDelegate = Nothing
            RefreshDefaultLanguages()
            RefreshAvailableLanguages()
        Finally
            m_ManualChange = False
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as OnFilterUsername, using DisplayName: removes languages already chosen by
    ''' other entries while keeping the current entry's own.
    ''' </summary>
    Private Sub OnFilterLanguages(ByVal allLanguages As List(Of PropertyEnumMember), ByVal currentlySelectedLanguage As LcdScreenLanguageInfo)
        Dim languageToRemove As New List(Of PropertyEnumMember)
        For Each language As PropertyEnumMember In allLanguages
            For Each lcdLanguage As LcdScreenLanguageInfo In Languages.Value
                If Not lcdLanguage.DisplayName.Equals(currentlySelectedLanguage.DisplayName) AndAlso language.Name.Equals(lcdLanguage.DisplayName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    languageToRemove.Add(language)
                End If
            Next
        Next

        For Each item As PropertyEnumMember In languageToRemove
            allLanguages.Remove(item)
        Next
    End Sub

    ''' <summary>
    ''' Feeds the DefaultLanguage choices through the CustomEnumProvider attribute. Empty display
    ''' names are skipped and the index counts only added entries, so [English, empty, French] gives
    ''' 0 English and 1 French.
    ''' </summary>
    Protected Function GetSelectedLanguages() As List(Of PropertyEnumMember)
        Dim result As New List(Of PropertyEnumMember)
        Dim languageIndex As Integer = 0
        For Each language As LcdScreenLanguageInfo In Me.Languages.Value
            If Not String.IsNullOrEmpty(language.DisplayName.Value) Then
                result.Add(New PropertyEnumMember(languageIndex, language.DisplayName.Value))
                languageIndex += 1
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes the cap onto the ManageableCollection attribute instance obtained from the Languages
    ''' property.
    ''' </summary>
    Private Sub SetLanguagesCollectionMaxCount()
        Languages.GetAttribute(Of ManageableCollectionAttribute)(True).MaxCount = LcdScreenLanguageHelper.AllLanguageFiles.Count
    End Sub

    ''' <summary>
    ''' A single fixed filter passed to the language XML generator for every language file.
    ''' </summary>
    Protected Function LanguageFilters() As String()
        Return New String() {"bacnetip"}
    End Function

    ''' <summary>
    ''' Re-raises DefaultLanguage's change notification without altering its value, so its choice
    ''' list is rebuilt.
    ''' </summary>
    Private Sub RefreshDefaultLanguages()
        Me.DefaultLanguage.NotifyValueChanged(Me.DefaultLanguage, Nothing)
    End Sub

    Private Sub RefreshAvailableLanguages()
        For Each language As LcdScreenLanguageInfo In Me.Languages.Value
            language.DisplayName.NotifyValueChanged(language.DisplayName, Nothing)
        Next
    End Sub
    #End Region

    ''' <summary>
    ''' After the base save, the current image becomes the new restore point and the changed flag is
    ''' cleared.
    ''' </summary>
    Protected Overrides Sub InternalSave()
        MyBase.InternalSave()
        BackupAboutImage()
    End Sub

    ''' <summary>
    ''' After the base cancel, the current image is disposed and replaced by a clone of the backup.
    ''' </summary>
    Protected Overrides Sub InternalCancel()
        MyBase.InternalCancel()
        RestoreAboutImage()
    End Sub

    Public Overrides Function HasChanged() As Boolean
        Return m_AboutImageChanged OrElse MyBase.HasChanged()
    End Function

    ''' <summary>
    ''' Restore point for AboutImage, rebuilt by BackupAboutImage at construction, load and save
    ''' rather than serialized.
    ''' </summary>
    <NonSerialized> _
    Private m_AboutImageBackup As Bitmap
    <NonSerialized> _
    Private m_AboutImageChanged As Boolean

    ''' <summary>
    ''' Disposes the previous backup before storing a clone of the current image, so later edits to
    ''' the live bitmap do not alter the restore point; a Nothing image gives a Nothing backup.
    ''' </summary>
    Private Sub BackupAboutImage()
        m_AboutImageBackup?.Dispose()
        m_AboutImageBackup = CType(AboutImage.Value?.Clone, Bitmap)
        m_AboutImageChanged = False
    End Sub

    ''' <summary>
    ''' Restores a clone rather than the backup itself, so the backup survives this call and can
    ''' serve later cancels.
    ''' </summary>
    Private Sub RestoreAboutImage()
        AboutImage.Value?.Dispose()
        AboutImage.Value = CType(m_AboutImageBackup?.Clone, Bitmap)
        m_AboutImageChanged = False
    End Sub
End Class
End Namespace
