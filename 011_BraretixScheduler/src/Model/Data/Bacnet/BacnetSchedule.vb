' Schedule that adds a BACnet name and an object-type byte after the base record in the device
' image. ReadData and WriteData find the name through
' DataManager.Instance.SchedulerDimension.GetScheduleNameOffset, so a data manager with a
' dimension must exist before either is called. The name takes NameLength UTF-8 bytes, padded with
' zeros, and is followed by one byte that holds the object type taken from TypeCode. A null or
' empty schedule does not rewrite its record: only that byte is set, read back from the device
' when operating online and set to hidden otherwise.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.PlatForms.Bacnet
Imports Braretix.Scheduler.Tool
Imports System.Text

Namespace Model.Data.Bacnet

    ''' <summary>
    ''' Standard class define to read and write data to the device. 
    ''' Inherits from the abstract class Schedule and specialized with Bacnet atributes.
    ''' </summary>
    Public Class BacnetSchedule
        Inherits Schedule
        Public Const DefaultScheduleType As ScheduleType = ScheduleType.Enumerated
        ''' <summary>
        ''' Name and type sizes; BacnetSchedulerDimension adds both to each record's length.
        ''' </summary>
        Friend Const NameLength As Integer = 32
        Friend Const ObjectTypeLength As Integer = 1
        ''' <summary>
        ''' Type codes written by WriteData: Boolean gives 1; signed, unsigned and enumerated types
        ''' give 2; Float gives 0; any other type gives 255 (hidden).
        ''' </summary>
        Public Const BacnetObjectTypeBinary As Integer = 1
        Public Const BacnetObjectTypeMultistate As Integer = 2
        Public Const BacnetObjectTypeAnalog As Integer = 0
        Public Const BacnetObjectTypeHidden As Integer = 255
        Public Const IsEnumModiable As Boolean = True
        ''' <summary>
        ''' Object-type byte taken from the device image by the last ReadData.
        ''' </summary>
        Private m_ObjectType As Integer

        Public Sub New(ByVal value As ScheduleType, ByVal index As Integer)
            Me.New(value, "", index)
            WeekSchedule = New BacnetWeekSchedule(Me)
        End Sub

        Public Sub New(ByVal value As ScheduleType, ByVal defaultvalue As Object, ByVal index As Integer)
            MyBase.New(value, defaultvalue, index)
            WeekSchedule = New BacnetWeekSchedule(Me)
            ' Sets the shared default type on the base Schedule each time a schedule is
            ' constructed.
            Schedule.DefaultScheduleTypeIndex = ScheduleType.Enumerated
        End Sub

        Public Sub New(ByVal index As Integer)
            Me.New(ScheduleType.Enumerated, 0, index)
            Schedule.DefaultScheduleTypeIndex = ScheduleType.Enumerated
        End Sub

        Public Sub New(ByVal value() As Byte, ByVal offset As Integer, ByVal index As Integer)
            Me.New(index)
            ReadData(value, offset)
        End Sub

        ''' <summary>
        ''' Builds a schedule with index 0 and loads the XML into it. Because this is Shadows, a
        ''' call made through the Schedule type reaches the base FromXml instead.
        ''' </summary>
        Public Shared Shadows Function FromXml(ByVal xml As String) As Schedule
            Dim schedule As New BacnetSchedule(0)
            schedule.LoadXml(xml, False, False)
            Return schedule
        End Function

        Protected Overrides Function GetDefaultType() As ScheduleType
            Return ScheduleType.Enumerated
        End Function

        ''' <summary>
        ''' Example: with offset 0 and a name offset of 100, the name is bytes 100 to 131 and the
        ''' type is byte 132. The current name is replaced only when IsValidBinaryName accepts the
        ''' bytes, and trailing NUL characters are trimmed.
        ''' </summary>
        Public Overrides Sub ReadData(ByVal value() As Byte, ByVal offset As Integer)
            MyBase.ReadData(value, offset)
            ' Get name offset.
            Dim nameOffset As Integer = DataManager.Instance.SchedulerDimension.GetScheduleNameOffset
            ' Get name
            Dim buffer(NameLength - 1) As Byte
            System.Array.Copy(value, offset + nameOffset, buffer, 0, NameLength)
            ' Verify if data valid.
            If IsValidBinaryName(buffer) Then
                Name = Encoding.UTF8.GetString(buffer).Trim(Microsoft.VisualBasic.ChrW(0))
            End If
            ' Get the object instance type
            m_ObjectType = value(offset + nameOffset + NameLength)
        End Sub

        Public Overrides Sub WriteData(ByRef value() As Byte, ByVal offset As Integer)
            ' Get name offset.
            Dim nameOffset As Integer = DataManager.Instance.SchedulerDimension.GetScheduleNameOffset
            ' Write name.
            If IsDataNull() OrElse IsEmpty() Then
                ' Online, the byte is read back from the device so the device's current type is
                ' written again; offline, the schedule is marked hidden.
                If DataManager.Instance.OnlineOperation Then
                    value(offset + nameOffset + NameLength) = GetVisibleByte()
                Else
                    value(offset + nameOffset + NameLength) = BacnetObjectTypeHidden
                End If
            Else
                ' The base record is written first, then the name area and the type byte after it.
                MyBase.WriteData(value, offset)
                Dim buffer() As Byte
                ' Update Name.
                buffer = Array.GetArrayInitializedByValue(Of Byte)(NameLength, 0)
                ' Copy the name: at most 32 bytes, ending on a whole character.
                Dim nameBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(Name)
                Dim copyLength As Integer = Tool.Convert.GetUtf8CutLength(nameBytes, NameLength)
                System.Array.Copy(nameBytes, 0, buffer, 0, copyLength)
                ' The whole zero-filled buffer is copied, so a shorter name clears older bytes;
                ' "Pump" becomes 4 bytes followed by 28 zeros.
                System.Array.Copy(buffer, 0, value, offset + nameOffset, buffer.Length)

                ' Null, which GetSupportScheduleTypes offers, falls to Case Else and is written as
                ' hidden.
                Select Case TypeCode
                    Case ScheduleType.Boolean
                        value(offset + nameOffset + NameLength) = BacnetObjectTypeBinary
                    Case ScheduleType.SignedInteger, ScheduleType.UnsignedInteger, ScheduleType.Enumerated
                        value(offset + nameOffset + NameLength) = BacnetObjectTypeMultistate
                    Case ScheduleType.Float
                        value(offset + nameOffset + NameLength) = BacnetObjectTypeAnalog
                    Case Else
                        value(offset + nameOffset + NameLength) = BacnetObjectTypeHidden
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Uses IsDeviceOnline(False), so the service state is not refreshed. Offline, or with a
        ''' manager of neither type, the result is hidden.
        ''' </summary>
        Private Function GetVisibleByte() As Byte
            If Not DataManager.Instance.IsDeviceOnline(False) Then Return BacnetObjectTypeHidden

            If TypeOf DataManager.Instance Is BacnetDataManager Then
                Return DirectCast(DataManager.Instance, BacnetDataManager).GetScheduleVisibleByte(Index)
            ElseIf TypeOf DataManager.Instance Is BacnetObjectCreator Then
                Return DirectCast(DataManager.Instance, BacnetObjectCreator).GetScheduleVisibleByte(Index)
            End If

            Return BacnetObjectTypeHidden
        End Function

        ''' <summary>
        ''' A name other than the default for this index counts as data, so a renamed schedule is
        ''' written in full even when the base reports null data.
        ''' </summary>
        Protected Overrides Function IsDataNull() As Boolean
            If Me.Name.Equals(GetDefaultName(Index)) = False Then Return False
            Return MyBase.IsDataNull()
        End Function

        Public Shared Function GetSupportScheduleTypes() As ScheduleType()
            Return {ScheduleType.Boolean, ScheduleType.Null, ScheduleType.Float, ScheduleType.Enumerated}
        End Function
    End Class
End Namespace
