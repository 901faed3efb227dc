Option Explicit On
Option Strict On

Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Configuration.Import.IP2

  ''' <summary>
  ''' Defines the import info for importing a BACnet Network Value object from a remote device.
  ''' </summary>
  Public Class IP2NetworkValueRemoteObjectImportInfo

    Inherits ResourceImportInfo


    ''' <summary>
    ''' Identifier of the device exposing the object
    ''' </summary>
    Public Property DeviceInstance As Integer

    ''' <summary>
    ''' Name of the device exposing the object
    ''' </summary>
    Public Property DeviceName As String

    ''' <summary>
    ''' Description of the device exposing the object
    ''' </summary>
    Public Property DeviceDescription As String

    ''' <summary>
    ''' Address of the device exposing the object
    ''' </summary>
    Public Property DeviceAddress As String

    ''' <summary>
    ''' Type of the targeted object
    ''' </summary>
    Public Property ObjectType As ObjectType

    ''' <summary>
    ''' Instance of the targeted object
    ''' </summary>
    Public Property ObjectInstance As Integer


    ''' <summary>
    ''' Generate name that can be used to identify a resource targeting the object being imported.
    ''' </summary>
    Public Function FormatTargetObjectSignature() As String
      ' Resources are matched by this signature, so entries with equal device instance, object
      ' type and object instance are the same target whatever their names or address.
      Return IP2BacnetNetworkValueResource.FormatTargetObjectSignature(DeviceInstance, ObjectType, ObjectInstance)
    End Function

  End Class
End Namespace
