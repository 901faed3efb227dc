' Counts lexicon conversions for configuration assistant layout nodes in three categories: menus,
' tabs and groups. Menu counts live in the inherited counters. Tab and group counts live in two
' inner LexiconConversionTaskInfo objects built in the constructor, and each public property
' forwards to whichever store owns its category. Callers report each node through Found and
' Changed by passing its runtime type, which picks the category. For reporting, Status ORs the
' three statuses, Message joins the three texts line by line, and MessageArrey pairs each text
' with its own status in menu, tab, group order.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

Namespace Lexicon
    ''' <summary>
    ''' Menu names use the base found/changed counters. Tab and group names each have their own
    ''' inner info. Each of the three gives one message line and one status.
    ''' </summary>
    Public Class LexiconConversionConfigAssistantTaskInfo
        Inherits LexiconConversionTaskGroupInfo
        ''' <summary>
        ''' {0} receives "translation" or "creation" and {1} the project name, and the result is
        ''' passed to the base class as the title.
        ''' </summary>
        Public Const TitleFormat As String = "Lexicon {0} of configuration assistant in gfx project {1}"
        ''' <summary>
        ''' Formatted once in the constructor with the verb, "{0}" and "{1}", so {2} becomes a
        ''' literal {1} and {1} a literal {0}. For example, the tail becomes ": {1} on {0}." and the
        ''' text still holds two placeholders.
        ''' </summary>
        Public Const MessageFormat As String = "Total configuration assistant menu name lexicons {0}: {2} on {1}."
        Public Const TabTaskMessageFormat As String = "Total configuration assistant tab name lexicons {0}: {2} on {1}."
        Public Const GroupTaskMessageFormat As String = "Total configuration assistant group name lexicons {0}: {2} on {1}."

        ''' <summary>
        ''' Holds the tab counters and message; it gets an empty title because only its message and
        ''' status are reported here.
        ''' </summary>
        Private m_Tabs As LexiconConversionTaskInfo
        Private m_Groups As LexiconConversionTaskInfo

        ''' <summary>
        ''' Menus reuse the inherited counters, so MenusFound and ItemsFound are one value and
        ''' setting either changes both.
        ''' </summary>
        Public Property MenusFound As Int32
            Get
                Return MyBase.ItemsFound
            End Get
            Set(value As Int32)
                MyBase.ItemsFound = value
            End Set
        End Property

        Public Property MenusChanged As Int32
            Get
                Return MyBase.ItemsChanged
            End Get
            Set(value As Int32)
                MyBase.ItemsChanged = value
            End Set
        End Property


        ''' <summary>
        ''' Forwards to m_Tabs, so tab counts are stored only in that inner info and never touch the
        ''' inherited counters.
        ''' </summary>
        Public Property TabsFound As Int32
            Get
                Return Me.m_Tabs.ItemsFound
            End Get
            Set(value As Int32)
                Me.m_Tabs.ItemsFound = value
            End Set
        End Property

        Public Property TabsChanged As Int32
            Get
                Return Me.m_Tabs.ItemsChanged
            End Get
            Set(value As Int32)
                Me.m_Tabs.ItemsChanged = value
            End Set
        End Property

        Public Property GroupsFound As Int32
            Get
                Return Me.m_Groups.ItemsFound
            End Get
            Set(value As Int32)
                Me.m_Groups.ItemsFound = value
            End Set
        End Property

        Public Property GroupsChanged As Int32
            Get
                Return Me.m_Groups.ItemsChanged
            End Get
            Set(value As Int32)
                Me.m_Groups.ItemsChanged = value
            End Set
        End Property

        Public Overrides ReadOnly Property Message As String
            Get
                Return $"{MyBase.Message}{Environment.NewLine}{Me.m_Tabs.Message}{Environment.NewLine}{Me.m_Groups.Message}"
            End Get
        End Property

        ''' <summary>
        ''' Keeps the three parts apart so each line carries its own status, unlike Message, which
        ''' merges the texts, and Status, which merges the flags. The array always has three
        ''' entries, in menu, tab, group order.
        ''' </summary>
        Public Overrides Function MessageArrey() As System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)()
            Return New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)() {
                 New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)(MyBase.Status(), MyBase.Message),
                    New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)(Me.m_Tabs.Status(), Me.m_Tabs.Message),
                    New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)(Me.m_Groups.Status(), Me.m_Groups.Message)}
        End Function

        Public Overrides Function Status() As LexiconConversionStatus
            ' The result is the OR of all three parts, so a warning in any one category shows in
            ' the overall status.
            Return MyBase.Status() Or Me.m_Tabs.Status() Or Me.m_Groups.Status()
        End Function

        ''' <summary>
        ''' All three infos get the same infoType and a Warning status argument whatever the
        ''' translation flag is; only the verb in the title and messages depends on it.
        ''' </summary>
        Public Sub New(ByVal projectName As String, ByVal translation As Boolean, ByVal infoType As LexiconConversionStatus)
            MyBase.New(String.Format(TitleFormat, If(translation, "translation", "creation"), projectName),
                       String.Format(MessageFormat, If(translation, "translated", "created"), "{0}", "{1}"),
                       infoType, LexiconConversionStatus.Warning)

            Me.m_Tabs = New LexiconConversionTaskInfo("",
                                                      String.Format(TabTaskMessageFormat, If(translation, "translated", "created"), "{0}", "{1}"), infoType, LexiconConversionStatus.Warning)

            Me.m_Groups = New LexiconConversionTaskInfo("",
                                                        String.Format(GroupTaskMessageFormat, If(translation, "translated", "created"), "{0}", "{1}"), infoType, LexiconConversionStatus.Warning)
        End Sub

        ''' <summary>
        ''' Only an exact match on the runtime type is counted. Subclasses and any other node type
        ''' are ignored without any sign.
        ''' </summary>
        Public Sub Found(type As Type)
            If type Is GetType(DefaultLayoutExplorerBarItemsNode) Then
                ' The increment goes through the property and so lands in the inherited counter,
                ' while the tab and group branches write into their inner infos.
                Me.MenusFound += 1
            ElseIf type Is GetType(DefaultLayoutTabContainerNode) Then
                Me.TabsFound += 1
            ElseIf type Is GetType(DefaultLayoutEditorGroupNode) Then
                Me.GroupsFound += 1
            End If
        End Sub

        ''' <summary>
        ''' Uses the same exact type matching as Found, so a node counted as found is counted as
        ''' changed in the same category.
        ''' </summary>
        Public Sub Changed(type As Type)
            If type Is GetType(DefaultLayoutExplorerBarItemsNode) Then
                Me.MenusChanged += 1
            ElseIf type Is GetType(DefaultLayoutTabContainerNode) Then
                Me.TabsChanged += 1
            ElseIf type Is GetType(DefaultLayoutEditorGroupNode) Then
                Me.GroupsChanged += 1
            End If
        End Sub
    End Class
End Namespace
