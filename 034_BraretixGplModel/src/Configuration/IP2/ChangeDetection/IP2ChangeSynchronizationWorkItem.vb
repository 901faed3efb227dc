' Carries out one synchronization action for a single detected change. Write pushes the project
' resource's configuration to the device. Read replaces the project resource's configuration with
' the device's. Import creates a new inactive resource and fills it from the device. Each action
' accepts only a ResourceChangeIdentifier and finds the resource by its type and index in the
' project's resource manager; any other identifier, or an unknown action, raises
' InvalidOperationException. Failures reach the caller as exceptions rather than return values.
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared.Json
Imports NLog

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2ChangeSynchronizationWorkItem
        Inherits ChangeSynchronizationWorkItem

#Region " Class Variables "

        Private Shared _Logger As Logger = NLog.LogManager.GetLogger("Model.ChangeDetection.IP2")

#End Region

#Region " Construction "

        Public Sub New(ByVal project As Project, ByVal identifier As ChangeIdentifier, ByVal action As ChangeSynchronizationAction)
            MyBase.New(project, identifier, action)
        End Sub

#End Region

#Region " Other Events "

        Protected Overrides Sub InternalExecute()
            Me.CancellationToken.ThrowIfCancellationRequested()

            ' The action is fixed at construction, so each work item performs exactly one of the
            ' three operations.
            Select Case Me.Action
                Case ChangeSynchronizationAction.Write
                    Me.WriteToDevice()

                Case ChangeSynchronizationAction.Read
                    Me.ReadFromDevice()

                Case ChangeSynchronizationAction.Import
                    Me.ImportFromDevice()

                Case Else
                    Throw New InvalidOperationException($"Unknown '{Me.Action}' synchronization action")
            End Select
        End Sub

#End Region

#Region " Reading "

        Private Sub ReadFromDevice()
            If TypeOf Me.Identifier Is ResourceChangeIdentifier Then
                Me.ReadResourceFromDevice(CType(Me.Identifier, ResourceChangeIdentifier))
            Else
                Throw New InvalidOperationException("Object cannot be read from device")
            End If
        End Sub

        ''' <summary>
        ''' Index is zero-based while the message shows it plus one, so index 0 appears as resource
        ''' number 1.
        ''' </summary>
        Private Sub ReadResourceFromDevice(identifier As ResourceChangeIdentifier)
            Dim res As AdvancedConfigurableResource = CType(Me.Project.ResourceManager.GetResourceInfo(identifier.Type, identifier.Index), AdvancedConfigurableResource)
            If res Is Nothing Then
                Dim typeName = ResourceManager.GetResourceDisplayName(identifier.Type)
                Dim number = CStr(identifier.Index + 1)
                Throw New InvalidOperationException($"Project does not contain resource {typeName} {number}.")
            Else
                Me.ReadResourceFromDevice(res)
            End If
        End Sub

        ''' <summary>
        ''' Nothing, or empty data, from the device raises JSonReadException with an empty JObject
        ''' and an empty path, so empty data is never assigned to the resource.
        ''' </summary>
        Private Sub ReadResourceFromDevice(res As AdvancedConfigurableResource)
            Dim configData = CType(Me.Project.DevicePlatform, IP2Platform).GetResourceConfigurationDataFromDevice(res)
            If configData Is Nothing OrElse configData.IsEmpty Then
                Throw New JSonReadException(New Newtonsoft.Json.Linq.JObject, String.Empty, "No device configuration to read from")
            End If

            res.AssignConfigurationData(configData, True)
        End Sub

#End Region

#Region " Importing "

        Private Sub ImportFromDevice()
            If TypeOf Me.Identifier Is ResourceChangeIdentifier Then
                Me.ImportResourceFromDevice(CType(Me.Identifier, ResourceChangeIdentifier))
            Else
                Throw New InvalidOperationException("Object cannot be imported from device")
            End If
        End Sub

        ''' <summary>
        ''' Creates the resource at the identifier's type and index, then fills it through the same
        ''' path that Read uses. If that fails, the half-created resource is deleted and the
        ''' original exception is rethrown with its stack intact, so a failed import leaves no new
        ''' resource behind.
        ''' </summary>
        Private Sub ImportResourceFromDevice(identifier As ResourceChangeIdentifier)
            Dim res As AdvancedConfigurableResource = CType(Me.Project.ResourceManager.CreateInactiveResource(identifier.Type, identifier.Index), AdvancedConfigurableResource)
            Try
                Me.ReadResourceFromDevice(res)

            Catch ex As Exception
                '// Cancel resource creation if failed
                res.Delete()
                Throw
            End Try
        End Sub

#End Region

#Region " Writing "

        Private Sub WriteToDevice()
            If TypeOf Me.Identifier Is ResourceChangeIdentifier Then
                Me.WriteResourceToDevice(CType(Me.Identifier, ResourceChangeIdentifier))
            Else
                Throw New InvalidOperationException("Object cannot be written to device")
            End If
        End Sub

        ''' <summary>
        ''' Works like the Read lookup, but the message says the resource is no longer in the
        ''' project, since a Write targets a resource that existed when the change was detected.
        ''' </summary>
        Private Sub WriteResourceToDevice(identifier As ResourceChangeIdentifier)
            Dim res As AdvancedConfigurableResource = CType(Me.Project.ResourceManager.GetResourceInfo(identifier.Type, identifier.Index), AdvancedConfigurableResource)
            If res Is Nothing Then
                Dim typeName = ResourceManager.GetResourceDisplayName(identifier.Type)
                Dim number = CStr(identifier.Index + 1)
                Throw New InvalidOperationException($"Project no longer contains resource {typeName} {number}.")
            Else
                Me.WriteResourceToDevice(res)
            End If
        End Sub

        Private Sub WriteResourceToDevice(res As AdvancedConfigurableResource)
            ' The platform is taken from the resource itself, not from Project.DevicePlatform, and
            ' it must be an IP2Platform.
            CType(res.DevicePlatform, IP2Platform).WriteResourceConfigurationToDevice(res)
        End Sub

#End Region


    End Class
End Namespace
