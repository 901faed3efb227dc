' Keeps the user's recent and favorite port formats in a configuration section, converting each
' PortFormat to and from a FormatConfigurationElement that stores its display text,
' assembly-qualified type name and serialized data. Construction first moves any legacy
' recent-format lines from application settings into the section. Recent formats are kept newest
' first and capped by a setting, while favorites are appended at the end. In both lists an entry
' is identified by its display text, so adding a format replaces any entry with the same text.
' Every change is saved at once, and the lists fill toolbar list tools whose items carry their
' element in the Tag.
Imports System.Text
Imports Braretix.Shared
Imports Braretix.Shared.Configuration
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace UIPlatforms

    Public Class RecentFormatHelper

        ''' <summary>
        ''' The project is needed for format text, serialization and the enumeration-manager lookup.
        ''' Migration runs on every construction but only converts data while the section's recent
        ''' list is empty.
        ''' </summary>
        Public Sub New(ByVal project As Project)
            m_Project = project

            MigrateFromSettingsToConfigurationElements()
        End Sub

        ''' <summary>
        ''' Loads the section on first use and then reuses the cached instance, so every method
        ''' reads and writes the same collections that SaveConfiguration persists.
        ''' </summary>
        Private ReadOnly Property FormatCfg() As FormatConfigurationSection
            Get
                If m_FormatCfg Is Nothing Then
                    m_FormatCfg = Configuration.ConfigurationTools.GetSection(Of FormatConfigurationSection)()
                End If
                Return m_FormatCfg
            End Get
        End Property

        ''' <summary>
        ''' Worked out once per helper: true when the project's device platform offers an
        ''' enumeration manager whose key is "ST". The answer is then cached in
        ''' m_StateTextSupported.
        ''' </summary>
        Private ReadOnly Property AreStateTextSupported() As Boolean
            Get
                If Not m_StateTextSupported.HasValue Then
                    Dim managers = m_Project.DevicePlatform.GetEnumerationManagers(m_Project)
                    m_StateTextSupported = managers.Find(Function(m) m.ManagerKey.Equals("ST")) IsNot Nothing
                End If

                Return m_StateTextSupported.Value
            End Get
        End Property

        ' Migrate from settings to configuration elements
        Private Sub MigrateFromSettingsToConfigurationElements()
            ' Once the section holds recent formats, the section wins and any leftover legacy
            ' string is simply cleared.
            If FormatCfg.RecentFormats.Count > 0 Then
                If Not String.IsNullOrEmpty(My.Settings.RecentFormats) Then
                    My.Settings.RecentFormats = ""
                End If
            Else
                Dim liLines = New List(Of String)
                ' Each legacy line must match Text="..." Type="..." Format="..." for the pattern
                ' below, and lines that fail it are dropped without error.
                liLines.AddRange(My.Settings.RecentFormats.Split({CChar(Environment.NewLine)}, StringSplitOptions.RemoveEmptyEntries))

                If liLines.Count Then
                    For lj = 0 To liLines.Count - 1
                        Dim sLine = liLines(lj)
                        Dim m = System.Text.RegularExpressions.Regex.Match(sLine.Trim, "Text\=""(?<Text>[^""]+)""\s*Type\=""(?<Type>[^""]+)""\s*Format\=""(?<Format>[^""]+)""")
                        If m.Success Then
                            Dim fce = New FormatConfigurationElement
                            fce.FormatText = m.Groups("Text").Value
                            fce.FormatType = m.Groups("Type").Value
                            fce.FormatData = m.Groups("Format").Value
                            FormatCfg.RecentFormats.Add(fce)
                        End If
                    Next
                    ' The section is saved before the legacy setting is emptied, so if saving
                    ' throws, the legacy string is left in place for the next construction to
                    ' migrate.
                    Configuration.ConfigurationTools.SaveConfiguration()
                    My.Settings.RecentFormats = ""
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds a format from a stored element by resolving the type by name, creating it with
        ''' its parameterless constructor and handing it the stored serialized text. It returns
        ''' Nothing when the type name no longer resolves, and DirectCast throws if the type is not
        ''' a PortFormat.
        ''' </summary>
        Public Function CreateFormatFromConfigurationElement(ByVal element As FormatConfigurationElement) As PortFormat
            Dim liFormatType = Type.GetType(element.FormatType)
            If liFormatType Is Nothing Then Return Nothing

            Dim format = DirectCast(Activator.CreateInstance(liFormatType), PortFormat)
            If format Is Nothing Then Return Nothing

            Dim serializationText = element.FormatData
            ' For enum formats stored with an "ST:" prefix on a platform without the "ST" manager,
            ' the prefix is rewritten before deserializing. For example, "ST:abc" becomes
            ' "CE:abc"; only the first two characters are replaced.
            If (Not AreStateTextSupported) AndAlso (GetType(EnumFormat).IsAssignableFrom(liFormatType)) AndAlso serializationText.StartsWith("ST:") Then
                ' In case we have a state text type. Need a CE in this mode.
                Dim sb = New StringBuilder(serializationText)
                sb.Remove(0, "ST".Length)
                sb.Insert(0, "CE")
                serializationText = sb.ToString
            End If
            format.SetExtendedSerializedText(serializationText, m_Project)

            Return format
        End Function

        ''' <summary>
        ''' This is the inverse of CreateFormatFromConfigurationElement. FormatText also serves as
        ''' the key for duplicate detection in both lists.
        ''' </summary>
        Private Function CreateConfigurationElementFromFormat(ByVal format As PortFormat) As FormatConfigurationElement
            Dim fce = New FormatConfigurationElement
            fce.FormatText = format.ToString(m_Project)
            ' Stored as "Namespace.Type, AssemblyName" so that Type.GetType can later find the
            ' type even when it lives outside the calling assembly.
            fce.FormatType = format.GetType.FullName & ", " & format.GetType.Assembly.GetName.Name
            fce.FormatData = format.GetExtendedSerializationText(m_Project)
            Return fce
        End Function

        ''' <summary>
        ''' Only exact types match, because List.Contains compares Type objects; a subclass of a
        ''' listed type is not matched. An element whose type name no longer resolves never matches.
        ''' </summary>
        Private Function IsConfigurationElementOfFormatTypes(ByVal element As FormatConfigurationElement, ByVal formatTypes As List(Of Type)) As Boolean
            Dim liFormatType = Type.GetType(element.FormatType)
            If liFormatType Is Nothing Then Return False

            If Not formatTypes.Contains(liFormatType) Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Returns a new list holding all elements when typesToMatch is Nothing, and otherwise only
        ''' those whose stored type is in it. Adding or removing items in the returned list does not
        ''' change the section.
        ''' </summary>
        Private Function GetConfigurationElementsOfFormatTypes(ByVal elements As GenericElementCollection(Of FormatConfigurationElement), ByVal typesToMatch As List(Of Type)) As List(Of FormatConfigurationElement)
            Dim list = New List(Of FormatConfigurationElement)

            For li = 0 To elements.Count - 1
                Dim fce = elements(li)

                If (typesToMatch Is Nothing) OrElse (IsConfigurationElementOfFormatTypes(fce, typesToMatch)) Then
                    list.Add(fce)
                End If
            Next

            Return list
        End Function

        ' Get a list of ConfigurationElement
        Public Function GetFavoriteConfigurationElements() As List(Of FormatConfigurationElement)
            Return GetConfigurationElementsOfFormatTypes(FormatCfg.FavoriteFormats, Nothing)
        End Function

        Public Function GetFavoriteConfigurationElementsOfFormatTypes(ByVal typesToMatch As List(Of Type)) As List(Of FormatConfigurationElement)
            Return GetConfigurationElementsOfFormatTypes(FormatCfg.FavoriteFormats, typesToMatch)
        End Function

        ' Get a list of formats
        Public Sub FillFavoriteFormatListTool(ByVal listTool As Infragistics.Win.UltraWinToolbars.ListTool)
            FillFavoriteFormatListTool(listTool, Nothing)
        End Sub

        ''' <summary>
        ''' Rebuilds the tool's items from every favorite. Formats whose type is not in
        ''' displayableFormatTypes are still shown but disabled, and passing Nothing enables all of
        ''' them. Keys run "FavoriteFormat#0", "FavoriteFormat#1" and so on. Each item's Tag holds
        ''' its element, so a selected item can be turned back into a format with
        ''' CreateFormatFromConfigurationElement.
        ''' </summary>
        Public Sub FillFavoriteFormatListTool(ByVal listTool As Infragistics.Win.UltraWinToolbars.ListTool, ByVal displayableFormatTypes As List(Of Type))
            listTool.ListToolItems.Clear()

            Dim li = 0
            For Each fce As FormatConfigurationElement In GetFavoriteConfigurationElements()
                Dim bEnabled = True
                If displayableFormatTypes IsNot Nothing Then
                    bEnabled = IsConfigurationElementOfFormatTypes(fce, displayableFormatTypes)
                End If
                Dim lti As Infragistics.Win.UltraWinToolbars.ListToolItem = listTool.ListToolItems.Add("FavoriteFormat#" & li)
                lti.Text = fce.FormatText
                lti.Tag = fce
                lti.Enabled = bEnabled
                li += 1
            Next
        End Sub

        ' Determine if a format is part of the favorite formats
        Public Function IsPartOfFavoriteFormats(ByVal format As PortFormat) As Boolean
            For li = 0 To FormatCfg.FavoriteFormats.Count - 1
                If FormatCfg.FavoriteFormats(li).FormatText.Equals(format.ToString(m_Project)) Then
                    Return True
                End If
            Next

            Return False
        End Function

        ' Clear the favorite formats
        Public Sub ClearFavoriteFormats()
            FormatCfg.FavoriteFormats.Clear()
            Configuration.ConfigurationTools.SaveConfiguration()
        End Sub

        ' Add to the favorite formats
        Public Sub AddToFavoriteFormats(ByVal format As PortFormat)
            ' remove to be added format if already existing
            Dim liFormatsToRemove = New List(Of FormatConfigurationElement)
            For li = 0 To FormatCfg.FavoriteFormats.Count - 1
                Dim fce = FormatCfg.FavoriteFormats(li)
                If fce.FormatText.Equals(format.ToString(m_Project)) Then
                    liFormatsToRemove.Add(fce)
                End If
            Next
            ' Removal happens after the scan because removing inside the indexed loop would shift
            ' later entries and skip some of them.
            For Each fce As FormatConfigurationElement In liFormatsToRemove
                FormatCfg.FavoriteFormats.Remove(fce)
            Next

            ' Add the format
            Dim newFormat = CreateConfigurationElementFromFormat(format)
            ' Unlike recent formats, a favorite is appended, so re-adding an existing favorite
            ' moves it to the end of the list.
            FormatCfg.FavoriteFormats.Add(newFormat)
            Configuration.ConfigurationTools.SaveConfiguration()
        End Sub

        ' Remove the format from the favorite formats
        Public Sub RemoveFromFavoriteFormats(ByVal format As PortFormat)
            Dim liFormatsToRemove = New List(Of FormatConfigurationElement)
            For li = 0 To FormatCfg.FavoriteFormats.Count - 1
                Dim fce = FormatCfg.FavoriteFormats(li)
                If fce.FormatText.Equals(format.ToString(m_Project)) Then
                    liFormatsToRemove.Add(fce)
                End If
            Next
            For Each fce As FormatConfigurationElement In liFormatsToRemove
                FormatCfg.FavoriteFormats.Remove(fce)
            Next
            Configuration.ConfigurationTools.SaveConfiguration()
        End Sub

        ' Indicates if the list contains favorite formats or not
        Public Function HasFavoriteFormats() As Boolean
            Return FormatCfg.FavoriteFormats.Count <> 0
        End Function

        ' Update favorite configuration elements
        Public Sub UpdateFavoriteConfigurationElements(ByVal elements As List(Of FormatConfigurationElement))
            ' The given order becomes the stored order. Duplicate texts in the input are kept,
            ' since no text check is made here.
            FormatCfg.FavoriteFormats.Clear()
            For Each fce As FormatConfigurationElement In elements
                FormatCfg.FavoriteFormats.Add(fce)
            Next
            Configuration.ConfigurationTools.SaveConfiguration()
        End Sub

