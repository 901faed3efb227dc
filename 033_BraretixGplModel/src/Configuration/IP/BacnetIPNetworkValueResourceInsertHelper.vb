' Inserts a BACnet IP network value into the project's resources at a given index and reports
' whether the stored resource must be updated. First the index is checked against the range for
' remote-device values or plain values. Next the owning remote device is fetched or created, and a
' new value is refused when that device already holds 999 objects. The project resource at the
' index is then obtained, linked to its device, and filled from the value to insert when it is new
' or when overriding is requested. The insertion result carries the resource and the update flag
' back to the caller.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.CodeLibrary

Namespace Configuration.IP

  Public Class BacnetIPNetworkValueResourceInsertHelper

#Region "Public properties"

    Private m_PlaceHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper
    Public ReadOnly Property PlaceHolderInsertHelper() As CodeSnippetPlaceHolderInsertHelper
      Get
        Return m_PlaceHolderInsertHelper
      End Get
    End Property

    ''' <summary>
    ''' The project whose resource manager each insertion queries and changes.
    ''' </summary>
    Private m_Project As Project
    Public ReadOnly Property Project() As Project
      Get
        Return m_Project
      End Get
    End Property

#End Region

#Region "Public methods"

    Public Sub New(ByVal placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, ByVal project As Project)
      m_PlaceHolderInsertHelper = placeHolderInsertHelper
      m_Project = project
    End Sub

    ''' <summary>
    ''' Finds the remote device that owns the index of a remote-device value, creating and saving an
    ''' inactive device when none exists yet. Values not owned by a remote device are refused.
    ''' </summary>
    Private Function GetOrCreateRemoteObjectDevice(ByVal networkValueToInsert As BacnetIPNetworkValueResource, ByVal remoteObjectIndex As Integer) As BacnetIPRemoteDeviceResource

      If Not networkValueToInsert.IsOwnedByRemoteDevice Then
        Throw New InvalidOperationException("The specified network value is not owned by a remote device")
      End If

      ' The device index is derived from the object index, so the chosen insertion index decides
      ' which device the value belongs to.
      Dim remoteDeviceIndex As Integer = BacnetIPRemoteDeviceResourceHelper.DecomposeRemoteDeviceIndexFromRemoteObjectIndex(remoteObjectIndex)
      Dim remoteDevice As BacnetIPRemoteDeviceResource = DirectCast(Project.ResourceManager.GetResourceInfo(GetType(BacnetIPRemoteDeviceResource), remoteDeviceIndex), BacnetIPRemoteDeviceResource)

      If remoteDevice IsNot Nothing Then
        ' Existing resource
        Return remoteDevice
      End If

      ' A new device is created inactive at the derived index. It is named after the value's
      ' device display name and gets its device instance from the value's target.
      remoteDevice = DirectCast(Project.ResourceManager.CreateInactiveResource(GetType(BacnetIPRemoteDeviceResource), remoteDeviceIndex), BacnetIPRemoteDeviceResource)

      remoteDevice.ObjectName.Value = networkValueToInsert.DeviceDisplayName.Value
      remoteDevice.DeviceInstance.Value = networkValueToInsert.Target.Value.DeviceInstance.Value
      ' Saved before the caller counts the device's objects and adds the ownership relation.
      remoteDevice.Save()

      ' Return inactive resource
      Return remoteDevice
    End Function

    ''' <summary>
    ''' Public entry point that delegates to PerformNetworkValueInsertion; an index outside the
    ''' allowed range throws ArgumentException.
    ''' </summary>
    Public Function InsertNetworkValue(ByVal networkValueToInsert As BacnetIPNetworkValueResource, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult

      Return PerformNetworkValueInsertion(networkValueToInsert, preferredIndex, overrideConfiguration)

    End Function

#End Region

#Region "Private methods"

    Private Function PerformNetworkValueInsertion(ByVal networkValueToInsert As BacnetIPNetworkValueResource, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult

      ' Validation runs first, so no device is created for an index that would be refused.
      ValidatePreferredIndex(networkValueToInsert, preferredIndex)

      Dim shouldUpdateResource As Boolean = False ' IMPORTANT: we always should set this property to True when the resource data should be updated, else it won't saved by the parent if inside a ExcludedAutoSave block
      Dim remoteDeviceResource As BacnetIPRemoteDeviceResource = Nothing

      ' Only remote-device values get a device; for other values remoteDeviceResource stays
      ' Nothing and no relation is added.
      If networkValueToInsert.IsOwnedByRemoteDevice Then
        remoteDeviceResource = GetOrCreateRemoteObjectDevice(networkValueToInsert, preferredIndex)
      End If

      ' Taken before the resource is obtained below, so it reflects whether the index held a
      ' network value before this insertion.
      Dim resourceIsNew = Project.ResourceManager.GetResourceInfo(GetType(BacnetIPNetworkValueResource), preferredIndex) Is Nothing

      ' Counted before the new value is created, so a device that already holds 999 objects
      ' rejects the insert of a new value.
      If resourceIsNew AndAlso networkValueToInsert.IsOwnedByRemoteDevice AndAlso remoteDeviceResource.GetRemoteObjects().Count >= 999 Then
        ' Updating a value that already exists skips this limit, because resourceIsNew is False.
        Throw New Exception(String.Format("Device {0} can't have more remote objects!", remoteDeviceResource.Name))
      End If

      ' Obtained at the preferred index whether the value is new or already present; the checks
      ' below allow for Nothing.
      Dim projectNetworkValueResource = DirectCast(Project.ResourceManager.CreateInactiveResource(GetType(BacnetIPNetworkValueResource), preferredIndex), BacnetIPNetworkValueResource)

      If remoteDeviceResource IsNot Nothing AndAlso projectNetworkValueResource IsNot Nothing Then
        ' Ties the value to its device with single ownership before any data is copied.
        Project.ResourceManager.AddRelation(remoteDeviceResource, projectNetworkValueResource, ResourceRelationshipType.SingleOwnership)
      End If

      ' With override off, an existing value keeps its data and the flag in the result stays
      ' False.
      If projectNetworkValueResource IsNot Nothing Then

        'Copier only if needed (resource is new resource or "override" mode is selected)
        If overrideConfiguration OrElse resourceIsNew Then
          CopyNetworkValue(networkValueToInsert, projectNetworkValueResource)
          projectNetworkValueResource.Save() ' Force reindexation of resource
          shouldUpdateResource = True
        End If
      End If

      ' The result is built even when the resource is Nothing, and carries the flag as set above.
      Return New CustomProjectResourceInsertionResult(projectNetworkValueResource, shouldUpdateResource)
    End Function

    ''' <summary>
    ''' Remote-device values must be at or above RemoteDeviceObjectRangeMinIndex. Other values must
    ''' lie in 0..99999, so -1 or 100000 is refused.
    ''' </summary>
    Private Sub ValidatePreferredIndex(ByVal networkValueToInsert As BacnetIPNetworkValueResource, ByVal preferredIndex As Integer)

      If networkValueToInsert.IsOwnedByRemoteDevice Then
        If preferredIndex < BacnetIPNetworkValueAutoIncrementHelper.RemoteDeviceObjectRangeMinIndex OrElse preferredIndex > Integer.MaxValue Then
          Throw New ArgumentException("Invalid insertion index", "preferredIndex")
        End If

      ElseIf preferredIndex < 0 OrElse preferredIndex > BacnetIPNetworkValueAutoIncrementHelper.RemoteValueRangeMaxIndex Then
        Throw New ArgumentException("Invalid insertion index", "preferredIndex")
      End If

    End Sub

    ''' <summary>
    ''' Overridable, so subclasses can change how the data is copied. Incoming bindings on the
    ''' target are disposed first, and then validators are turned off so CopyTo can set values
    ''' without validation. The Finally block restores the earlier flag even if the copy throws.
    ''' </summary>
    Protected Overridable Sub CopyNetworkValue(ByVal networkValueToInsert As BacnetIPNetworkValueResource, ByVal projectNetworkValueResource As BacnetIPNetworkValueResource)
      ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(projectNetworkValueResource, True)

      Dim validationEnabled = projectNetworkValueResource.PropertyValidatorsEnabled
      projectNetworkValueResource.PropertyValidatorsEnabled = False

      Try
        networkValueToInsert.CopyTo(projectNetworkValueResource)
      Finally
        ' Restore validation flag
        projectNetworkValueResource.PropertyValidatorsEnabled = validationEnabled
      End Try
    End Sub

#End Region

  End Class

End Namespace
