' Connects the scheduler's data model to a LON device. Byte blocks are read and written through
' the device's ILonService file transfer, using the file id of the current scheduler dimension,
' and online status comes from the service's state. Model objects are created from the LonType
' named in the TypeAttribute on a requested type. Device and SchedulerDimension must be set before
' any transfer or status check that reaches the service.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Lon
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.Lon

    Public Class LonDataManager
        Inherits DataManager

        Private Const FileIndex As Long = 4
        ''' <summary>
        ''' Narrows the base property to LonSchedulerDimension; get and set go straight to the base,
        ''' so both views share one stored value.
        ''' </summary>
        Public Overloads Property SchedulerDimension As LonSchedulerDimension
            Get
                Return MyBase.SchedulerDimension
            End Get
            Set(value As LonSchedulerDimension)
                MyBase.SchedulerDimension = value
            End Set
        End Property

        ''' <summary>
        ''' Re-declares the base Device property; storage stays in the base, so setting either one
        ''' changes both.
        ''' </summary>
        Public Overloads Property Device As IDevice
            Get
                Return MyBase.Device
            End Get
            Set(value As IDevice)
                MyBase.Device = value
            End Set
        End Property

        Public Sub New(ByVal device As IDevice, ByVal dateFormat As String)
            MyBase.New(device, dateFormat)
            ' Runs after the base constructor, so Instance always refers to the most recently
            ' built manager.
            Instance = Me
        End Sub

        ''' <summary>
        ''' Routes the base class's generic factory to GetInstance, passing the constructor
        ''' arguments unchanged.
        ''' </summary>
        Friend Overrides Function GetObjectInstance(Of T)(ParamArray args() As Object) As T
            Return GetInstance(Of T)(args)
        End Function

        ''' <summary>
        ''' Scans T's own attributes (inherited ones are excluded) and builds the LonType of the
        ''' first TypeAttribute found, using the constructor that matches args; with no
        ''' TypeAttribute the result is Nothing.
        ''' </summary>
        Friend Shared Function GetInstance(Of T)(ByVal args As Object()) As T
            Dim attributes As Object() = GetType(T).GetCustomAttributes(False)
            For Each attr As Object In attributes
                Dim a As TypeAttribute = TryCast(attr, TypeAttribute)
                If a IsNot Nothing Then Return CType(Activator.CreateInstance(a.LonType, args), T)
            Next
            Return Nothing
        End Function

        Public Overrides Function GetAtributeNumericValueName() As String
            Return "lonNumeric"
        End Function

        Public Overrides Sub WriteBinaryArrayToDevice(value() As Byte, offset As Integer)
            ' Writes value into the dimension's file starting at offset.
            Device.GetService(Of ILonService)().WriteFtpFile(SchedulerDimension.FileId, offset, value)
        End Sub

        Public Overrides Function ReadBinaryArrayFromDevice(offset As Integer, length As Integer) As Byte()
            ' Reads length bytes from the dimension's file starting at offset.
            Return Device.GetService(Of ILonService)().ReadFtpFile(SchedulerDimension.FileId, offset, length)
        End Function

        Public Overrides Function IsDeviceOnline(ByVal fresh As Boolean) As Boolean
            If Device Is Nothing Then
                Return False
            Else
                Return IsDeviceConfigOnline(Device, fresh)
            End If
        End Function


        ''' <summary>
        ''' Only DeviceState.Configured counts as online. Exceptions from RefreshState or State give
        ''' False, but GetService runs before the Try, so its failures reach the caller.
        ''' </summary>
        Public Function IsDeviceConfigOnline(ByVal device As IDevice, ByVal fresh As Boolean) As Boolean
            Dim service As ILonService = device.GetService(Of ILonService)()
            Try
                If fresh Then
                    service.RefreshState()
                End If
                Return service.State = DeviceState.Configured
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
