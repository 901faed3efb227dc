' Gathers lexicon conversion counts for the variables of one graphics project, keeping one
' sub-info for each kind of lexicon: display names, descriptions, enumerations, enumeration
' members and string values. The constructor writes "translated" or "created" into each sub-info's
' format string. The count properties read and write straight through to those sub-infos, and
' Message, MessageArrey and Status combine them. The enumeration and string value parts count only
' when their found number is above zero, and all three members use the same tests, so the text and
' the status stay in step.
Namespace Lexicon
    Public Class LexiconConversionVariableTaskInfo
        Inherits LexiconConversionTaskGroupInfo
        Public Const TitleFormat As String = "Lexicon {0} of variables in gfx project {1}"
        Public Const MessageFormat As String = " (total variables: {0})."
        Public Const DisplayNameTaskMessageFormat As String = "Total variable display name lexicons {0}: {1} "
        Public Const DescriptionTaskMessageFormat As String = "Total variable description lexicons {0}: {1}."
        Public Const EnumerationTaskMessageFormat As String = " in total enumerations: {0}."
        Public Const EnumerationMembersTaskMessageFormat As String = "Total variable enumeration members lexicons {0}: {2} on {1}"
        Public Const StringValueMessageFormat As String = "Total variable string value lexicons {0}: {2} on {1}."

        ''' <summary>
        ''' Variable totals reuse the inherited item counters, so the base formatting and status
        ''' treat them as this task's own counts.
        ''' </summary>
        Public Property VariablesFound As Integer
            Get
                Return Me.ItemsFound
            End Get
            Set(value As Integer)
                Me.ItemsFound = value
            End Set
        End Property

        Public Property VariablesChanged As Integer
            Get
                Return Me.ItemsChanged
            End Get
            Set(value As Integer)
                Me.ItemsChanged = value
            End Set
        End Property

        Public Property DisplayNameFound As Integer
            Get
                Return Me.m_DisplayName.ItemsFound
            End Get
            Set(value As Integer)
                Me.m_DisplayName.ItemsFound = value
            End Set
        End Property
        Public Property DescriptionChanged As Integer
            Get
                Return Me.m_Description.ItemsChanged
            End Get
            Set(value As Integer)
                Me.m_Description.ItemsChanged = value
            End Set
        End Property

        Public Property DisplayNameChanged As Integer
            Get
                Return Me.m_DisplayName.ItemsChanged
            End Get
            Set(value As Integer)
                Me.m_DisplayName.ItemsChanged = value
            End Set
        End Property
        Public Property DescriptionFound As Integer
            Get
                Return Me.m_Description.ItemsFound
            End Get
            Set(value As Integer)
                Me.m_Description.ItemsFound = value
            End Set
        End Property
        Public Property EnumFound As Integer
            Get
                Return Me.m_Enum.ItemsFound
            End Get
            Set(value As Integer)
                Me.m_Enum.ItemsFound = value
            End Set
        End Property
        Public Property EnumMemberFound As Integer
            Get
                Return Me.m_EnumMembers.ItemsFound
            End Get
            Set(value As Integer)
                Me.m_EnumMembers.ItemsFound = value
            End Set
        End Property
        Public Property StringValueFound As Integer
            Get
                Return Me.m_StringValue.ItemsFound
            End Get
            Set(value As Integer)
                Me.m_StringValue.ItemsFound = value
            End Set
        End Property
        Public Property EnumChanged As Integer
            Get
                Return Me.m_Enum.ItemsChanged
            End Get
            Set(value As Integer)
                Me.m_Enum.ItemsChanged = value
            End Set
        End Property

        Public Property EnumMemberChanged As Integer
            Get
                Return Me.m_EnumMembers.ItemsChanged
            End Get
            Set(value As Integer)
                Me.m_EnumMembers.ItemsChanged = value
            End Set
        End Property
        Public Property StringValueChanged As Integer
            Get
                Return Me.m_StringValue.ItemsChanged
            End Get
            Set(value As Integer)
                Me.m_StringValue.ItemsChanged = value
            End Set
        End Property

        Public Overrides ReadOnly Property Message() As String
            Get
                ' A project with no variables produces no text, even if the sub-info counts were
                ' set.
                If VariablesFound = 0 Then Return String.Empty
                ' Example, a translation with 12 enumeration members found, 10 changed and 3
                ' enumerations: the enumeration line reads "Total variable enumeration members
                ' lexicons translated: 10 on 12 in total enumerations: 3."
                Return String.Format("{0}{1}{2}{3}", m_DisplayName.Message, MyBase.Message, If(m_Enum.ItemsFound > 0, Environment.NewLine & m_EnumMembers.Message & m_Enum.Message, ""), If(m_StringValue.ItemsFound > 0, Environment.NewLine & m_StringValue.Message, ""))
            End Get
        End Property

        ''' <summary>
        ''' All five are created in the constructor, so the pass-through count properties can be
        ''' used as soon as the object exists.
        ''' </summary>
        Private m_Enum As LexiconConversionTaskInfo
        Private m_EnumMembers As LexiconConversionTaskInfo
        Private m_DisplayName As LexiconConversionTaskInfo
        Private m_Description As LexiconConversionTaskInfo
        Private m_StringValue As LexiconConversionTaskInfo

        Public Sub New(projectname As String, translation As Boolean, infoType As LexiconConversionStatus)
            ' The title receives "translation" or "creation" and the project name, and
            ' MessageFormat is passed on to the base class unchanged.
            MyBase.New(String.Format(TitleFormat, If(translation, "translation", "creation"), projectname), MessageFormat, infoType)
            Dim createdTag = If(translation, "translated", "created")
            ' The enumeration template is used as it is, so its {0} later receives the number of
            ' enumerations found. Every sub-info here ends up with error status None, because the
            ' three-argument constructor also passes None. Its Status is therefore None whatever
            ' its counts, and its message never carries the missing-lexicon suffix.
            m_Enum = New LexiconConversionTaskInfo("", EnumerationTaskMessageFormat, infoType, LexiconConversionStatus.None)
            ' The tag fills {0}, and "{0}" and "{1}" are passed back in so the placeholders
            ' survive for the later format with the found and changed counts. The order swaps:
            ' "{0}: {2} on {1}" becomes "created: {1} on {0}", which reads as changed on found.
            m_EnumMembers = New LexiconConversionTaskInfo("", String.Format(EnumerationMembersTaskMessageFormat, createdTag, "{0}", "{1}"), infoType)
            ' Display name and description templates keep only {1}, so their text shows only the
            ' changed count, for example "Total variable display name lexicons created: 8 ".
            m_DisplayName = New LexiconConversionTaskInfo("", String.Format(DisplayNameTaskMessageFormat, createdTag, "{1}"), infoType)
            m_Description = New LexiconConversionTaskInfo("", String.Format(DescriptionTaskMessageFormat, createdTag, "{1}"), infoType)
            m_StringValue = New LexiconConversionTaskInfo("", String.Format(StringValueMessageFormat, createdTag, "{0}", "{1}"), infoType)
        End Sub

        Public Overrides Function MessageArrey() As KeyValuePair(Of LexiconConversionStatus, String)()
            Dim result As New List(Of KeyValuePair(Of LexiconConversionStatus, String))
            ' The first entry is always present and pairs the display name status with its text
            ' followed by the base message.
            result.Add(New KeyValuePair(Of LexiconConversionStatus, String)(m_DisplayName.Status(), (m_DisplayName.Message & MyBase.Message)))
            If m_Enum.ItemsFound > 0 Then
                result.Add(New KeyValuePair(Of LexiconConversionStatus, String)(m_EnumMembers.Status(), String.Format(String.Format("{0}{1}", m_EnumMembers.Message, m_Enum.Message))))
            End If
            If m_StringValue.ItemsFound > 0 Then
                result.Add(New KeyValuePair(Of LexiconConversionStatus, String)(m_StringValue.Status(), String.Format(String.Format("{0}", m_StringValue.Message))))
            End If
            Return result.ToArray
        End Function

        Public Overrides Function Status() As LexiconConversionStatus
            ' The status combines the statuses of the parts that Message shows, with the display
            ' name part always included.
            Dim internalResult = m_DisplayName.Status()
            If m_Enum.ItemsFound > 0 Then internalResult = internalResult Or m_EnumMembers.Status()
            If m_StringValue.ItemsFound > 0 Then internalResult = internalResult Or m_StringValue.Status()
            Return internalResult
        End Function
    End Class
End Namespace
