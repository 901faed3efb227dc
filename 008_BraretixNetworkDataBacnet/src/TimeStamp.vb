' Stores a timestamp as a choice of three forms: a time of day (tag 0), a sequence number (tag 1)
' or a date and time (tag 2). The wrappers are created only in the InitializeProperties override,
' not by field initializers or the constructors, so every accessor relies on that override having
' run. ToSystemDate and FromSystemDate convert to and from System.DateTime, the latter always
' through the date-and-time form.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnChoice()> _
<Serializable()> _
Public Class TimeStamp
    Inherits BacnetObject

    <NonSerialized()> _
    <AsnTagNumber(0)> _
    Private m_Time As GenericBacnetProperty(Of TimeInfo)

    <NonSerialized()> _
    <AsnTagNumber(1)> _
    Private m_SequenceNumber As GenericBacnetProperty(Of UInt32)

    <NonSerialized()> _
    <AsnTagNumber(2)> _
    Private m_DateTime As GenericBacnetProperty(Of DateTime)

    Public Property Time As TimeInfo
        Get
            Return Me.m_Time.Value
        End Get
        Set(ByVal value As TimeInfo)
            Me.m_Time.Value = value
        End Set
    End Property

    Public Property SequenceNumber As UInt32
        Get
            Return Me.m_SequenceNumber.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_SequenceNumber.Value = value
        End Set
    End Property

    Public Property DateTime As DateTime
        Get
            Return Me.m_DateTime.Value
        End Get
        Set(ByVal value As DateTime)
            Me.m_DateTime.Value = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
        Me.m_Time = New GenericBacnetProperty(Of TimeInfo)(Me, "m_Time")
        Me.m_SequenceNumber = New GenericBacnetProperty(Of UInt32)(Me, "m_SequenceNumber")
        Me.m_DateTime = New GenericBacnetProperty(Of DateTime)(Me, "m_DateTime")
    End Sub

    Public Function ToSystemDate() As System.DateTime
        Return ToSystemDate(True)
    End Function

    Public Function ToSystemDate(ByVal replaceWildcards As Boolean) As System.DateTime
        ' Prefers the date-and-time form over the time form; a timestamp holding only a sequence
        ' number converts to System.DateTime.MinValue.
        If Not Me.m_DateTime.IsNull Then
            Return Me.DateTime.ToSystemDate(replaceWildcards)
        ElseIf Not Me.m_Time.IsNull Then
            Return Me.Time.ToSystemDate(replaceWildcards)
        End If

        Return System.DateTime.MinValue
    End Function

    Public Shared Function FromSystemDate(ByVal systemDate As System.DateTime) As TimeStamp
        Dim ret As New TimeStamp
        ' The fully qualified name selects the package's DateTime type rather than the DateTime
        ' property of this class.
        ret.DateTime = Global.Braretix.Network.Data.Bacnet.DateTime.FromSystemDate(systemDate)

        Return ret
    End Function


End Class
