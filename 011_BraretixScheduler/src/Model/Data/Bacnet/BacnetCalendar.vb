' Reads and writes a calendar's name block inside a byte image. The block is a 32-byte name
' followed by one visibility byte, at the offset the scheduler dimension gives for calendar names.
' Reading hands the rest of the data to the base class, then takes the name from the bytes only
' when the visibility byte is 0, 1 or 2, and otherwise uses the default name for the index.
' Writing either stores just a visibility byte for a null or empty calendar, or writes the base
' data, the zero-padded name and a visibility byte of 1.
Imports System.Text

Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.Tool
Imports Braretix.Network.Data.Bacnet


Namespace Model.Data.Bacnet
    Public Class BacnetCalendar
        Inherits Calendar

        Friend Const NameLength As Integer = 32
        Friend Const ObjectTypeLength As Integer = 1



        Public Sub New(ByVal value As Byte(), ByVal offset As Integer, ByVal index As Integer)
            Me.New(index)
            Me.ReadData(value, offset)
        End Sub

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Public Sub New(ByVal value As Braretix.Scheduler.Model.Enums.ScheduleType, ByVal index As Integer)
            Me.New(index)

        End Sub

        Public Overrides Sub ReadData(ByVal value As Byte(), ByVal offset As Integer)

            MyBase.ReadData(value, offset)

            Dim offsetname As Integer = DataManager.Instance.SchedulerDimension.GetCalendarNameOffset()

            ' get visible byte
            Dim visiblebyte As Byte = value(offset + offsetname + NameLength)

            ' A visibility byte above 2, such as the &HFF that GetVisibleByte returns for an
            ' inactive calendar, means no name is stored, so the default name for this index is
            ' used.
            If (visiblebyte > 2) Then
                Name = GetDefaultName(Index)
            Else
                Dim bytename As Byte() = New Byte(NameLength - 1) {}

                System.Array.Copy(value, offset + offsetname, bytename, 0, NameLength)

                ' If the bytes fail IsValidBinaryName, Name keeps whatever value it had before
                ' this call.
                If (IsValidBinaryName(bytename)) Then
                    ' Null padding and spaces are trimmed from both ends, so a name padded by
                    ' WriteData reads back without its padding.
                    Name = Encoding.UTF8.GetString(bytename).Trim({ChrW(0), " "c})
                End If

            End If


        End Sub

        Public Overrides Sub WriteData(ByRef value As Byte(), ByVal offset As Integer)

            Dim offsetname As Integer = DataManager.Instance.SchedulerDimension.GetCalendarNameOffset()

            ' For a null or empty calendar only the visibility byte is written; the base data and
            ' the 32 name bytes already in the buffer are left as they were.
            If (IsDataNull() OrElse IsEmpty()) Then
                value(offset + offsetname + NameLength) = GetVisibleByte()
            Else

                MyBase.WriteData(value, offset)

                ' The name is zero-padded to 32 bytes and cut at 32, so a 40-byte UTF-8 name keeps
                ' at most its first 32 bytes, ending on a whole character.
                Dim arraywithnull As Byte() = Array.GetArrayInitializedByValue(Of Byte)(NameLength, 0)

                Dim namebytes As Byte() = Encoding.UTF8.GetBytes(Name)
                Dim copylength As Integer = Tool.Convert.GetUtf8CutLength(namebytes, NameLength)
                System.Array.Copy(namebytes, 0, arraywithnull, 0, copylength)

                System.Array.Copy(arraywithnull, 0, value, offset + offsetname, arraywithnull.Length)

                ' active
                value(offset + offsetname + NameLength) = 1
            End If

        End Sub

        Private Function GetVisibleByte() As Byte

            ' When the device is offline or not in online operation, &HFF is returned, which
            ' ReadData later treats as a calendar with no stored name.
            If (Not DataManager.Instance.IsDeviceOnline(False)) OrElse (Not DataManager.Instance.OnlineOperation) Then

                ' deactivate as true byte to sent for visible 
                Return &HFF
            Else

                ' Only these two data manager types supply a per-index visibility byte; any other
                ' type falls through to &HFF.
                If TypeOf DataManager.Instance Is BacnetDataManager Then
                    Return DirectCast(DataManager.Instance, BacnetDataManager).GetCalendarVisibleByte(Index)
                ElseIf TypeOf DataManager.Instance Is PlatForms.Bacnet.BacnetObjectCreator Then
                    Return DirectCast(DataManager.Instance, PlatForms.Bacnet.BacnetObjectCreator).GetCalendarVisibleByte(Index)
                End If
            End If

            Return &HFF
        End Function


        Protected Overrides Function IsDataNull() As Boolean

            ' A calendar whose name differs from the default for its index never counts as null,
            ' whatever the base class says about its other data.
            If (Not Name.Equals(GetDefaultName(Index))) Then
                Return False
            End If

            Return MyBase.IsDataNull()

        End Function
    End Class


End Namespace
