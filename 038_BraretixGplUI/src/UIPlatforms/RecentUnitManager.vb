' Keeps the recently used and favorite engineering units in a writable configuration section, each
' unit stored as a UnitConfigurationElement keyed by its display text. RecentUnitManager loads the
' section lazily. When it is constructed, it moves entries from an older newline-separated string
' setting into the section. Adding a unit first normalizes several accepted input types into an
' EngineeringUnitsFormat. It then removes entries with the same text, inserts the new one at the
' front, and trims the list to its cap. Every method that changes a collection saves the
' configuration right afterwards. Filled toolbar list items carry their element in Tag, and item
' clicks are passed on through ListToolItemEvent.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Configuration
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.UI.UIPlatforms.Formats
Imports Braretix.Shared.Properties

Namespace UIPlatforms
Public Class UnitConfigurationElement
    Inherits CustomConfigurationElement

#Region " ConfigurationProperties "

    ''' <summary>
    ''' Shared descriptor used as the key into the element's Item store, for both reading and
    ''' writing.
    ''' </summary>
    Private Shared _UnitText As New System.Configuration.ConfigurationProperty("unitText", GetType(System.String))

    ''' <summary>
    ''' unit text
    ''' </summary>
    <System.Configuration.ConfigurationPropertyAttribute("unitText", IsRequired:=True)> _
    Public Property UnitText() As System.String
        Get
            ' CStr of a missing value gives Nothing.
            Return CStr(Me.Item(_UnitText))
        End Get
        Set(ByVal Value As System.String)
            Me.Item(_UnitText) = Value
        End Set
    End Property

    Private Shared _UnitType As New System.Configuration.ConfigurationProperty("unitType", GetType(System.String))

    ''' <summary>
    ''' unit type
    ''' </summary>
    <System.Configuration.ConfigurationPropertyAttribute("unitType", IsRequired:=True)> _
    Public Property UnitType() As System.String
        Get
            Return CStr(Me.Item(_UnitType))
        End Get
        Set(ByVal Value As System.String)
            Me.Item(_UnitType) = Value
        End Set
    End Property

    Private Shared _UnitData As New System.Configuration.ConfigurationProperty("unitData", GetType(System.String))

    ''' <summary>
    ''' unit data
    ''' </summary>
    <System.Configuration.ConfigurationPropertyAttribute("unitData", IsRequired:=True)> _
    Public Property UnitData() As System.String
        Get
            Return CStr(Me.Item(_UnitData))
        End Get
        Set(ByVal Value As System.String)
            Me.Item(_UnitData) = Value
        End Set
    End Property


#End Region ' ConfigurationProperties

#Region " CustomConfigurationElement implementation "

    ''' <summary>
    ''' Gets the ElementKey
    ''' </summary>
    Public Overrides ReadOnly Property ElementKey() As System.String
        Get
            ' The unit text is the key. AddItemToList, IsPartOfFavoriteUnits and
            ' RemoveFromFavoriteUnits also compare this same text to find equal entries.
            Return UnitText
        End Get
    End Property

#End Region ' CustomConfigurationElement implementation

End Class

    ''' <summary>
    ''' This class contains the recently used and favorite units.
    ''' </summary>
    <ConfigurationSectionName("UIPlatforms/Unit")> _
Public Class UnitConfigurationSection
        Inherits WritableSection


#Region " ConfigurationProperties "

        ''' <summary>
        ''' "recenUnits" is the name the collection is stored under. It appears again in the
        ''' attribute below, and both must stay identical.
        ''' </summary>
        Private Shared _RecentUnits As System.Configuration.ConfigurationProperty = New System.Configuration.ConfigurationProperty("recenUnits", GetType(GenericElementCollection(Of UnitConfigurationElement)))

        ''' <summary>
        ''' The recently used units for this section.
        ''' </summary>
        <System.Configuration.ConfigurationPropertyAttribute("recenUnits")> _
        Public ReadOnly Property RecentUnits() As GenericElementCollection(Of UnitConfigurationElement)
            Get
                Dim value As GenericElementCollection(Of UnitConfigurationElement) = CType(MyBase.Item(_RecentUnits), GenericElementCollection(Of UnitConfigurationElement))
                ' When the collection is missing, an empty one is created and stored back, so
                ' later reads return the same instance and additions to it are saved.
                If (value Is Nothing) Then
                    value = New GenericElementCollection(Of UnitConfigurationElement)()

                    MyBase.Item(_RecentUnits) = value
                End If

                Return value

            End Get
        End Property
        Private Shared _FavoriteUnits As System.Configuration.ConfigurationProperty = New System.Configuration.ConfigurationProperty("favoriteUnits", GetType(GenericElementCollection(Of UnitConfigurationElement)))

        ''' <summary>
        ''' The favorite units for this section.
        ''' </summary>
        <System.Configuration.ConfigurationPropertyAttribute("favoriteUnits")> _
        Public ReadOnly Property FavoriteUnits() As GenericElementCollection(Of UnitConfigurationElement)
            Get
                Dim value As GenericElementCollection(Of UnitConfigurationElement) = CType(MyBase.Item(_FavoriteUnits), GenericElementCollection(Of UnitConfigurationElement))
                ' Same lazy creation as RecentUnits, so FavoriteUnits never returns Nothing.
                If (value Is Nothing) Then
                    value = New GenericElementCollection(Of UnitConfigurationElement)()

                    MyBase.Item(_FavoriteUnits) = value
                End If

                Return value

            End Get
        End Property

#End Region ' ConfigurationProperties

    End Class

''' <summary>
''' Manage recently used unit
''' </summary>
Public Class RecentUnitManager

