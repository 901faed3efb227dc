' Counts how often each distinct detail message occurs during a lexicon conversion and renders
' each message with its count. The group info keys the statistic entries by the message text
' formatted with its arguments. It creates an entry on the first UpdateInfo for a key and steps
' that entry's counter on every call. GetDetailInfos then exposes the entries to the walks that
' compute status and collect errors.
Namespace Lexicon
    Public Class LexiconConversionTaskStatisticInfo
        Inherits LexiconConversionTaskInfo

        Private m_VisitedNumber As Int32
        Private m_TextFormat As String
        Private m_Arguments As String()
        Private m_NumberIndex As Int32
        ''' <summary>
        ''' Format for the count text placed into the argument slot; it must keep {0} for the count
        ''' to show.
        ''' </summary>
        Private m_CustomVisitNumberInterpretation As String = ", total requests {0}, "

        Public Property VisitedNumber As Int32
            Get
                Return Me.m_VisitedNumber
            End Get
            Set(value As Int32)
                Me.m_VisitedNumber = value
            End Set
        End Property

        Public Property CustomNumberInterpret As String
            Get
                Return Me.m_CustomVisitNumberInterpretation
            End Get
            Set(value As String)
                Me.m_CustomVisitNumberInterpretation = value
            End Set
        End Property

        Public Sub New(textFormat As String, arguments As String(), numberIndex As Int32,
                       infoType As LexiconConversionStatus)
            MyBase.New("", "", infoType, LexiconConversionStatus.None)
            Me.m_TextFormat = textFormat
            ' Cloned so that later changes to the caller's array do not alter this entry's text.
            Me.m_Arguments = DirectCast(arguments.Clone(), String())
            Me.m_NumberIndex = numberIndex
        End Sub

        Public Sub [Step]()
            Me.m_VisitedNumber += 1
        End Sub


        Public Overrides ReadOnly Property Message As String
            Get
                ' Works on a copy, so the stored arguments stay as given and each read inserts the
                ' current count afresh. For example, format "Missing {0}{1}", arguments {"Pump",
                ' ""}, index 1 and three steps give "Missing Pump, total requests 3, ". With no
                ' steps the slot is empty. numberIndex must be a valid index into the arguments.
                Dim textArguments As String() = DirectCast(Me.m_Arguments.Clone(), String())
                textArguments(m_NumberIndex) = If(Me.VisitedNumber > 0, String.Format(CustomNumberInterpret, Me.VisitedNumber), "")
                Return String.Format(Me.m_TextFormat, textArguments)
            End Get
        End Property
    End Class

    Public Class LexiconConversionTaskGroupInfo
        Inherits LexiconConversionTaskInfo

        Private m_LexiconStatistics As Dictionary(Of String, LexiconConversionTaskStatisticInfo)

        Public ReadOnly Property LexiconStatistics As Dictionary(Of String, LexiconConversionTaskStatisticInfo)
            Get
                Return Me.m_LexiconStatistics
            End Get
        End Property

        Public Sub New(title As String, message As String, infoType As LexiconConversionStatus,
                       defaultErrorStatus As LexiconConversionStatus)
            MyBase.New(title, message, infoType, defaultErrorStatus)
            Me.m_LexiconStatistics = New Dictionary(Of String, LexiconConversionTaskStatisticInfo)
        End Sub

        Public Sub New(title As String, message As String, infoType As LexiconConversionStatus)
            Me.New(title, message, infoType, LexiconConversionStatus.None)
        End Sub

        Public Sub UpdateInfo(textFormat As String, arguments As String(), numberIndex As Int32,
                              Optional status As LexiconConversionStatus = LexiconConversionStatus.None)
            ' The key is built from the arguments exactly as passed, including the value at
            ' numberIndex, so calls with the same format and arguments share one counter. The
            ' status applies only when the entry is created; later calls with a different status
            ' keep the first one.
            Dim key As String = String.Format(textFormat, arguments)
            If Not Me.LexiconStatistics.ContainsKey(key) Then
                Me.LexiconStatistics(key) = New LexiconConversionTaskStatisticInfo(textFormat, arguments, numberIndex,
                                                                                   status)
            End If
            Me.LexiconStatistics(key).Step()
        End Sub


        Public Overrides Function HaveDetailInfos() As Boolean
            Return Me.LexiconStatistics.Count > 0
        End Function

        Public Overrides Function GetDetailInfos() As IEnumerable(Of LexiconConversionTaskStatisticInfo)
            ' Returns the dictionary's live value collection, not a copy.
            Return Me.m_LexiconStatistics.Values
        End Function
    End Class
End Namespace
