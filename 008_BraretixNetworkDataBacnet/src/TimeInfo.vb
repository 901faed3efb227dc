' Holds a time of day as hour, minute, second and hundredths, serialized through
' SerializableObject under the element names on each field, and converts to and from
' System.DateTime. ToSystemDate treats the value 255 in hour, minute or second as a wildcard and
' fills it from the current time or with 0.
Imports Braretix.Shared.Serialization

<Serializable()> _
Public Class TimeInfo
    Inherits SerializableObject

    <XmlElementName("Hour")> _
    Private m_Hour As Integer

    <XmlElementName("Minute")> _
    Private m_Minute As Integer

    <XmlElementName("Second")> _
    Private m_Second As Integer

    <XmlElementName("Hundredths")> _
    Private m_Hundredths As Integer

    Public ReadOnly Property Hour() As Integer
        Get
            Return Me.m_Hour
        End Get
    End Property

    Public ReadOnly Property Minute() As Integer
        Get
            Return Me.m_Minute
        End Get
    End Property

    Public ReadOnly Property Second() As Integer
        Get
            Return Me.m_Second
        End Get
    End Property

    Public ReadOnly Property Hundredths() As Integer
        Get
            Return Me.m_Hundredths
        End Get
    End Property

    Public Sub New(ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal hundredths As Integer)
        Me.m_Hour = hour
        Me.m_Minute = minute
        Me.m_Second = second
        Me.m_Hundredths = hundredths
    End Sub

    Public Sub New()
        ' An instance built without arguments holds 1 in all four parts, not zero.
        Me.New(1, 1, 1, 1)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#Region "Conversions from/to System.DateTime"

    Public Shared Function FromSystemDate(ByVal systemDate As System.DateTime) As TimeInfo
        ' Integer division keeps whole hundredths, so 987 ms becomes 98.
        Return New TimeInfo(systemDate.Hour, systemDate.Minute, systemDate.Second, systemDate.Millisecond \ 10)
    End Function

    Public Function ToSystemDate() As System.DateTime
        Return ToSystemDate(True)
    End Function

    ''' <summary>
    ''' Hundredths are dropped and the date part is 1 January of year 1. A wildcard part becomes the
    ''' current value or 0; for example, 255:30:00 with replaceWildcards False gives 00:30:00.
    ''' Values outside the System.DateTime ranges, such as hour 24, make the constructor throw.
    ''' </summary>
    Public Function ToSystemDate(ByVal replaceWildcards As Boolean) As System.DateTime
        Dim hour As Integer = Me.Hour
        If hour = 255 Then
            hour = If(replaceWildcards, System.DateTime.Now.Hour, 0)
        End If

        Dim minute As Integer = Me.Minute
        If minute = 255 Then
            minute = If(replaceWildcards, System.DateTime.Now.Minute, 0)
        End If

        Dim second As Integer = Me.Second
        If second = 255 Then
            second = If(replaceWildcards, System.DateTime.Now.Second, 0)
        End If

        Dim date1 As New System.DateTime(1, 1, 1, hour, minute, second)

        Return date1
    End Function

#End Region

    Public Overrides Function ToString() As String
        Return String.Format("Hour={0}, Minute={1}, Second={2}, Hundredths={3}", Me.m_Hour, Me.m_Minute, Me.m_Second, Me.m_Hundredths)
    End Function

End Class
