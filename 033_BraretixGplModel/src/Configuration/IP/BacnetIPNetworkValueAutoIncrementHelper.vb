' Chooses an index for a BACnet IP network value resource, using one of two ranges depending on
' whether the value belongs to a remote device. Values not owned by a remote device are clamped
' into 0..99999 and handed to the base AutoIncrement. Values owned by a remote device are clamped
' into the range that starts at RemoteDeviceObjectRangeMinIndex. They are then searched for within
' the 1000-index block of their device, which is found through the project's resource manager by
' display name. The object and project are fixed at construction, and each call reads what the
' project has already allocated.
Imports System.Linq
Imports Braretix.Gpl.Model.CodeLibrary

Namespace Configuration.IP

  ''' <summary>
  '''   Performs valid auto increment operations for scheduler points
  ''' </summary>
  Public Class BacnetIPNetworkValueAutoIncrementHelper
    Inherits AdvancedAutoIncrementHelper

    ''' <summary>
    ''' Bounds of the range for values not owned by a remote device; AutoIncrementRemoteValue clamps
    ''' requests into 0..99999.
    ''' </summary>
    Public Const RemoteValueRangeMinIndex As Integer = 0
    Public Const RemoteValueRangeMaxIndex As Integer = 99999
    ''' <summary>
    ''' Upper bound for remote-device objects; the lower bound is computed once, below.
    ''' </summary>
    Public Const RemoteDeviceObjectRangeMaxIndex As Integer = Integer.MaxValue

    ''' <summary>
    ''' Computed once, when the class is initialized, as the start index the remote device helper
    ''' gives for device 0. Remote-device object requests below it are raised to it, and the insert
    ''' helper refuses insertion indexes below it.
    ''' </summary>
    Private Shared _RemoteDeviceObjectRangeMinIndex As Integer = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(0)
    Public Shared ReadOnly Property RemoteDeviceObjectRangeMinIndex() As Integer
      Get
        Return _RemoteDeviceObjectRangeMinIndex
      End Get
    End Property

    Private _ObjectToIncrement As BacnetIPNetworkValueResource
    Public ReadOnly Property ObjectToIncrement() As BacnetIPNetworkValueResource
      Get
        Return _ObjectToIncrement
      End Get
    End Property

    ''' <summary>
    ''' The project goes to the base class, and the code below reads it back as Project when it
    ''' looks up remote devices.
    ''' </summary>
    Public Sub New(ByVal objectToIncrement As BacnetIPNetworkValueResource, ByVal project As Project)
      MyBase.New(project)
      _ObjectToIncrement = objectToIncrement
    End Sub

#Region "Public methods"

    ''' <summary>
    ''' Refuses resource types that the stored object's runtime type cannot take, then routes by
    ''' ownership. Both routes pass the stored object's own type onward.
    ''' </summary>
    Public Overrides Function AutoIncrement(ByVal mode As AutoIncrementMode, ByVal resourceType As System.Type, ByVal startIndex As Integer, ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer

      If Not ObjectToIncrement.GetType().IsAssignableFrom(resourceType) Then
        Throw New ArgumentException(String.Format("{0} can only be used to increment objects of type {1}", GetType(BacnetIPNetworkValueAutoIncrementHelper).Name, ObjectToIncrement.GetType().Name), "resourceType")
      End If

      If ObjectToIncrement.IsOwnedByRemoteDevice Then
        Return AutoIncrementRemoteDeviceObject(mode, startIndex, minIndex, maxIndex)
      End If

      Return AutoIncrementRemoteValue(mode, startIndex, minIndex, maxIndex)

    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Narrows the caller's range to 0..99999 first, then fits the start index into that narrowed
    ''' range. For example, minIndex -10 and maxIndex 200000 become 0..99999.
    ''' </summary>
    Private Function AutoIncrementRemoteValue(ByVal mode As AutoIncrementMode, ByVal startIndex As Integer, ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer

      SaturateIndexRange(minIndex, maxIndex, RemoteValueRangeMinIndex, RemoteValueRangeMaxIndex)
      startIndex = SaturateIndex(startIndex, minIndex, maxIndex)

      Return MyBase.AutoIncrement(mode, Me.ObjectToIncrement.GetType(), startIndex, minIndex, maxIndex)

    End Function

    ''' <summary>
    ''' Maps the request onto the block of indexes that belongs to the value's remote device. With
    ''' mode None, the clamped start index is returned without any search.
    ''' </summary>
    Private Function AutoIncrementRemoteDeviceObject(ByVal mode As AutoIncrementMode, ByVal startIndex As Integer, ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer

      SaturateIndexRange(minIndex, maxIndex, RemoteDeviceObjectRangeMinIndex, RemoteDeviceObjectRangeMaxIndex)
      startIndex = SaturateIndex(startIndex, minIndex, maxIndex)

      If mode = AutoIncrementMode.None Then
        Return startIndex
      End If

      'Safety check, ideally this method should be called with the max value set to RemoteDeviceObjectRangeMaxIndex
      Dim remoteDeviceRelativeIndex As Integer = 0
      ' The device is looked up by the value's device display name. If none is found, the relative
      ' index stays 0 and the search falls into the block of device 0.
      Dim remoteDevice = BacnetIPRemoteDeviceResourceHelper.GetRemoteDevice(Project.ResourceManager, ObjectToIncrement.DeviceDisplayName.Value)

      If remoteDevice IsNot Nothing Then
        ' The device's resource index serves as its relative index when the block start is
        ' computed.
        remoteDeviceRelativeIndex = DirectCast(remoteDevice, ResourceUsageInfo).Index
      End If

      ' Reduces the absolute start index to a position inside its device block.
      Dim remoteDeviceObjectStartIndex As Integer = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectRelativeIndex(startIndex)

      Dim remoteDeviceObjectMinIndex As Integer = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(remoteDeviceRelativeIndex)
      ' Worked example: if this device's block starts at S and the start index is at relative
      ' position 7, the search begins at S+7 and may reach S+999, which makes a block of 1000
      ' indexes.
      Dim newMinIndex As Integer = remoteDeviceObjectMinIndex + remoteDeviceObjectStartIndex
      Dim newMaxIndex As Integer = remoteDeviceObjectMinIndex + 999

      Select Case mode

        Case AutoIncrementMode.ToNextSlot
          ' Looks for the next free slot from newMinIndex, with the block start S as the lower
          ' limit and S+999 as the upper limit.
          Return AutoIncrementToNextSlot(ObjectToIncrement.GetType(), newMinIndex, remoteDeviceObjectMinIndex, newMaxIndex)

        Case AutoIncrementMode.ToNextResource
          Try
            ' First attempt: a strict search with no rollover from newMinIndex, bounded by the
            ' clamped maxIndex rather than by the end of the block.
            Dim opt As New AutoIncrementToNextResourceOptions() With {.RollOver = False, .Strict = True}
            Return AutoIncrementToNextResource(Me.ObjectToIncrement.GetType(), newMinIndex, newMinIndex, maxIndex, opt)
          Catch nmre As NoMoreResourceAvailableException
            ' Just take the next value if can't find a free slot
          End Try

          ' Reached only when the strict search found no free resource; it searches again inside
          ' the device block with default options.
          Return AutoIncrementToNextResource(Me.ObjectToIncrement.GetType(), newMinIndex, remoteDeviceObjectMinIndex, newMaxIndex, Nothing)

        Case AutoIncrementMode.ToNew
          ' Creates a new resource index within the same block limits.
          Return AutoIncrementToNewResource(ObjectToIncrement.GetType(), newMinIndex, remoteDeviceObjectMinIndex, newMaxIndex)

        Case Else
          ' Any mode other than None, ToNextSlot, ToNextResource and ToNew ends here.
          Throw New ArgumentException(String.Format("Unsupported auto increment mode ({0})", mode), "mode")

      End Select

    End Function

    ''' <summary>
    ''' Only narrows the range: a value already inside lowLimit..highLimit is left as it is, and the
    ''' caller's variables change through ByRef. For example, -5..200000 with limits 0..99999
    ''' becomes 0..99999.
    ''' </summary>
    Private Sub SaturateIndexRange(ByRef minIndex As Integer, ByRef maxIndex As Integer, ByVal lowLimit As Integer, ByVal highLimit As Integer)

      If minIndex < lowLimit Then
        minIndex = lowLimit
      End If
      If maxIndex > highLimit Then
        maxIndex = highLimit
      End If

    End Sub

#End Region

  End Class

End Namespace