#Region "Recent formats"

        ' Get a list of ConfigurationElement
        Public Function GetRecentConfigurationElements() As List(Of FormatConfigurationElement)
            Return GetConfigurationElementsOfFormatTypes(FormatCfg.RecentFormats, Nothing)
        End Function

        Public Function GetRecentConfigurationElementsOfFormatTypes(ByVal typesToMatch As List(Of Type)) As List(Of FormatConfigurationElement)
            Return GetConfigurationElementsOfFormatTypes(FormatCfg.RecentFormats, typesToMatch)
        End Function

        ' Get a list of formats
        Public Sub FillRecentFormatListTool(ByVal listTool As Infragistics.Win.UltraWinToolbars.ListTool)
            FillRecentFormatListTool(listTool, Nothing)
        End Sub

        ''' <summary>
        ''' Works like the favorite version but with keys "Format#0", "Format#1" and so on. The
        ''' items follow the stored newest-first order.
        ''' </summary>
        Public Sub FillRecentFormatListTool(ByVal listTool As Infragistics.Win.UltraWinToolbars.ListTool, ByVal displayableFormatTypes As List(Of Type))
            listTool.ListToolItems.Clear()

            Dim li = 0
            For Each fce As FormatConfigurationElement In GetRecentConfigurationElements()
                Dim bEnabled = True
                If displayableFormatTypes IsNot Nothing Then
                    bEnabled = IsConfigurationElementOfFormatTypes(fce, displayableFormatTypes)
                End If
                Dim lti As New Infragistics.Win.UltraWinToolbars.ListToolItem
                lti = listTool.ListToolItems.Add("Format#" & li)
                lti.Text = fce.FormatText
                lti.Tag = fce
                lti.Enabled = bEnabled
                li += 1
            Next
        End Sub

        ' Clear the recent format list
        Public Sub ClearRecentFormats()
            FormatCfg.RecentFormats.Clear()
            Configuration.ConfigurationTools.SaveConfiguration()
        End Sub

        ' Add to recent formats
        Public Sub AddToRecentFormats(ByVal format As PortFormat)

            ' A Nothing format is ignored and nothing is saved.
            If format IsNot Nothing Then
                ' Remove already existing format item
                Dim liToRemove = New List(Of FormatConfigurationElement)
                For li = 0 To FormatCfg.RecentFormats.Count - 1
                    Dim fce = FormatCfg.RecentFormats(li)
                    If fce.FormatText.Equals(format.ToString(m_Project)) Then
                        liToRemove.Add(fce)
                    End If
                Next
                For Each fce As FormatConfigurationElement In liToRemove
                    FormatCfg.RecentFormats.Remove(fce)
                Next

                ' Insert to first place
                FormatCfg.RecentFormats.Insert(0, CreateConfigurationElementFromFormat(format))

                ' Limit the count to the max value
                If FormatCfg.RecentFormats.Count > My.Settings.MaximumRecentFormats Then
                    ' Trims from the end, dropping the oldest entries. With a maximum of 10 and 11
                    ' entries after the insert, index 10 is collected and removed, which leaves
                    ' the 10 newest.
                    Dim liToRemove2 = New List(Of FormatConfigurationElement)
                    For li = My.Settings.MaximumRecentFormats To FormatCfg.RecentFormats.Count - 1
                        Dim fce = FormatCfg.RecentFormats(li)
                        liToRemove2.Add(fce)
                    Next
                    For Each fce As FormatConfigurationElement In liToRemove2
                        FormatCfg.RecentFormats.Remove(fce)
                    Next
                End If
                Configuration.ConfigurationTools.SaveConfiguration()
            End If
        End Sub

        ' Indicates if the list contains recent formats or not
        Public Function HasRecentFormats() As Boolean
            Return FormatCfg.RecentFormats.Count <> 0
        End Function

#End Region

#Region "Data"

        ''' <summary>
        ''' Used for format text, serialization and the platform's enumeration managers.
        ''' </summary>
        Private m_Project As Project
        ' Format configuration
        Private m_FormatCfg As FormatConfigurationSection
        ''' <summary>
        ''' Stays Nothing until AreStateTextSupported first runs, and then holds its cached answer.
        ''' </summary>
        Private m_StateTextSupported As Boolean?

#End Region

    End Class
End Namespace
