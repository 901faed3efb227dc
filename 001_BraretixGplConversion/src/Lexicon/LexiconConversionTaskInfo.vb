' Holds the counts of one lexicon conversion task, items found against items changed, and turns
' them into a status and a line of text. Status returns the error status given at construction
' only when the two counts differ. Message adds a missing-count suffix in that case. MessageArrey
' and GetSummary return that status, combined with the info type, as a single pair with the
' message, and derived classes override them to report several sub-tasks.
Namespace Lexicon
    Public Class LexiconConversionTaskInfo
        Inherits LexiconConversionInfoArgs

        Public Const DetailTextHeader As String = "---> "
        Public ReadOnly Property [Date] As Date
            Get
                Return Me.m_Date
            End Get
        End Property

        Private m_ItemsFound As Integer
        Private m_ItemsChanged As Integer
        ''' <summary>
        ''' Both constructors overwrite this initial value, so an instance built with the
        ''' three-argument constructor ends up with None, not Warning.
        ''' </summary>
        Private m_ErrorStatus As LexiconConversionStatus = LexiconConversionStatus.Warning
        Private m_Date As Date

        Public Property ItemsFound As Integer
            Get
                Return Me.m_ItemsFound
            End Get
            Set(value As Integer)
                Me.m_ItemsFound = value
            End Set
        End Property

        Public Property ItemsChanged As Integer
            Get
                Return Me.m_ItemsChanged
            End Get
            Set(value As Integer)
                Me.m_ItemsChanged = value
            End Set
        End Property

        Public Overrides ReadOnly Property Message() As String
            Get
                ' MyClass binds to this class's Status even when a derived class overrides it, so
                ' the suffix depends only on this object's own counts and error status. Example:
                ' found 10, changed 7 and error status Warning give the formatted base text
                ' followed by " ---> Warning : 3 lexicons are missing."
                If (MyClass.Status() And (LexiconConversionStatus.Error Or LexiconConversionStatus.Warning)) > 0 Then
                    Dim errorMotif = If((MyClass.Status() And LexiconConversionStatus.Error) > 0, "Error", "Warning")
                    Return String.Format(String.Format("{0} {1}{2} : {3} lexicons are missing.", String.Format(MyBase.Message, ItemsFound, ItemsChanged), DetailTextHeader, errorMotif, (ItemsFound - ItemsChanged)))
                Else
                    ' The base message is used as a format string whose {0} receives ItemsFound
                    ' and {1} receives ItemsChanged.
                    Return String.Format(MyBase.Message, ItemsFound, ItemsChanged)
                End If
            End Get
        End Property
        Public Sub New(title As String, message As String, infoType As LexiconConversionStatus, defaultErrorStatus As LexiconConversionStatus)
            MyBase.New(title, message, infoType)
            m_ErrorStatus = defaultErrorStatus
            m_Date = Now()
        End Sub

        Public Sub New(title As String, message As String, infoType As LexiconConversionStatus)
            Me.New(title, message, infoType, LexiconConversionStatus.None)
        End Sub

        Public Overridable Function Status() As LexiconConversionStatus
            ' With error status None, a count mismatch still yields None.
            If m_ItemsChanged <> m_ItemsFound Then Return m_ErrorStatus
            Return LexiconConversionStatus.None
        End Function

        Public Overridable Function MessageArrey() As KeyValuePair(Of LexiconConversionStatus, String)()
            Return New KeyValuePair(Of LexiconConversionStatus, String)() {New KeyValuePair(Of LexiconConversionStatus, String)(Status() Or InfoType, Message)}
        End Function

        Public Overridable Function HaveDetailInfos() As Boolean
            Return False
        End Function

        Public Overridable Function GetDetailInfos() As IEnumerable(Of LexiconConversionTaskStatisticInfo)
            Return New LexiconConversionTaskStatisticInfo() {}
        End Function

        'regroup multiple info in one for summary 
        Public Overridable Function GetSummary() As KeyValuePair(Of LexiconConversionStatus, String)()
            Return MessageArrey()
        End Function
    End Class
End Namespace
