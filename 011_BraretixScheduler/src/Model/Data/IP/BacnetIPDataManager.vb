' Supplies the BACnet/IP variants of the scheduler's data-manager operations on top of
' DataManager, and constructing one registers it as the shared DataManager.Instance. Generic
' object creation goes through GetInstance, which picks the concrete class from a TypeAttribute on
' the requested type. Calendar existence follows the resource list handed in through
' SetResourceReferences once one is set, and the base class before that.
Imports System.Collections.Generic
Imports System.Reflection

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
    Imports Braretix.Scheduler.Model.Enums

Namespace Model.Data.IP

    ''' <summary>
    ''' Represent a data manager for a BACnet IP device
    ''' </summary>
    Public Class BacnetIPDataManager
        Inherits DataManager

        ''' <summary>
        ''' Extract or set the set of resources required to write the schedules and calendars having a reference to this schedule.
        ''' </summary>
        Public Property SchedulerDimension As BacnetIPSchedulerDimension
            Get
                ' Reads the base property and converts it to the BACnet/IP type. The setter writes
                ' the same base property, so both views share one value.
                Return MyBase.SchedulerDimension
            End Get
            Set(value As BacnetIPSchedulerDimension)
                MyBase.SchedulerDimension = value
            End Set
        End Property

        Public Overloads Property Device As IDevice
            Get
                Return MyBase.Device
            End Get
            Set
                MyBase.Device = Value
            End Set
        End Property

        Private Const FileIndex As Long = 1L

        ''' <summary>
        ''' Stays Nothing until SetResourceReferences runs, and while it is Nothing CalendarExists
        ''' falls back to the base check.
        ''' </summary>
        Private m_CalendareXmlConfigurationResources As List(Of ResourceUsageInfo) = Nothing

        ''' <summary>
        ''' Create an instance of BacnetIPDataManager
        ''' </summary>
        Public Sub New(device As DynamicDevice,
                       dateFormat As String)

            MyBase.New(device, dateFormat)

            ' Each new instance overwrites the shared Instance, so the most recently constructed
            ' manager is the one reached through it.
            DataManager.Instance = Me
        End Sub

        Friend Overrides Function GetObjectInstance(Of T)(ParamArray args() As Object) As T
            Return GetInstance(Of T)(args)
        End Function

        Friend Shared Function GetInstance(Of T)(args() As Object) As T

            ' Tries each TypeAttribute found on T. The first whose BacnetIPType can be built with
            ' args is returned cast to T, and a failed construction is logged before the next
            ' attribute is tried. With no attribute or no success the result is Nothing, the
            ' default of T.
            For Each m In GetType(T).GetCustomAttributes(False)
                Dim item As Enums.TypeAttribute = TryCast(m, Enums.TypeAttribute)
                If Not item Is Nothing Then
                    Try
                        Return CType(Activator.CreateInstance(item.BacnetIPType, args), T)
                    Catch ex As Exception
                        Logger.Error("", ex)
                        Continue For
                    End Try

                End If
            Next

            Return Nothing

        End Function

        Public Overrides Function GetAtributeNumericValueName() As String
            Return "bacnetNumeric"
        End Function

        Public Function GetScheduleVisibleByte(index As Integer) As Byte

            Return &H1
        End Function

        Public Function GetCalendarVisibleByte(index As Integer) As Byte

            Return &H1
        End Function


        Public Overrides Sub WriteBinaryArrayToDevice(value As Byte(), offset As Integer)
            Dim bacnetDevice As IBacnetDevice = TryCast(Device, IBacnetDevice)

        End Sub

        Public Overrides Function ReadBinaryArrayFromDevice(offset As Integer, length As Integer) As Byte()

            Dim bacnetDevice As IBacnetDevice = TryCast(Device, IBacnetDevice)

            Return Nothing
        End Function

        Private Function IsDeviceConfigOnline(device As IDevice,
                                              fresh As Boolean) As Boolean
            Dim result As Boolean = False

            Dim message = String.Empty
            Dim status As DeviceStatus = DeviceStatus.OK
            Dim extraInfo = ""

            ' OK and Warning both count as online; any other status reports offline.
            Select Case status
                Case DeviceStatus.OK, DeviceStatus.Warning
                    result = True
            End Select

            Return result

        End Function

        Public Overrides Function IsDeviceOnline(fresh As Boolean) As Boolean

            ' Without a device there is nothing to query, so it is reported offline.
            If Device Is Nothing Then
                Return False
            End If

            Return IsDeviceConfigOnline(Device, fresh)
        End Function

        Protected Overrides Function CalendarExists(index As Integer) As Boolean

            ' Once a list is set, only it decides. An entry counts when it implements
            ' ICalendarXmlConfigurationResource with a matching Index, other entries are skipped,
            ' and an empty list yields False. Example: Index 2 and 5 make 5 True and 3 False.
            If Not m_CalendareXmlConfigurationResources Is Nothing Then
                For Each r In m_CalendareXmlConfigurationResources
                    Dim item As ICalendarXmlConfigurationResource = TryCast(r, ICalendarXmlConfigurationResource)
                    If Not item Is Nothing Then
                        If item.Index = index Then
                            Return True
                        End If
                    End If
                Next
                Return False
            End If

            Return MyBase.CalendarExists(index)
        End Function

        Protected Overrides Sub SetResourceReferences(list As List(Of Gpl.Model.Configuration.ResourceUsageInfo))

            ' Keeps the caller's list object itself, so later changes to it show up in
            ' CalendarExists. Passing Nothing restores the base check.
            m_CalendareXmlConfigurationResources = list

        End Sub

    End Class

End Namespace
