' Compiles a project's LCD screen configuration into one byte array. GetCompiledData resets
' per-compilation state, then runs the step delegates from GetCompilationSteps in order on a
' single memory stream: options, favorite groups, resource information, then string pages. Each
' section after the options is built in separate header and data memory streams. It is written as
' a 2-byte entry count, a 2-byte combined size, the headers, then the data, with multi-byte values
' in the platform's endianness. Subclasses map resource types to page ids, supply the
' configuration holder, and may add steps or resource writers. Custom string pages registered by
' key during compilation are appended by the page step.
Imports System.IO
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Tools
Imports NLog

Namespace Configuration.Common
    Partial Public MustInherit Class LcdScreenConfigurationManager
        Private m_CurrentCustomStringPageId As Integer
        ''' <summary>
        ''' Custom pages by key. They are written after the built-in pages, so only pages registered
        ''' before CompilePages calls CreateStringPages are emitted.
        ''' </summary>
        Private ReadOnly m_CustomStringPages As Dictionary(Of String, StringPage) = New Dictionary(Of String, StringPage)

        Private ReadOnly m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.Configuration)

        Public ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

        Private ReadOnly m_Project As Project

        Public ReadOnly Property Platform As Platform
            Get
                Return m_Platform
            End Get
        End Property

        Private ReadOnly m_Platform As Platform

        Protected ReadOnly Property Log As Logger
            Get
                Return m_Log
            End Get
        End Property

        Public Sub New(project As Project, platform As Platform)
            m_Project = project
            m_Platform = platform
        End Sub


        ''' <summary>
        ''' OnCompilationFinished runs only when every step succeeds, and before the bytes are
        ''' copied out. An exception from a step propagates and skips it.
        ''' </summary>
        Public Function GetCompiledData() As Byte()
            OnCompilationStarted()

            Using stream As New MemoryStream()
                For Each step_ As LcdScreenCompilationCallback In GetCompilationSteps()
                    ' Every step receives this manager and the shared stream, so each section is
                    ' appended right after the previous one.
                    step_(Me, stream)
                Next

                OnCompilationFinished()

                Return stream.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Clearing here keeps pages and ids from an earlier compilation out of this one; an
        ''' override that skips the base call keeps them.
        ''' </summary>
        Protected Overridable Sub OnCompilationStarted()
            m_CurrentCustomStringPageId = &H80
            m_CustomStringPages.Clear()
        End Sub

        Protected Overridable Sub OnCompilationFinished()
        End Sub

        Protected Overridable Function GetCompilationSteps() As List(Of LcdScreenCompilationCallback)
            Return New List(Of LcdScreenCompilationCallback) From {
                AddressOf CompileOptions,
                AddressOf CompileFavoriteGroupsDefinition,
                AddressOf CompileResourceInformation,
                AddressOf CompilePages
            }
        End Function

        ''' <summary>
        ''' Options section (layout guessed, no file settles it): default language (1 byte), about
        ''' page display style (1 byte), password flags (1 byte: bit 0 passwords, 1 manager, 2
        ''' operator, 3 guest).
        ''' </summary>
        Protected Overridable Sub CompileOptions(manager As LcdScreenConfigurationManager, compiledDataStream As Stream)
            ' With only passwords and the guest password enabled, the third byte is 1 Or 8 = 9.
            Dim config As LcdScreenCustomizableConfigHolder = GetCustomizableConfigHolder()

            compiledDataStream.WriteByte(CByte(config.DefaultLanguageId))
            compiledDataStream.WriteByte(CByte(config.AboutPageDisplayStyle))
            compiledDataStream.WriteByte(CByte(If(config.UsePasswords, 1, 0) Or If(config.UseManagerPassword, 2, 0) Or If(config.UseOperatorPassword, 4, 0) Or If(config.UseGuestPassword, 8, 0)))
        End Sub

        Protected Overridable Sub CompileFavoriteGroupsDefinition(manager As LcdScreenConfigurationManager, compiledDataStream As Stream)
            ' Favorite args and groups are stored in separate streams for easy sizes calculations
            Dim groupsStream As New MemoryStream()
            Dim favoritesStream As New MemoryStream()

            ' At the end of the loop, the top level structure will be as follows:
            ' Number of groups (1 byte)
            ' Groups and favorites data size in bytes (2 bytes)
            ' Groups data (Groups data size in bytes)
            '               For each group:
            '                  Offset in favorites data
            '                  Number of favorites (3 bytes * number of favorites)
            ' Favorites data (Favorites data size in bytes)
            '               For each favorite:
            '                  Favorite type (1 byte)
            '                  Favorite index (2 bytes)

            For Each group As FavoriteGroup In Project.ResourceManager.Favorites.Groups
                ' Only favorites with a positive type are written, so the per-group size and
                ' offsets count only those. The group entry itself is still written when none
                ' remain.
                Dim favorites As List(Of Favorite) = GetValidFavorites(group)

                ' The group offset is the favorites data written so far. With two valid favorites
                ' in the first group and one in the second, the entries are (0, 6) and (6, 3), the
                ' groups data is 8 bytes, the favorites data 9, and the size field 17.
                groupsStream.Write(BinaryConverter.GetBytes(CShort(favoritesStream.Length), Platform.DefaultEndianness), 0, 2)
                ' 3 bytes for favorite type and index written below
                groupsStream.Write(BinaryConverter.GetBytes(CShort(favorites.Count * 3), Platform.DefaultEndianness), 0, 2)

                For Each fav As Favorite In favorites
                    CompileFavoriteDefinition(fav, favoritesStream)
                Next
            Next

            ' This counts all groups, matching the one entry written per group above.
            compiledDataStream.WriteByte(CByte(Project.ResourceManager.Favorites.Groups.Count))
            compiledDataStream.Write(BinaryConverter.GetBytes(CShort(groupsStream.Length + favoritesStream.Length), Platform.DefaultEndianness), 0, 2)

            compiledDataStream.Write(groupsStream.ToArray(), 0, CInt(groupsStream.Length))
            compiledDataStream.Write(favoritesStream.ToArray(), 0, CInt(favoritesStream.Length))

            groupsStream.Dispose()
            favoritesStream.Dispose()
        End Sub

        Protected Overridable Sub CompileFavoriteDefinition(favorite As Favorite, favoritesStream As Stream)
            ' Three bytes per favorite: its resource page id as the type, then its 2-byte resource
            ' index.
            favoritesStream.WriteByte(CByte(GetFavoriteType(favorite)))
            favoritesStream.Write(BinaryConverter.GetBytes(CShort(favorite.Resource.Value.Index), Platform.DefaultEndianness), 0, 2)
        End Sub

        Protected Overridable Sub CompilePages(manager As LcdScreenConfigurationManager, compiledDataStream As Stream)
            Dim pages As List(Of StringPage) = CreateStringPages()

            Dim pageHeaderStream As New MemoryStream()
            Dim stringsStream As New MemoryStream()
            Dim lastStreamLength As Integer
            Dim pageCount As Integer

            ' Each page appends its strings to stringsStream, and adds a header entry only if it
            ' wrote strings, so a page with no strings is left out and not counted.
            For Each page As StringPage In pages
                lastStreamLength = CInt(pageHeaderStream.Length)

                page.WriteToStream(Platform, pageHeaderStream, stringsStream)

                If pageHeaderStream.Length > lastStreamLength Then
                    pageCount += 1
                End If
            Next

            ' Header offsets are relative to the start of the strings data, which follows the
            ' headers here. StandardStringPage and EnumStringPage each add 8 header bytes.
            compiledDataStream.Write(BinaryConverter.GetBytes(CShort(pageCount), Platform.DefaultEndianness), 0, 2)
            compiledDataStream.Write(BinaryConverter.GetBytes(CShort(pageHeaderStream.Length + stringsStream.Length), Platform.DefaultEndianness), 0, 2)
            compiledDataStream.Write(pageHeaderStream.ToArray(), 0, CInt(pageHeaderStream.Length))
            compiledDataStream.Write(stringsStream.ToArray(), 0, CInt(stringsStream.Length))

            pageHeaderStream.Dispose()
            stringsStream.Dispose()
        End Sub

        Protected Overridable Sub CompileResourceInformation(manager As LcdScreenConfigurationManager, compiledDataStream As Stream)
            Dim typeInfoProviders As List(Of LcdResourceTypeInfoWriter) = CreateResourceInformationWriters()

            Using typeHeaderStream As New MemoryStream()
                Using infoStream As New MemoryStream()
                    Dim lastStreamLength As Integer
                    Dim validResources As Integer

                    For Each resType As LcdResourceTypeInfoWriter In typeInfoProviders
                        lastStreamLength = CInt(typeHeaderStream.Length)

                        resType.WriteToStream(manager.Platform, typeHeaderStream, infoStream)

                        ' A type is counted only if it added a header entry, which it skips when
                        ' it has no resources.
                        If typeHeaderStream.Length > lastStreamLength Then
                            validResources += 1
                        End If
                    Next

                    ' With the default empty writer list, this section is just two zero shorts, 4
                    ' bytes in all.
                    compiledDataStream.Write(BinaryConverter.GetBytes(CShort(validResources), Platform.DefaultEndianness), 0, 2)
                    compiledDataStream.Write(BinaryConverter.GetBytes(CShort(typeHeaderStream.Length + infoStream.Length), Platform.DefaultEndianness), 0, 2)
                    compiledDataStream.Write(typeHeaderStream.ToArray(), 0, CInt(typeHeaderStream.Length))
                    compiledDataStream.Write(infoStream.ToArray(), 0, CInt(infoStream.Length))
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' A favorite is kept when GetFavoriteType, the page id of its resource's type, is above
        ''' zero. A subclass can therefore drop a resource type from favorites by mapping it to zero
        ''' or below.
        ''' </summary>
        Private Function GetValidFavorites(group As FavoriteGroup) As List(Of Favorite)
            Dim favorites As New List(Of Favorite)

            For Each fav As Favorite In group.Favorites
                If GetFavoriteType(fav) > 0 Then
                    favorites.Add(fav)
                End If
            Next

            Return favorites
        End Function

        ''' <summary>
        ''' Page order is fixed: favorite group names, about and main strings, passwords when
        ''' enabled, optional language pages followed by the Languages page, then the custom pages.
        ''' </summary>
        Protected Overridable Function CreateStringPages() As List(Of StringPage)
            Dim res As New List(Of StringPage)

            res.Add(CreateFavoriteGroupsDefinitionPage())
            res.Add(CreateAboutAndMainDefinitionPage())

            Dim passwordsPage As StringPage = CreatePasswordsDefinitionPage()
            If passwordsPage IsNot Nothing Then
                res.Add(passwordsPage)
            End If

            res.AddRange(CreateLanguageDefinitionPages())
            res.AddRange(m_CustomStringPages.Values)

            Return res
        End Function

        Protected Overridable Function CreateFavoriteGroupsDefinitionPage() As StringPage
            Dim page As New StandardStringPage(Me, LcdStringPageId.FavoriteGroups, 0)
            Dim config As LcdScreenCustomizableConfigHolder = GetCustomizableConfigHolder()

            For Each str As String In config.GetFormattedFavoriteStrings()
                page.RegisterString(str)
            Next

            Return page
        End Function

        Protected Overridable Function CreateAboutAndMainDefinitionPage() As StringPage
            Dim page As New StandardStringPage(Me, LcdStringPageId.AboutAndMain, 0)
            Dim config As LcdScreenCustomizableConfigHolder = GetCustomizableConfigHolder()

            page.RegisterString(config.GetFormattedAboutString())
            page.RegisterString(config.GetFormattedMainString())

            Return page
        End Function

        Protected Overridable Function CreateLanguageDefinitionPages() As List(Of StringPage)
            Dim res As New List(Of StringPage)

            Dim config As LcdScreenCustomizableConfigHolder = GetCustomizableConfigHolder()

            ' Languages page values are 0 for English, 1 for French and 2 for the optional
            ' language. With only French and the optional language enabled, the members are 1 and
            ' 2, written as codes 1 and 2 with base 1.
            Dim page As New EnumStringPage(Me, LcdStringPageId.Languages, 0)

            If config.UseBuiltInEnglish Then
                page.AddMember("English", 0)
            End If

            If config.UseBuiltInFrench Then
                page.AddMember("Français", 1)
            End If

            If config.UseOptionalLanguage Then
                Dim pages As List(Of StringPage) = CreateOptionalLanguageDefinitionPages(2)

                ' If the optional language strings cannot be obtained, the language is also left
                ' out of the Languages page.
                If pages IsNot Nothing Then
                    res.AddRange(pages)
                    ' This is the name of the optional language.
                    page.AddMember(config.GetOptionalLanguageFileDisplayName(), 2)
                End If
            End If

            res.Add(page)

            Return res
        End Function

        ''' <summary>
        ''' Builds one page per entry of the optional language strings, keyed by page id. Every page
        ''' is tagged with the given language id, which the caller passes as 2, the same value as
        ''' its Languages member.
        ''' </summary>
        Private Function CreateOptionalLanguageDefinitionPages(optionalLanguageId As Integer) As List(Of StringPage)
            Dim languageStrings As Dictionary(Of Integer, List(Of String)) = GetCustomizableConfigHolder().GetOptionalLanguageFileStrings(Me)
            If languageStrings Is Nothing Then
                Return Nothing
            End If

            Dim res As New List(Of StringPage)

            Dim page As StringPage
            For Each item As KeyValuePair(Of Integer, List(Of String)) In languageStrings
                ' When IsFilterFits accepts the joined strings for the matches¤ pattern, each
                ' entry is read as value¤name, so 3¤Off adds member Off with value 3. Otherwise
                ' the strings are registered in order as a plain page.
                If CBool(ObjectTools.IsFilterFits(CollectionTools.ConvertListToString(item.Value), "matches¤")) Then
                    ' Enum type
                    page = New EnumStringPage(Me, CType(item.Key, LcdStringPageId), optionalLanguageId)
                    For Each str As String In item.Value
                        Dim words As String() = str.Split("¤"c)

                        Try
                            DirectCast(page, EnumStringPage).AddMember(words(1), CInt(words(0)))
                        Catch ex As Exception
                            ' A missing separator (index out of range) or a non-numeric value
                            ' (cast failure) is rethrown with this message, keeping the original
                            ' as the inner exception. Text after a second separator is ignored.
                            Throw New Exception("Member attribute is missing or has an invalid value.", ex)
                        End Try
                    Next
                Else
                    ' Standard type
                    page = New StandardStringPage(Me, CType(item.Key, LcdStringPageId), optionalLanguageId)
                    For Each str As String In item.Value
                        DirectCast(page, StandardStringPage).RegisterString(str)
                    Next
                End If

                res.Add(page)
            Next

            Return res
        End Function

        Protected Overridable Function CreatePasswordsDefinitionPage() As StringPage
            Dim customizableConfig As LcdScreenCustomizableConfigHolder = GetCustomizableConfigHolder()

            ' Returning Nothing when passwords are off makes CreateStringPages leave the page out.
            If Not customizableConfig.UsePasswords Then
                Return Nothing
            End If

            Dim page As New StandardStringPage(Me, LcdStringPageId.Passwords, 0)
            ' The strings take indices 0 to 3 in this order. An empty or Nothing password is still
            ' written, as the byte 3 marker.
            page.RegisterString(customizableConfig.AdministratorPassword)
            page.RegisterString(customizableConfig.GetManagerPassword())
            page.RegisterString(customizableConfig.GetOperatorPassword())
            page.RegisterString(customizableConfig.GetGuestPassword())

            Return page
        End Function

        Protected Overridable Function CreateResourceInformationWriters() As List(Of LcdResourceTypeInfoWriter)
            ' No resource types by default, so CompileResourceInformation writes an empty section
            ' unless this is overridden.
            Return New List(Of LcdResourceTypeInfoWriter)
        End Function

        Public Overridable Function CreateInformationWriterForResource(res As ResourceUsageInfo) As LcdResourceInfoWriter
            Return New LcdResourceInfoWriter(Me, res)
        End Function

        ''' <summary>
        ''' The resource's runtime type decides the page id, which serves both as the favorite type
        ''' byte and as the validity test in GetValidFavorites.
        ''' </summary>
        Public Overridable Function GetFavoriteType(favorite As Favorite) As Integer
            Return GetResourcePageId(favorite.Resource.Value.GetType())
        End Function

        Public MustOverride Function GetResourcePageId(resourceType As Type) As Integer

        ''' <summary>
        ''' Returns &amp;H80, &amp;H81 and so on within one compilation. The 129th call returns 256,
        ''' which no longer fits the page id byte that StringPage writes.
        ''' </summary>
        Public Function GetNextCustomStringPageId() As Integer
            Dim res As Integer = m_CurrentCustomStringPageId
            m_CurrentCustomStringPageId += 1

            Return res
        End Function

        ''' <summary>
        ''' A key that is already registered is replaced, so each key yields at most one page.
        ''' </summary>
        Public Sub RegisterCustomStringPage(key As String, page As StringPage)
            If m_CustomStringPages.ContainsKey(key) Then
                m_CustomStringPages.Remove(key)
            End If

            m_CustomStringPages.Add(key, page)
        End Sub

        Public Function GetCustomStringPageFromKey(key As String) As StringPage
            If m_CustomStringPages.ContainsKey(key) Then
                Return m_CustomStringPages.Item(key)
            End If

            Return Nothing
        End Function

        Public MustOverride Function GetCustomizableConfigHolder() As LcdScreenCustomizableConfigHolder

        Public Overridable Function LanguageFilters() As String()
            Return Nothing
        End Function
    End Class
End Namespace
