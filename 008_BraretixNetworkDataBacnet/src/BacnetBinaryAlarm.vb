' Holds the alarm state of a binary object read from a BACnet device, adding its present value,
' alarm value and active and inactive texts to what the base alarm keeps. The alarm manager first
' builds it from an enrollment summary entry, then asks GetExtraPropertiesToRead which properties
' to fetch for its detail level. It reads them all in one batch and passes each result back
' through SetExtraPropertyValue. A value that came back as an Error is replaced by a default or
' ignored, and references this class does not handle go to the base class.
Imports System
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus

Public Class BacnetBinaryAlarm
    Inherits BacnetAlarm

#Region "Private Members"

    Private m_PresentValue As BinaryPV
    ''' <summary>
    ''' Stays empty until an Exhaustive read sets it; a failed read sets "Active" instead.
    ''' </summary>
    Private m_ActiveText As String = String.Empty
    Private m_InactiveText As String = String.Empty
    Private m_AlarmValue As BinaryPV

#End Region

#Region "Properties"

    ''' <summary>
    ''' The value of the present value property when the alarm was reported.
    ''' </summary>
    Public ReadOnly Property PresentValue As BinaryPV
        Get
            Return m_PresentValue
        End Get
    End Property


    ''' <summary>
    ''' The active text of the binary object.
    ''' </summary>
    Public ReadOnly Property ActiveText As String
        Get
            Return m_ActiveText
        End Get
    End Property

    ''' <summary>
    ''' The inactive text of the binary object.
    ''' </summary>
    Public ReadOnly Property InactiveText As String
        Get
            Return m_InactiveText
        End Get
    End Property

    ''' <summary>
    ''' The binary state that triggers the alarm.
    ''' </summary>
    Public ReadOnly Property AlarmValue As BinaryPV
        Get
            Return m_AlarmValue
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(device As BacnetDevice, entry As EnrollmentSummaryEntry)
        MyBase.New(device, entry)
        
    End Sub

#End Region

#Region "Base Override"

    Friend Overrides Function GetExtraPropertiesToRead(detailLevel As AlarmManagerDetailLevel) As List(Of ObjectPropertyReference)

        ' The base list already holds AckedTransitions and EventTimeStamps at Basic and TimeDelay
        ' at Exhaustive; these are appended so one batched read covers them all.
        Dim properties As List(Of ObjectPropertyReference) = MyBase.GetExtraPropertiesToRead(detailLevel)

        If detailLevel >= AlarmManagerDetailLevel.Basic Then

            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.PresentValue))

        End If

        If detailLevel = AlarmManagerDetailLevel.Exhaustive Then

            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.AlarmValue))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.ActiveText))
            properties.Add(New ObjectPropertyReference(ObjectIdentifier, PropertyIdentifier.InactiveText))

        End If

        Return properties
    End Function

    Friend Overrides Sub SetExtraPropertyValue(propertyReference As ObjectPropertyReference, propertyValue As Object)
        Select Case propertyReference.PropertyIdentifier

            Case PropertyIdentifier.PresentValue
                ' A read error leaves the default value in place.
                If Not TypeOf propertyValue Is [Error] Then m_PresentValue = propertyValue

            Case PropertyIdentifier.ActiveText
                m_ActiveText = If(TypeOf propertyValue Is [Error], "Active", propertyValue)

            Case PropertyIdentifier.InactiveText
                m_InactiveText = If(TypeOf propertyValue Is [Error], "Inactive", propertyValue)

            Case PropertyIdentifier.AlarmValue
                ' A failed read assumes Active as the alarming state.
                m_AlarmValue = If(TypeOf propertyValue Is [Error], BinaryPV.Active, propertyValue)

            ' The base handles AckedTransitions, EventTimeStamps and TimeDelay and ignores any
            ' other property.
            Case Else
                MyBase.SetExtraPropertyValue(propertyReference, propertyValue)

        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Lets the base PresentValue property expose the BinaryPV as an Object.
    ''' </summary>
    Protected Overrides Function GetPresentValue() As Object
        Return Me.PresentValue
    End Function

End Class
