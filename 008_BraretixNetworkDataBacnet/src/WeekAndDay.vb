' Keeps a week-and-day pattern in two synchronised forms: a three-byte array that is the encoded
' single member, and separate Month, Week and DayOfWeek properties. OnPropertyChanged copies each
' change from one form to the other. A flag stops the copies from triggering each other in a loop.
' The properties are created in InitializeProperties rather than at declaration.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

<AsnSingleMemberWrapper()> Public Class WeekAndDay
    Inherits BacnetObject

    ''' <summary>
    ''' Only this byte array carries the AsnMember attribute. Byte 0 holds the month, byte 1 the
    ''' week and byte 2 the day of the week.
    ''' </summary>
    <AsnMember()> Private m_BinaryData As GenericBacnetProperty(Of Byte())

    Private m_Month As GenericBacnetProperty(Of WeekAndDayMonth)
    Public Property Month As WeekAndDayMonth
        Get
            Return m_Month.Value
        End Get
        Set(value As WeekAndDayMonth)
            m_Month.Value = value
        End Set
    End Property

    Private m_Week As GenericBacnetProperty(Of WeekAndDayWeek)
    Public Property Week As WeekAndDayWeek
        Get
            Return m_Week.Value
        End Get
        Set(value As WeekAndDayWeek)
            m_Week.Value = value
        End Set
    End Property

    Private m_DayOfWeek As GenericBacnetProperty(Of BacnetDayOfWeek)
    Public Property DayOfWeek As BacnetDayOfWeek
        Get
            Return m_DayOfWeek.Value
        End Get
        Set(value As BacnetDayOfWeek)
            m_DayOfWeek.Value = value
        End Set
    End Property

    Public ReadOnly Property BinaryData As Byte()
        Get
            Return m_BinaryData.Value
        End Get
    End Property

    Public ReadOnly Property MonthProperty As GenericBacnetProperty(Of WeekAndDayMonth)
        Get
            Return m_Month
        End Get
    End Property

    Public ReadOnly Property WeekProperty As GenericBacnetProperty(Of WeekAndDayWeek)
        Get
            Return m_Week
        End Get
    End Property

    Public ReadOnly Property DayOfWeekProperty As GenericBacnetProperty(Of BacnetDayOfWeek)
        Get
            Return m_DayOfWeek
        End Get
    End Property

    Private m_ManualChange As Boolean

    ''' <summary>
    ''' The byte array starts as {0, 0, 0}, and Save is called on it so that this initial state is
    ''' stored.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        m_Month = New GenericBacnetProperty(Of WeekAndDayMonth)(Me, "m_Month")
        m_Week = New GenericBacnetProperty(Of WeekAndDayWeek)(Me, "m_Week")
        m_DayOfWeek = New GenericBacnetProperty(Of BacnetDayOfWeek)(Me, "m_DayOfWeek")

        m_BinaryData = New GenericBacnetProperty(Of Byte())(Me, "m_BinaryData")
        m_BinaryData.Value = {0, 0, 0}
        m_BinaryData.Save()
    End Sub

    ''' <summary>
    ''' A change to Month, Week or DayOfWeek writes its byte into the array. A change to the array
    ''' itself copies all three bytes back into the typed properties and saves each of them.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Setting Month, Week or DayOfWeek below raises this event again, and this flag makes
        ' those nested calls return at once.
        If m_ManualChange = True Then
            Exit Sub
        End If

        m_ManualChange = True

        Try
            If e.Property Is MonthProperty Then
                ' CByte throws OverflowException if the enum value is outside 0 to 255. The
                ' Finally block still clears the flag in that case.
                m_BinaryData.Value(0) = CByte(Month)
            ElseIf e.Property Is WeekProperty Then
                m_BinaryData.Value(1) = CByte(Week)
            ElseIf e.Property Is DayOfWeekProperty Then
                m_BinaryData.Value(2) = CByte(DayOfWeek)
            ElseIf e.Property Is m_BinaryData Then
                ' CType from Byte to an enum does not check the value, so any byte is accepted
                ' here. For example, {1, 2, 3} sets Month to 1, Week to 2 and DayOfWeek to 3.
                Month = CType(BinaryData(0), WeekAndDayMonth)
                MonthProperty.Save()
                Week = CType(BinaryData(1), WeekAndDayWeek)
                WeekProperty.Save()
                DayOfWeek = CType(BinaryData(2), BacnetDayOfWeek)
                DayOfWeekProperty.Save()
            End If
            m_BinaryData.Save()

        Finally
            ' The flag is cleared even on failure, so that later changes are still kept in sync.
            m_ManualChange = False
        End Try
    End Sub
End Class
