Namespace Configuration


  ''' <summary>
  ''' Provides utility methods and facilities to manage configurations.
  ''' </summary>
  Public NotInheritable Class ConfigurationTools

#Region "Private Fields"

    ''' <summary>
    ''' Stores the current configuration information (coming from the user.config and/or the application .config file).
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _ApplicationConfiguration As System.Configuration.Configuration

    ''' <summary>
    ''' WithEvents lets the Handles clause on _FileWatcher_Changed attach to whatever instance is
    ''' assigned here, so a watcher created later is wired without AddHandler.
    ''' </summary>
    Private Shared WithEvents _AppFileWatcher As IO.FileSystemWatcher
    Private Shared WithEvents _UserFileWatcher As IO.FileSystemWatcher

    ''' <summary>
    ''' Defines a lock for thread-safety access on the configuration.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _ConfigurationLock As New Object

    Private Shared _Log As NLog.Logger = NLog.LogManager.GetLogger("Configuration")

#End Region

#Region "Construction"

    ''' <summary>
    ''' Hides the default constructor by making it private.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
    End Sub

#End Region

#Region "Public Methods"

#Region "Configuration Loading"


    ''' <summary>
    ''' Load the Current Location of User.config, exe.config fileS, combine them and save in object.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>For .NET 4.0 or higher based, configuration manager in .NET 4.0 release was able to load all configuration files from roaming and
    ''' local locations without the need to call MergeFile method in configuration manager.
    ''' </remarks>
    Public Shared Function GetApplicationConfiguration() As System.Configuration.Configuration
      ' The lock is re-entrant for the same thread, so GetSection and SaveConfiguration can call
      ' this while already holding it.
      SyncLock _ConfigurationLock

        ' The cached object is reused until it is reset to Nothing by a failed save or a file
        ' change.
        If _ApplicationConfiguration IsNot Nothing Then
          Return _ApplicationConfiguration
        End If

        Dim fileMap As New System.Configuration.ExeConfigurationFileMap()
        fileMap.ExeConfigFilename = GetExeConfigFilename()
        fileMap.RoamingUserConfigFilename = GetRoamingUserConfigFilename()

        Try
          ' PerUserRoaming merges the exe .config with the roaming user file, and saving writes
          ' the user-level changes to that user file.
          _ApplicationConfiguration = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(fileMap, System.Configuration.ConfigurationUserLevel.PerUserRoaming)
        Catch ex As Exception
          ' Probably a bad configuration file. Moves it.
          Runtime.ErrorManager.LogError(ex)
          ' An unreadable user file is renamed to "User.config.bad", replacing any earlier copy,
          ' and the configuration is reopened without it. If the second open also fails, the
          ' exception is passed to the caller.
          If IO.File.Exists(fileMap.RoamingUserConfigFilename & ".bad") Then
            IO.File.Delete(fileMap.RoamingUserConfigFilename & ".bad")
          End If
          If IO.File.Exists(fileMap.RoamingUserConfigFilename) Then
            IO.File.Move(fileMap.RoamingUserConfigFilename, fileMap.RoamingUserConfigFilename & ".bad")
          End If
          _ApplicationConfiguration = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(fileMap, System.Configuration.ConfigurationUserLevel.PerUserRoaming)
        End Try

        ' This only creates watchers that are still missing, so calling it on every load adds no
        ' duplicates.
        CreateWatchers()

        Return _ApplicationConfiguration
      End SyncLock
    End Function

    Private Shared Function GetExeConfigFilename() As String
      ' The runtime reports the full path of the application .config file.
      Return AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
    End Function

#Region "Functions for Retrieving the the Path of user.config  in XP  and Windows7 systems"
    ''' <summary>
    ''' Retrieve the Path of Current User's roaming user config file (user.config) starting from Application data folder path
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function GetRoamingUserConfigFilename() As String
      Dim configFilename As String

      ' Application data
      configFilename = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Runtime.ApplicationInformation.CompanyName)
      ' The result is ApplicationData\CompanyName\ApplicationName\User.config. The watcher in
      ' CreateWatchers filters on the same "User.config" name.
      configFilename = IO.Path.Combine(configFilename, Runtime.ApplicationInformation.ApplicationName)

      configFilename = IO.Path.Combine(configFilename, "User.config")

      Return configFilename
    End Function


#End Region
#End Region
#Region "Section Handling"
    ''' <summary>
    ''' Retrieve the Configuration Section of specified type
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSection(Of T As System.Configuration.ConfigurationSection)() As T
      ' This overload always creates any missing groups and the section.
      Return DirectCast(GetSection(GetType(T), True), T)
    End Function

    ''' <summary>
    ''' Retrieve a Configuration section of the specified type, if it doesn't exist, automatically create and add it to the configuration, based on section path.
    ''' </summary>
    ''' <typeparam name="T">The type of the ConfigurationSection.</typeparam>
    ''' <param name="autoCreate"></param>
    ''' <returns></returns>
    ''' <remarks>
    '''  ConfigurationSections have no fixed properties of their own so the only way to
    ''' determine the section name is via the ConfigurationSectionNameAttribute.</remarks>
    Public Shared Function GetSection(Of T As System.Configuration.ConfigurationSection)(ByVal autoCreate As Boolean) As T
      Return DirectCast(GetSection(GetType(T), autoCreate), T)
    End Function

    ''' <summary>
    ''' Retrieve the Configuration section of the specified type, if it doesn't exist, automatically create and add it to the configuration.
    ''' </summary>
    ''' <param name="sectionType">The type of the ConfigurationSection to retrieve/create.</param>
    ''' <returns>The configuration section instance.</returns>
    ''' <remarks>ConfigurationSections have no fixed properties of their own so the only way to
    '''  ''' determine the section name is via the ConfigurationSectionNameAttribute.</remarks>
    Public Shared Function GetSection(ByVal sectionType As Type) As System.Configuration.ConfigurationSection
      Return GetSection(sectionType, True)
    End Function

    ''' <summary>
    ''' Retrieve the Configuration Section of the specified type, if it doesn't exist, automatically create and add it to the configuration.
    ''' </summary>
    ''' <param name="sectionType">The Type of the ConfigurationSection to retrieve/create.</param>
    ''' <param name="autoCreate"></param>
    ''' <returns>The configuration section instance.</returns>
    ''' <remarks> ConfigurationSections have no fixed properties of their own so the only way to
    ''' determine the section name is via the ConfigurationSectionNameAttribute.</remarks>
    Public Shared Function GetSection(ByVal sectionType As Type, ByVal autoCreate As Boolean) As System.Configuration.ConfigurationSection
      SyncLock _ConfigurationLock
        Dim attributes() As Object
        ' With inherit set to True, an attribute declared on a base class also counts.
        attributes = sectionType.GetCustomAttributes(GetType(ConfigurationSectionNameAttribute), True)
        If attributes.Length = 0 Then
          Throw New ArgumentException(String.Concat("The configuration section type '", sectionType.ToString(), _
          "' must have a valid ConfigurationSectionNameAttribute defined on it."))
        End If

        ' Obtain the section name path from the section name attribute.
        Dim sectionNamePath As String = DirectCast(attributes(0), ConfigurationSectionNameAttribute).SectionNamePath
        Dim separator() As Char = {"/"c}
        ' "a/b/c" gives groups a and b and section c. Empty entries are dropped, so "/a//b/" gives
        ' group a and section b.
        Dim tokens() As String = sectionNamePath.Split(separator, StringSplitOptions.RemoveEmptyEntries)
        ' A path that is empty or made only of slashes ends up here.
        If tokens.Length = 0 Then
          Throw New ArgumentException(String.Concat("The configuration section type '", sectionType.ToString(), _
          "' must have a valid ConfigurationSectionNameAttribute defined on it."))
        End If

        Dim group As System.Configuration.ConfigurationSectionGroup = Nothing
        Dim i As Integer
        ' Every token except the last is a group, so a single-token path leaves group Nothing and
        ' the section is looked up at the top level.
        For i = 0 To tokens.Length - 2
          group = GetSectionGroup(group, tokens(i), autoCreate)
          ' This is only reached when autoCreate is False and a group is absent.
          If group Is Nothing Then
            Return Nothing
          End If
        Next i

        Return GetSection(group, tokens(tokens.Length - 1), sectionType, autoCreate)
      End SyncLock
    End Function

    ''' <summary>
    ''' A group of Nothing means the top level of the configuration. An auto-created section holds
    ''' default values, and sectionType needs a public parameterless constructor.
    ''' </summary>
    Private Shared Function GetSection(ByVal group As System.Configuration.ConfigurationSectionGroup, ByVal sectionName As String, ByVal sectionType As Type, ByVal autoCreate As Boolean) As System.Configuration.ConfigurationSection
      Dim section As System.Configuration.ConfigurationSection
      If group Is Nothing Then
        section = GetApplicationConfiguration().Sections(sectionName)
      Else
        section = group.Sections(sectionName)
      End If

      If autoCreate AndAlso section Is Nothing Then
        section = DirectCast(Activator.CreateInstance(sectionType), System.Configuration.ConfigurationSection)
        If group Is Nothing Then
          GetApplicationConfiguration().Sections.Add(sectionName, section)
        Else
          group.Sections.Add(sectionName, section)
        End If
      End If

      Return section
    End Function

    ''' <summary>
    ''' New groups are WritableSectionGroup, so they carry a Type that can be written to the file.
    ''' </summary>
    Private Shared Function GetSectionGroup(ByVal parentGroup As System.Configuration.ConfigurationSectionGroup, ByVal groupName As String, ByVal autoCreate As Boolean) As System.Configuration.ConfigurationSectionGroup
      Dim group As System.Configuration.ConfigurationSectionGroup
      If parentGroup Is Nothing Then
        group = GetApplicationConfiguration().SectionGroups(groupName)
      Else
        group = parentGroup.SectionGroups(groupName)
      End If

      If autoCreate AndAlso group Is Nothing Then
        group = New WritableSectionGroup()
        If parentGroup Is Nothing Then
          GetApplicationConfiguration().SectionGroups.Add(groupName, group)
        Else
          parentGroup.SectionGroups.Add(groupName, group)
        End If
      End If

      Return group
    End Function


#End Region
#Region "Configuration Saving"

    ''' <summary>
    ''' Saves the Current Configuration.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub SaveConfiguration()


      SyncLock _ConfigurationLock

        Try

          ' The watchers are paused while saving, so that writing the file does not trigger a
          ' reload of the configuration being saved.
          If _UserFileWatcher IsNot Nothing Then
            _UserFileWatcher.EnableRaisingEvents = False
          End If
          If _AppFileWatcher IsNot Nothing Then
            _AppFileWatcher.EnableRaisingEvents = False
          End If
          ' Modified mode writes only the values that changed since loading.
          GetApplicationConfiguration().Save(System.Configuration.ConfigurationSaveMode.Modified)
          ' This creates any watcher that could not be created at load time, for example because
          ' the user folder did not exist yet.
          CreateWatchers()
        Catch ex As System.Configuration.ConfigurationErrorsException
          ' Maybe the configuration has changed in the meantime, so the cache is dropped and the
          ' next access reloads it.
          _ApplicationConfiguration = Nothing
          Throw
        Finally
          ' The watchers are re-enabled even when the save failed. Exceptions still go to the
          ' caller.
          If _UserFileWatcher IsNot Nothing Then
            _UserFileWatcher.EnableRaisingEvents = True
          End If
          If _AppFileWatcher IsNot Nothing Then
            _AppFileWatcher.EnableRaisingEvents = True
          End If
        End Try
      End SyncLock
    End Sub

#End Region
#Region "Configuration MergeFile"

    ''' <summary>
    ''' This needs a loaded _ApplicationConfiguration. The values in its writable sections are
    ''' copied onto a configuration freshly opened from disk.
    ''' </summary>
    Private Shared Function MergeConfigurationFiles() As System.Configuration.Configuration
      ' Sets a new configuration.
      Dim config As System.Configuration.Configuration = _ApplicationConfiguration
      _ApplicationConfiguration = Nothing
      Dim newConfig As System.Configuration.Configuration = GetApplicationConfiguration()
      ' Merge the new configuration with the old one.
      For Each oldConfigSectionGroup As System.Configuration.ConfigurationSectionGroup In config.SectionGroups
        Dim newConfigSectionGroup As System.Configuration.ConfigurationSectionGroup = newConfig.SectionGroups(oldConfigSectionGroup.Name)
        If newConfigSectionGroup Is Nothing Then
          newConfigSectionGroup = DirectCast(Activator.CreateInstance(oldConfigSectionGroup.GetType()), System.Configuration.ConfigurationSectionGroup)
          newConfig.SectionGroups.Add(oldConfigSectionGroup.Name, newConfigSectionGroup)
        End If

        Dim i As Integer
        For i = 0 To oldConfigSectionGroup.Sections.Count - 1
          MergeConfigurationSections(oldConfigSectionGroup.Sections(i), newConfigSectionGroup.Sections)
        Next i
        For Each oldConfigSection As System.Configuration.ConfigurationSection In oldConfigSectionGroup.Sections
          MergeConfigurationSections(oldConfigSection, newConfigSectionGroup.Sections)
        Next oldConfigSection
      Next oldConfigSectionGroup

      For Each oldConfigSection As System.Configuration.ConfigurationSection In config.Sections
        MergeConfigurationSections(oldConfigSection, newConfig.Sections)
      Next oldConfigSection

      Return newConfig
    End Function

#End Region
#Region "Configuration Section Handling"

    Private Shared Sub MergeConfigurationSections(ByVal oldSection As System.Configuration.ConfigurationSection, ByVal newConfigSectionCollection As System.Configuration.ConfigurationSectionCollection)
      ' Only sections deriving from WritableSection are merged. Every other section keeps the
      ' value read from disk.
      If Not oldSection.GetType().IsSubclassOf(GetType(WritableSection)) Then
        Return
      End If

      Dim newSection As System.Configuration.ConfigurationSection = newConfigSectionCollection(oldSection.SectionInformation.Name)
      If newSection Is Nothing Then
        newSection = DirectCast(Activator.CreateInstance(oldSection.GetType()), System.Configuration.ConfigurationSection)
        newConfigSectionCollection.Add(oldSection.SectionInformation.Name, newSection)
      End If

      ' The old values win only when they hold unsaved changes or the section is absent from the
      ' file. Otherwise the values from disk are kept.
      If IsConfigurationElementModified(oldSection) OrElse Not newSection.ElementInformation.IsPresent Then
        MergeElementInformation(oldSection.ElementInformation, newSection.ElementInformation)
      End If
    End Sub

    Private Shared Sub MergeElementInformation(ByVal oldInformation As System.Configuration.ElementInformation, ByVal newInformation As System.Configuration.ElementInformation)
      For Each oldProperty As System.Configuration.PropertyInformation In oldInformation.Properties
        ' Get property information from the new configuration.
        Dim newProperty As System.Configuration.PropertyInformation = newInformation.Properties(oldProperty.Name)
        ' Collections are merged element by element, matched by key. Every other property is
        ' overwritten with the old value.
        If TypeOf oldProperty.Value Is System.Configuration.ConfigurationElementCollection Then
          ' Get the element collection based on the current property.
          Dim oldCollection As System.Collections.Generic.List(Of System.Configuration.ConfigurationElement) = GetConfigurationCollectionElements(DirectCast(oldProperty.Value, System.Configuration.ConfigurationElementCollection))
          For Each oldElement As System.Configuration.ConfigurationElement In oldCollection
            Dim newElement As System.Configuration.ConfigurationElement = GetNewConfigurationElement(oldElement, DirectCast(newProperty.Value, System.Configuration.ConfigurationElementCollection))
            If IsConfigurationElementModified(oldElement) OrElse Not newElement.ElementInformation.IsPresent Then
              ' The section has been modified or doesn't exist in the new config. Merges it.
              MergeElementInformation(oldElement.ElementInformation, newElement.ElementInformation)
            End If
          Next oldElement
        Else
          newProperty.Value = oldProperty.Value
        End If
      Next oldProperty
    End Sub

    Private Shared Function GetConfigurationCollectionElements(ByVal collection As System.Configuration.ConfigurationElementCollection) As System.Collections.Generic.List(Of System.Configuration.ConfigurationElement)
      ' When Count is 0 the upper bound is -1, so the result is an empty list.
      Dim configElements(collection.Count - 1) As System.Configuration.ConfigurationElement
      collection.CopyTo(configElements, 0)
      Return New System.Collections.Generic.List(Of System.Configuration.ConfigurationElement)(configElements)
    End Function

    Private Shared Function IsConfigurationElementModified(ByVal element As System.Configuration.ConfigurationElement) As Boolean
      ' Get the internal method.
      Dim method As System.Reflection.MethodInfo = GetType(System.Configuration.ConfigurationElement).GetMethod("IsModified", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
      Return CBool(method.Invoke(element, Nothing))
    End Function

    Private Shared Function GetNewConfigurationElement(ByVal oldElement As System.Configuration.ConfigurationElement, ByVal newElementCollection As System.Configuration.ConfigurationElementCollection) As System.Configuration.ConfigurationElement
      Dim keyName As String
      ' Elements are matched by their "key" property, or by "name" when there is no "key". With
      ' neither, there is no match and Nothing is returned.
      If oldElement.ElementInformation.Properties("key") Is Nothing Then
        If oldElement.ElementInformation.Properties("name") Is Nothing Then
          Return Nothing
        Else
          keyName = "name"
        End If
      Else
        keyName = "key"
      End If

      Dim newCollection As System.Collections.Generic.List(Of System.Configuration.ConfigurationElement) = GetConfigurationCollectionElements(newElementCollection)
      Dim newElement As System.Configuration.ConfigurationElement = Nothing
      Dim keyValue As String = oldElement.ElementInformation.Properties(keyName).Value.ToString()
      For Each testedElement As System.Configuration.ConfigurationElement In newCollection
        If testedElement.ElementInformation.Properties(keyName) Is Nothing Then
          Continue For
        End If
        ' The comparison is ordinal and case-sensitive on the ToString text of the key.
        If String.Equals(testedElement.ElementInformation.Properties(keyName).Value.ToString(), keyValue) Then
          newElement = testedElement
          Exit For
        End If
      Next testedElement

      If newElement Is Nothing Then
        ' KeyValueConfigurationElement is built through its key/value constructor. Other types
        ' need a parameterless constructor, and then only the key is set here.
        If TypeOf oldElement Is System.Configuration.KeyValueConfigurationElement Then
          newElement = New System.Configuration.KeyValueConfigurationElement(DirectCast(oldElement, System.Configuration.KeyValueConfigurationElement).Key, DirectCast(oldElement, System.Configuration.KeyValueConfigurationElement).Value)
        Else
          newElement = DirectCast(Activator.CreateInstance(oldElement.GetType()), System.Configuration.ConfigurationElement)
          newElement.ElementInformation.Properties(keyName).Value = keyValue
        End If

        ' BaseAdd is protected, so it is invoked through reflection, using the overload that takes
        ' only the element.
        Dim baseAddMethod As System.Reflection.MethodInfo = GetType(System.Configuration.ConfigurationElementCollection).GetMethod("BaseAdd", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(System.Configuration.ConfigurationElement)}, Nothing)
        baseAddMethod.Invoke(newElementCollection, New Object() {newElement})
      End If

      Return newElement
    End Function


    Private Shared Sub CreateWatchers()

      Dim fileWatchDir = IO.Path.GetDirectoryName(GetRoamingUserConfigFilename())
      ' If the folder does not exist yet, no watcher is made now. It is attempted again on the
      ' next load or save.
      If _UserFileWatcher Is Nothing AndAlso IO.Directory.Exists(fileWatchDir) Then
        Try
          _UserFileWatcher = New System.IO.FileSystemWatcher(fileWatchDir, "User.config")
          _UserFileWatcher.EnableRaisingEvents = True

          ' LastWrite covers changes, and FileName covers the file being created or deleted.
          _UserFileWatcher.NotifyFilter = IO.NotifyFilters.LastWrite Or IO.NotifyFilters.FileName
        Catch ex As Exception
          ' A failure only leaves the watcher Nothing, so the file is simply not watched.
          _Log.Log(NLog.LogLevel.Info, "Unable to create the FileSystemWatcher in the directory " & fileWatchDir, ex)
        End Try
      End If

      ' Watch the application Executable.config file
      fileWatchDir = IO.Path.GetDirectoryName(GetExeConfigFilename)
      If _AppFileWatcher Is Nothing AndAlso IO.Directory.Exists(fileWatchDir) Then
        Try
          _AppFileWatcher = New System.IO.FileSystemWatcher(fileWatchDir, IO.Path.GetFileName(GetExeConfigFilename))
          _AppFileWatcher.EnableRaisingEvents = True

          ' LastWrite covers changes, and FileName covers the file being created or deleted.
          _AppFileWatcher.NotifyFilter = IO.NotifyFilters.LastWrite Or IO.NotifyFilters.FileName
        Catch ex As Exception
          _Log.Log(NLog.LogLevel.Info, "Unable to create the FileSystemWatcher in the directory " & fileWatchDir, ex)
        End Try
      End If

    End Sub

    Private Shared Sub _FileWatcher_Changed(sender As Object, e As System.IO.FileSystemEventArgs) Handles _AppFileWatcher.Deleted, _AppFileWatcher.Created, _AppFileWatcher.Changed, _UserFileWatcher.Deleted, _UserFileWatcher.Created, _UserFileWatcher.Changed
      ' The handler runs on a watcher thread for both files and for every create, change or delete
      ' event. The 500 ms pause comes before the file is read again.
      System.Threading.Thread.Sleep(500)
      ' Dropping the cache forces a reopen from disk, so unsaved changes held in the previous
      ' object are discarded.
      SyncLock _ConfigurationLock
        _ApplicationConfiguration = Nothing
        _ApplicationConfiguration = GetApplicationConfiguration()
        _Log.Log(NLog.LogLevel.Trace, String.Format("Detected configuration file change ({0}). Reloading...", _ApplicationConfiguration.FilePath))
      End SyncLock
    End Sub

#End Region
#End Region
  End Class

End Namespace
