' Counts lexicon conversions of custom enumerations and their members for one project. Enumeration
' counts use the inherited counters and member counts use a single inner
' LexiconConversionTaskInfo, with the four properties forwarding to the matching store. Status ORs
' both statuses, Message joins both texts and appends the enumeration total, and MessageArrey
' returns the two parts separately with their own statuses.
Namespace Lexicon
    ''' <summary>
    ''' Enumeration names use the base found/changed counters. Enumeration members are counted in a
    ''' separate inner info, and both feed the status and the messages.
    ''' </summary>
    Public Class LexiconConversionEnumerationTaskInfo
        Inherits LexiconConversionTaskGroupInfo

        Public Const TitleFormat As String = "Lexicon {0} of enumerations in gfx project {1}"
        Public Const MessageFormat As String = "Total custom enumeration name lexicons {0}: {2} on {1}."
        ''' <summary>
        ''' Formatted in the constructor like MessageFormat, so {2} and {1} are replaced by literal
        ''' {1} and {0} placeholders.
        ''' </summary>
        Public Const EnumerationMembersTaskMessageFormat As String = "Total enumeration member lexicons {0}: {2} on {1}"

        Private m_EnumMembers As LexiconConversionTaskInfo

        ''' <summary>
        ''' Same storage as the inherited ItemsFound. This value is also the total that Message and
        ''' MessageArrey append to the member line.
        ''' </summary>
        Public Property EnumerationsFound() As Int32
            Get
                Return ItemsFound
            End Get
            Set
                ItemsFound = value
            End Set
        End Property

        Public Property EnumerationsChanged() As Int32
            Get
                Return ItemsChanged
            End Get
            Set
                ItemsChanged = value
            End Set
        End Property

        ''' <summary>
        ''' Forwards to m_EnumMembers, so member counts never mix with the enumeration counts held
        ''' in the base.
        ''' </summary>
        Public Property EnumMemberFound() As Int32
            Get
                Return Me.m_EnumMembers.ItemsFound
            End Get
            Set
                Me.m_EnumMembers.ItemsFound = Value
            End Set
        End Property

        Public Property EnumMemberChanged() As Int32
            Get
                Return Me.m_EnumMembers.ItemsChanged
            End Get
            Set
                Me.m_EnumMembers.ItemsChanged = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Message() As String
            Get
                ' The member format has no trailing period, so the total is appended as the end of
                ' the same sentence.
                Return $"{MyBase.Message}{Environment.NewLine}{m_EnumMembers.Message} on total enumerations: {EnumerationsFound}."

            End Get
        End Property

        ''' <summary>
        ''' Unlike the configuration assistant info, the status argument depends on the mode:
        ''' Warning when translating and None when creating. The same value goes to both the base
        ''' and the member info.
        ''' </summary>
        Public Sub New(projectName As String, translation As Boolean, infoType As LexiconConversionStatus)
            MyBase.New(
                String.Format(TitleFormat, If(translation, "translation", "creation"),
                    projectName),
                String.Format(MessageFormat, If(translation, "translated", "created"), "{0}", "{1}"),
                infoType, If(translation, LexiconConversionStatus.Warning, LexiconConversionStatus.None)
                )

            Me.m_EnumMembers = New LexiconConversionTaskInfo("",
                String.Format(EnumerationMembersTaskMessageFormat, If(translation, "translated", "created"), "{0}", "{1}"),
                infoType, If(translation, LexiconConversionStatus.Warning, LexiconConversionStatus.None))
        End Sub

        Public Overrides Function MessageArrey() _
            As KeyValuePair(Of LexiconConversionStatus, String)()
            Dim statusMessages As List(Of KeyValuePair(Of LexiconConversionStatus, String)) _
                    = New List(Of KeyValuePair(Of LexiconConversionStatus, String))()
            statusMessages.Add(New KeyValuePair(Of LexiconConversionStatus, String)(MyBase.Status(),
                MyBase.Message))
            ' Trims leading and trailing periods from the member message before appending the
            ' total, and labels it "total enums" instead of the "total enumerations" used by
            ' Message. For example, with 4 enumerations the line ends "on total enums: 4".
            statusMessages.Add(New KeyValuePair(Of LexiconConversionStatus, String)(Me.m_EnumMembers.Status(),
                String.Format($"{Me.m_EnumMembers.Message.Trim("."c)} on total enums: {EnumerationsFound}")))
            ' Always two entries: enumeration names first, then members.
            Return statusMessages.ToArray()
        End Function

        ''' <summary>
        ''' The overall status has to include the member info, or warnings and errors found only
        ''' among members would be lost.
        ''' </summary>
        Public Overrides Function Status() As LexiconConversionStatus
            Return MyBase.Status() Or Me.m_EnumMembers.Status()
        End Function
    End Class
End Namespace