#Region " Private members "

    Private m_UnitCfg As UnitConfigurationSection
    ''' <summary>
    ''' The section is fetched once per manager and reused by every method that follows.
    ''' </summary>
    Private ReadOnly Property UnitCfg() As UnitConfigurationSection
        Get
            If (m_UnitCfg Is Nothing) Then
                m_UnitCfg = ConfigurationTools.GetSection(Of UnitConfigurationSection)()
            End If
            Return m_UnitCfg
        End Get
    End Property

#End Region ' Private members

#Region " Public events "

    Public Event ListToolItemEvent(ByVal sender As Object, ByVal e As ToolClickEventArgs)

#End Region ' Public events

#Region " Constructor "
    Public Sub New()
        ' Migration runs on every construction but only imports when the recent list is empty.
        MigrateFromSettingsToConfigurationElements()
    End Sub
#End Region ' Constructor 

#Region " Public methods and functions "

    Private Sub MigrateFromSettingsToConfigurationElements()

        ' Once the section already holds recent units, the old setting is simply emptied and
        ' nothing is merged.
        If (UnitCfg.RecentUnits.Count > 0) Then
            If (Not String.IsNullOrEmpty(My.Settings.RecentUnits)) Then
                My.Settings.RecentUnits = ""
            End If
        Else
            Dim unitFormatSettings As List(Of String) = New List(Of String)
            ' CChar keeps only the first character of NewLine, so a "\r\n" separator splits on
            ' '\r' alone. The leftover '\n' at the start of each next entry is removed by the Trim
            ' below. RemoveEmptyEntries drops blank pieces.
            unitFormatSettings.AddRange(My.Settings.RecentUnits.Split(New Char() {CChar(System.Environment.NewLine)}, StringSplitOptions.RemoveEmptyEntries))
            If (unitFormatSettings.Count <> 0) Then
                For i As Integer = 0 To unitFormatSettings.Count - 1
                    ' Each entry must look like Text="kPa" Type="T" unit="12", in that order. That
                    ' example yields UnitText "kPa", UnitType "T" and UnitData "12". Lines that do
                    ' not match are skipped without notice.
                    Dim match As Match = Regex.Match(unitFormatSettings(i).Trim(), "Text\=""(?<Text>[^""]+)""\s*Type\=""(?<Type>[^""]+)""\s*unit\=""(?<unit>[^""]+)""")
                    If (match.Success) Then
                        Dim config As New UnitConfigurationElement()
                        config.UnitText = match.Groups("Text").Value
                        config.UnitType = match.Groups("Type").Value
                        config.UnitData = match.Groups("unit").Value
                        UnitCfg.RecentUnits.Add(config)
                    End If
                Next
                ' The section is saved before the old setting is emptied. The setting is emptied
                ' even when no line matched.
                ConfigurationTools.SaveConfiguration()
                My.Settings.RecentUnits = ""
            End If
        End If

    End Sub

    Public Function CreateUnitFromConfigurationElement(ByVal element As UnitConfigurationElement) As Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat
        ' UnitData is converted with CInt and cast to EngineeringUnits, so it must hold numeric
        ' text; non-numeric text throws. UnitType is not consulted.
        Return New Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat(CType(CInt(element.UnitData), Network.Data.Units.EngineeringUnits))
    End Function

    Private Function CreateConfigurationElementFromUnit(ByVal unit As Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat) As UnitConfigurationElement
        Dim element As New UnitConfigurationElement()
        element.UnitText = unit.ToString(Nothing)
        ' Stores the type's full name plus its assembly name, for example "Ns.Type, Assembly".
        element.UnitType = unit.GetType().FullName & ", " & unit.GetType().Assembly.GetName().Name
        element.UnitData = unit.GetExtendedSerializationText(Nothing)
        Return element
    End Function

    Public Sub FillRecentUnitListTool(ByVal listTool As ListTool)
        FillUnitListTool(listTool, UnitCfg.RecentUnits)
    End Sub

    Private Sub FillUnitListTool(ByVal listTool As ListTool, ByVal items As GenericElementCollection(Of UnitConfigurationElement))
        'Clearing all items in the list
        listTool.ListToolItems.Clear()
        'Adding recently used unit to the list
        Dim i As Integer = 0
        For Each item As UnitConfigurationElement In items
            Dim ListTooltem As New ListToolItem
            ' Keys run "unit#0", "unit#1" and so on. The counter advances only when Add returns an
            ' item, so the keys stay consecutive.
            ListTooltem = listTool.ListToolItems.Add("unit#" & i)
            If (Not ListTooltem Is Nothing) Then
                ListTooltem.Text = item.UnitText
                ' Tag holds the element, so a click handler can rebuild the unit with
                ' CreateUnitFromConfigurationElement.
                ListTooltem.Tag = item
                ListTooltem.Enabled = True
                i += 1
            End If
        Next
    End Sub

    Public Sub AddToRecentUnitList(ByVal item As Object)
        ' The cap for the recent list comes from the MaximumRecentUnits setting.
        AddItemToList(item, UnitCfg.RecentUnits, My.Settings.MaximumRecentUnits)
    End Sub

    Private Sub AddItemToList(ByVal value As Object, ByVal prop As GenericElementCollection(Of UnitConfigurationElement), ByVal maximumItems As Integer)
        'We insert it if and only if it has not been inserted before ( we'll remove every other equal strings from the list )


        Dim engineeringUnits As Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat = Nothing

        ' Four input forms are accepted. Any other value, or Nothing, leaves engineeringUnits as
        ' Nothing, and the method then changes and saves nothing.
        If (Me.IsEngineeringUnitsGenericProperty(value)) Then
            engineeringUnits = New Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat(CType(CType(value, ObjectProperty).Value, Network.Data.Units.EngineeringUnits))
        ElseIf (TypeOf value Is Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat) Then
            engineeringUnits = CType(value, Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat)
        ElseIf (TypeOf value Is Network.Data.Units.EngineeringUnits) Then
            engineeringUnits = New Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat(CType(value, Network.Data.Units.EngineeringUnits))
        ElseIf (TypeOf value Is Network.Data.Units.Unit) Then
            engineeringUnits = New Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat(CType(value, Network.Data.Units.Unit).Id)
        End If

        If (engineeringUnits IsNot Nothing) Then
            'Cleaning the old items that equals with the new one
            Dim equalsItems As New List(Of UnitConfigurationElement)
            ' Equal entries are collected first and removed afterwards, because removing while
            ' indexing would shift the remaining positions. Equality is an ordinal, case-sensitive
            ' match on display text.
            For i As Integer = 0 To prop.Count - 1
                Dim item As UnitConfigurationElement = prop(i)

                If (item.UnitText.Equals(engineeringUnits.ToString(Nothing))) Then
                    equalsItems.Add(item)
                End If
            Next
            For Each item As UnitConfigurationElement In equalsItems
                prop.Remove(item)
            Next

            ' The newest unit always goes to index 0, which moves a repeated unit to the front
            ' instead of duplicating it.
            prop.Insert(0, CreateConfigurationElementFromUnit(engineeringUnits))


            'remove maximumItem less recent items from the list 
            If (prop.Count > maximumItems) Then
                Dim toRemove As New List(Of UnitConfigurationElement)

                For i As Integer = maximumItems To prop.Count - 1
                    Dim item As UnitConfigurationElement = prop(i)
                    toRemove.Add(item)
                Next
                For Each item As UnitConfigurationElement In toRemove
                    prop.Remove(item)
                Next
            End If

            ' Saved only when a unit was actually added.
            ConfigurationTools.SaveConfiguration()
        End If
    End Sub

    Public Function HasRecentUnits() As Boolean
        Return (UnitCfg.RecentUnits.Count <> 0)
    End Function

    Public Sub OnUnitListToolItemClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
        ' Passes the toolbar click on, unchanged, to any handler subscribed to ListToolItemEvent.
        RaiseEvent ListToolItemEvent(sender, e)
    End Sub

    Public Sub ClearRecentList()
        ' Empties the recent list and saves at once, so the change persists.
        UnitCfg.RecentUnits.Clear()
        ConfigurationTools.SaveConfiguration()
    End Sub

    Public Sub FillRecentList(ByVal recentList As ListTool)
        FillRecentUnitListTool(recentList)
    End Sub

    Public Sub FillFavoriteList(ByVal favoriteList As ListTool)
        FillFavoriteFormatListTool(favoriteList)
    End Sub

    Public Sub FillFavoriteFormatListTool(ByVal listTool As ListTool)
        FillUnitListTool(listTool, UnitCfg.FavoriteUnits)
    End Sub

    Public Function IsPartOfFavoriteUnits(ByVal format As Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat) As Boolean
        For i As Integer = 0 To UnitCfg.FavoriteUnits.Count - 1
            ' The same ordinal text comparison AddItemToList uses, so display text alone decides
            ' membership.
            If (UnitCfg.FavoriteUnits(i).UnitText.Equals(format.ToString(Nothing))) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub ManageFavoriteUnitList()
        Using favoriteManager As New FavoriteUnitManager()
            ' The dialog receives this manager, so it works on the same section; Using disposes
            ' the dialog once it closes.
            favoriteManager.RecentUnitManager = Me
            favoriteManager.ShowDialog()
        End Using
    End Sub

    Public Sub ClearFavoriteUnits()
        UnitCfg.FavoriteUnits.Clear()
        ConfigurationTools.SaveConfiguration()
    End Sub

    Public Sub AddFavoriteUnit(ByVal value As Object)
        ' Like recent units, adding an existing favorite moves it to the front instead of
        ' duplicating it.
        AddItemToList(value, UnitCfg.FavoriteUnits, Integer.MaxValue)
    End Sub


    Public Sub RemoveFromFavoriteUnits(ByVal format As Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat)
        'Favorite Item which is to be removed 
        Dim toREmove As New List(Of UnitConfigurationElement)
        ' Every entry whose text matches is removed. Collecting first avoids shifting indices
        ' during removal, and the save happens even when nothing matched.
        For i As Integer = 0 To UnitCfg.FavoriteUnits.Count - 1
            Dim item As UnitConfigurationElement = UnitCfg.FavoriteUnits(i)
            If (item.UnitText.Equals(format.ToString(Nothing))) Then
                toREmove.Add(item)
            End If
        Next
        For Each item As UnitConfigurationElement In toREmove
            UnitCfg.FavoriteUnits.Remove(item)
        Next
        ConfigurationTools.SaveConfiguration()
    End Sub

    Public Function HasFavoriteUnits() As Boolean
        Return (UnitCfg.FavoriteUnits.Count <> 0)
    End Function

    Public Sub UpdateFavoriteConfigurationElements(ByVal elements As List(Of UnitConfigurationElement))
        ' Replaces the whole favorite list with the given elements, in their given order.
        UnitCfg.FavoriteUnits.Clear()
        For Each element As UnitConfigurationElement In elements
            UnitCfg.FavoriteUnits.Add(element)
        Next
        ConfigurationTools.SaveConfiguration()
    End Sub

    Public Function GetFavoriteConfigurationElements() As List(Of UnitConfigurationElement)
        ' Returns a new list, so changing that list leaves the section unchanged. The element
        ' objects themselves are shared with the section.
        Dim elements As New List(Of UnitConfigurationElement)
        For Each element As UnitConfigurationElement In UnitCfg.FavoriteUnits
            elements.Add(element)
        Next
        Return elements
    End Function


    ''' <summary>
    ''' Return True if objectProperty contains unitProperty
    ''' </summary>
    ''' <param name="prop"></param>
    ''' <returns></returns>
    Public Function IsEngineeringUnitsGenericProperty(ByVal prop As Object) As Boolean
        ' Nothing or a non-generic object yields an empty array and so False. A generic instance
        ' passes only with exactly one type argument, and that argument must be EngineeringUnits.
        Dim typeArgs() As Type = If(prop IsNot Nothing AndAlso prop.GetType().IsGenericType, prop.GetType().GetGenericArguments(), New Type() {})
        Return typeArgs.Count = 1 AndAlso typeArgs(0) Is GetType(Network.Data.Units.EngineeringUnits)
    End Function

#End Region ' Public methods and functions


End Class
End Namespace
