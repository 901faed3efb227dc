' Collects the lexicon conversion counts for one DG5 project and turns them into report text and a
' combined status. Custom lexicon counts live in the inherited group info. Three private task
' infos hold the data tree folder names, the resource names and the bindings, and the binding
' count is what the other two are measured against. Message gives one block of text, MessageArrey
' gives one status and text pair per report line, and Status folds the same sources into one flag
' value. The binding lines appear only when at least one binding was found, and the custom lexicon
' line only when custom lexicons were found.
Namespace Lexicon
    Public Class LexiconConversionDG5TaskInfo
        Inherits LexiconConversionTaskGroupInfo
        ''' <summary>
        ''' {0} receives "translation" or "creation" and {1} the project name, for example "Lexicon
        ''' translation of DG5 project file Plant".
        ''' </summary>
        Public Const TitleFormat As String = "Lexicon {0} of DG5 project file {1}"
        ''' <summary>
        ''' Appended directly after the folder-name and resource-name texts, so it begins with a
        ''' space and closes each of those sentences with ").".
        ''' </summary>
        Public Const BindingMessageFormat As String = " (total ECLYPSE Designer data tree bindings: {0})."
        ''' <summary>
        ''' For these three formats the constructor fills {0} at once with "translated" or "created"
        ''' and passes the literal "{0}" and "{1}" as arguments. The stored text becomes "Total ...
        ''' translated: {1} on {0}", so the value later given as the first argument lands after
        ''' "on".
        ''' </summary>
        Public Const EnvysionFolderNamesTaskMessageFormat As String = "Total ECLYPSE Designer data tree folder name lexicons {0}: {2} on {1}"
        Public Const BindingResourceTaskMessageFormat As String = "Total resource name lexicons {0}: {2} on {1}"
        Public Const CustomLexiconsTaskMessageFormat As String = "Total custom lexicons {0}: {2} on {1}"


        ''' <summary>
        ''' All three are created in the constructor, so they are never Nothing once an instance
        ''' exists.
        ''' </summary>
        Private m_BindingFolderNames As LexiconConversionTaskInfo
        Private m_Bindings As LexiconConversionTaskInfo
        Private m_BindingResourceNames As LexiconConversionTaskInfo

        ''' <summary>
        ''' When True, having fewer resource names than bindings adds a warning in Status and in
        ''' MessageArrey.
        ''' </summary>
        Private _ResourceNameShouldPresent As Boolean

        Public Property ResourceNameShouldPresent As Boolean
            Get
                Return Me._ResourceNameShouldPresent
            End Get
            Set(value As Boolean)
                Me._ResourceNameShouldPresent = value
            End Set
        End Property

        ''' <summary>
        ''' These counter properties read and write straight through to the sub-infos, so a value
        ''' set here is the value those infos use in their own messages and statuses.
        ''' </summary>
        Public Property BindingFolderNamesFound As Int32
            Get
                Return Me.m_BindingFolderNames.ItemsFound
            End Get
            Set(value As Int32)
                Me.m_BindingFolderNames.ItemsFound = value
            End Set
        End Property

        Public Property BindingFolderNamesChanged As Int32
            Get
                Return Me.m_BindingFolderNames.ItemsChanged
            End Get
            Set(value As Int32)
                Me.m_BindingFolderNames.ItemsChanged = value
            End Set
        End Property

        Public Property BindingResourceNamesFound As Int32
            Get
                Return Me.m_BindingResourceNames.ItemsFound
            End Get
            Set(value As Int32)
                Me.m_BindingResourceNames.ItemsFound = value
            End Set
        End Property

        Public Property BindingResourceNamesChanged As Int32
            Get
                Return Me.m_BindingResourceNames.ItemsChanged
            End Get
            Set(value As Int32)
                Me.m_BindingResourceNames.ItemsChanged = value
            End Set
        End Property

        Public Property BindingsFound As Int32
            Get
                Return Me.m_Bindings.ItemsFound
            End Get
            Set(value As Int32)
                Me.m_Bindings.ItemsFound = value
            End Set
        End Property

        Public Property BindingsChanged As Int32
            Get
                Return Me.m_Bindings.ItemsChanged
            End Get
            Set(value As Int32)
                Me.m_Bindings.ItemsChanged = value
            End Set
        End Property

        ''' <summary>
        ''' Custom lexicons use the inherited counters, so these two properties and the base message
        ''' describe the same count.
        ''' </summary>
        Public Property CustomLexiconsFound As Int32
            Get
                Return ItemsFound
            End Get
            Set(value As Int32)
                ItemsFound = value
            End Set
        End Property

        Public Property CustomLexiconsChanged As Int32
            Get
                Return ItemsChanged
            End Get
            Set(value As Int32)
                ItemsChanged = value
            End Set
        End Property

        Public Overrides ReadOnly Property Message As String
            Get
                ' Both binding lines end with the bindings message, so the total binding count is
                ' repeated after each. When bindings exist, the order is folder names, then a line
                ' break and resource names, then a line break and the custom lexicon line if there
                ' are custom lexicons.
                Return String.Format("{0}{1}{2}",
                    If(Me.m_Bindings.ItemsFound > 0, Me.m_BindingFolderNames.Message & Me.m_Bindings.Message, ""),
                    If(Me.m_Bindings.ItemsFound > 0, Environment.NewLine & Me.m_BindingResourceNames.Message & Me.m_Bindings.Message, ""),
                    If(CustomLexiconsFound > 0, Environment.NewLine & MyBase.Message, ""))

            End Get
        End Property

        Public Overrides Function MessageArrey() As System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)()
            Dim messages As System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)) = New System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String))()

            If Me.m_Bindings.ItemsFound > 0 Then
                ' This flag is applied below to the resource-name entry. It is Warning when
                ' bindings outnumber resource names and ResourceNameShouldPresent is set, for
                ' example 10 bindings against 7 resource names.
                Dim folderNamesStatus As LexiconConversionStatus = If(
                    Me.m_Bindings.ItemsFound > Me.m_BindingResourceNames.ItemsFound AndAlso Me.ResourceNameShouldPresent,
                    LexiconConversionStatus.Warning, LexiconConversionStatus.None)

                ' Warning on the folder-name entry when bindings outnumber folder names, for
                ' example 10 bindings against 9 folder names.
                Dim bindingsStatus As LexiconConversionStatus = If(Me.m_Bindings.ItemsFound > Me.m_BindingFolderNames.ItemsFound,
                    LexiconConversionStatus.Warning, LexiconConversionStatus.None)
                ' Each entry combines its sub-info's own status with the shortfall flag computed
                ' above, using Or.
                messages.AddRange(New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)() {
                    New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)(
                                    Me.m_BindingFolderNames.Status() Or bindingsStatus,
                                    String.Format($"{Me.m_BindingFolderNames.Message}{Me.m_Bindings.Message}")),
                                    New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)(
                                    Me.m_BindingResourceNames.Status() Or folderNamesStatus,
                                    String.Format($"{Me.m_BindingResourceNames.Message}{Me.m_Bindings.Message}"))})
            End If

            If CustomLexiconsFound > 0 Then
                messages.Add(New System.Collections.Generic.KeyValuePair(Of LexiconConversionStatus, String)(MyBase.Status(), MyBase.Message))
            End If


            Return messages.ToArray()
        End Function

        Public Overrides Function Status() As LexiconConversionStatus

            Dim result As LexiconConversionStatus = LexiconConversionStatus.None

            ' The binding sub-infos affect the result only when bindings exist, so in a project
            ' with no bindings their statuses are ignored.
            If Me.m_Bindings.ItemsFound > 0 Then
                result = (result Or Me.m_BindingFolderNames.Status() Or Me.m_BindingResourceNames.Status())
                ' This is the same resource-name shortfall rule that MessageArrey uses. For
                ' example, 7 resource names for 10 bindings adds Warning when
                ' ResourceNameShouldPresent is True.
                If Me.m_BindingResourceNames.ItemsFound < Me.m_Bindings.ItemsFound AndAlso Me.ResourceNameShouldPresent Then
                    result = result Or LexiconConversionStatus.Warning
                End If
            End If

            ' With no bindings and no custom lexicons the result stays None.
            If CustomLexiconsFound > 0 Then
                result = result Or MyBase.Status()
            End If

            Return result
        End Function


        Public Sub New(projectName As String, translation As Boolean, infoType As LexiconConversionStatus)
            ' Only the base receives a title; the sub-infos get an empty one. The base and the two
            ' name sub-infos pass Warning as the last constructor argument, while the bindings
            ' sub-info uses the shorter constructor.
            MyBase.New(
                String.Format(TitleFormat, If(translation, "translation", "creation"),
                    projectName),
                String.Format(CustomLexiconsTaskMessageFormat, If(translation, "translated", "created"), "{0}", "{1}"),
                infoType, LexiconConversionStatus.Warning
                )
            Me.m_BindingFolderNames = New LexiconConversionTaskInfo("",
                String.Format(EnvysionFolderNamesTaskMessageFormat, If(translation, "translated", "created"), "{0}", "{1}"),
                infoType, LexiconConversionStatus.Warning
                )
            Me.m_BindingResourceNames = New LexiconConversionTaskInfo("",
                String.Format(BindingResourceTaskMessageFormat, If(translation, "translated", "created"), "{0}", "{1}"),
                infoType, LexiconConversionStatus.Warning)

            Me.m_Bindings = New LexiconConversionTaskInfo("", BindingMessageFormat, infoType)
        End Sub
    End Class
End Namespace
