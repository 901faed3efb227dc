' Builds and queries a catalogue of platform resource types that can feed a SmartSense value. Only
' types marked present-value compatible are kept, each paired with its description. Lookups by
' type, by full name and by index all go over this one list, so the list's order defines the
' indices. Shared helpers filter a project's used resources to selectable ones and map a resource
' type to its device resource name.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.CschBase
Imports Braretix.Gpl.Model.Configuration.IP.Cx9907
Imports Braretix.Gpl.Model.Configuration.IP.Cx9961
Imports Braretix.Gpl.Model.Configuration.IP.Et2
Imports Braretix.Gpl.Model.Configuration.IP.GenericIO
Imports Braretix.Gpl.Model.Configuration.IP.Sair
Imports Braretix.Gpl.Model.Configuration.IP.Sega

Namespace Configuration.IP.SmartSense
    Public NotInheritable Class SmartSenseDataSourceResourceTypeManager
        ''' <summary>
        ''' The list is rebuilt in place by RefreshDataSourceResourceTypesInformation, so callers
        ''' holding the exposed list see the refresh.
        ''' </summary>
        Private m_DataSourceResourceTypes As New Generic.List(Of SmartSenseDataSourceResourceType)
        Public ReadOnly Property DataSourceResourceTypes As Generic.List(Of SmartSenseDataSourceResourceType)
            Get
                Return m_DataSourceResourceTypes
            End Get
        End Property

        Public Sub New()
            ' With no platform, the catalogue starts empty.
            Me.New(Nothing)
        End Sub

        Public Sub New(platform As Platforms.Platform)
            RefreshDataSourceResourceTypesInformation(platform)
        End Sub

        Public Sub RefreshDataSourceResourceTypesInformation(platform As Platforms.Platform)
            ' The list is cleared first, so a refresh never keeps entries from an earlier
            ' platform. A Nothing platform leaves it empty.
            m_DataSourceResourceTypes.Clear()
            If platform IsNot Nothing Then
                For Each resourceType As System.Type In platform.GetAllResourceTypes()
                    If IsPresentValueCompatible(resourceType) Then
                        m_DataSourceResourceTypes.Add(New SmartSenseDataSourceResourceType(resourceType, GetResourceTypeDescription(resourceType)))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the first entry whose type is the given type or a base of it. A base type listed
        ''' before a more specific one therefore wins.
        ''' </summary>
        Public Function GetDataSourceResourceType(resourceType As System.Type) As SmartSenseDataSourceResourceType
            For Each resourceTypeInfo As SmartSenseDataSourceResourceType In m_DataSourceResourceTypes
                If resourceTypeInfo.ResourceType IsNot Nothing AndAlso resourceTypeInfo.ResourceType.IsAssignableFrom(resourceType) Then
                    Return resourceTypeInfo
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The full name is matched ignoring case. The function returns -1 when nothing matches,
        ''' which GetDataSourceResourceTypeFromIndex then turns into Nothing.
        ''' </summary>
        Public Function GetDataSourceResourceTypeIndexFromFullName(resourceTypeFullName As String) As Integer
            For Each resourceTypeInfo As SmartSenseDataSourceResourceType In m_DataSourceResourceTypes
                If String.Equals(resourceTypeInfo.ResourceType.FullName, resourceTypeFullName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return DataSourceResourceTypes.IndexOf(resourceTypeInfo)
                End If
            Next
            Return -1
        End Function

        Public Function GetDataSourceResourceTypeFromIndex(index As Integer) As SmartSenseDataSourceResourceType
            ' Out-of-range indices, including -1, give Nothing rather than an exception.
            If index >= 0 AndAlso index < DataSourceResourceTypes.Count Then
                Return DataSourceResourceTypes(index)
            End If
            Return Nothing
        End Function

        Public Function GetDataSourceResourceTypeFullNameFromIndex(index As Integer) As String
            Dim resourceTypeInfo = GetDataSourceResourceTypeFromIndex(index)
            If resourceTypeInfo IsNot Nothing AndAlso resourceTypeInfo.ResourceType IsNot Nothing Then
                Return resourceTypeInfo.ResourceType.FullName
            End If
            ' An unknown index gives an empty string.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Collects the distinct catalogue entries for resources the project actually uses. They
        ''' appear in order of first use. Unselectable resources and resources with no catalogue
        ''' entry are skipped.
        ''' </summary>
        Public Function GetProjectDataSourceResourceTypes(project As Project) As Generic.List(Of SmartSenseDataSourceResourceType)
            Dim result As New Generic.List(Of SmartSenseDataSourceResourceType)()
            If project IsNot Nothing AndAlso project.ResourceManager IsNot Nothing Then
                For Each resourceUsageInfo In project.ResourceManager.UsedResources
                    If IsResourceSelectable(resourceUsageInfo) Then
                        Dim smartSenseDataSourceResourceType = GetDataSourceResourceType(resourceUsageInfo.GetType())
                        If smartSenseDataSourceResourceType IsNot Nothing AndAlso Not result.Contains(smartSenseDataSourceResourceType) Then
                            result.Add(smartSenseDataSourceResourceType)
                        End If
                    End If
                Next
            End If
            Return result
        End Function

        Public Shared Function GetResourceTypeDescription(resourceType As System.Type) As String
            If resourceType Is Nothing Then
                Return String.Empty
            End If
            ' A Description attribute on the type, or inherited by it, takes priority over the
            ' resource manager's display name.
            If resourceType.IsDefined(GetType(System.ComponentModel.DescriptionAttribute), True) Then
                Return (DirectCast(resourceType.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), True)(0), System.ComponentModel.DescriptionAttribute)).Description
            Else
                Return ResourceManager.GetResourceDisplayName(resourceType)
            End If
        End Function

        ''' <summary>
        ''' A type counts only if it carries the attribute and that attribute says compatible. Types
        ''' without the attribute are excluded.
        ''' </summary>
        Public Shared Function IsPresentValueCompatible(resourceType As Type) As Boolean
            If resourceType Is Nothing Then
                Return False
            End If
            If resourceType.IsDefined(GetType(Common.PresentValueCompatibleAttribute), True) Then
                Return (DirectCast(resourceType.GetCustomAttributes(GetType(Common.PresentValueCompatibleAttribute), True)(0), Common.PresentValueCompatibleAttribute)).IsCompatible
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Unconfigured IP resources and BACnet hardware outputs whose signal type is unassigned
        ''' cannot be chosen. Every other resource can.
        ''' </summary>
        Private Shared Function IsResourceSelectable(resource As ResourceUsageInfo) As Boolean
            Dim IPResourceE = TryCast(resource, IPResource)
            If IPResourceE IsNot Nothing AndAlso Not IPResourceE.IsConfigured Then
                Return False
            End If

            Dim bacnetHwOutputResource = TryCast(resource, BacnetIPHardwareOutputResource)
            If bacnetHwOutputResource IsNot Nothing AndAlso bacnetHwOutputResource.SignalType.Value = BacnetIPOutputSignalType.Unassigned Then
                Return False
            End If
            Return True
        End Function

        Public Shared Function GetProjectDataSourceResourceInstances(project As Project, resourceType As System.Type) As Generic.List(Of ResourceUsageInfo)
            Dim result As New Generic.List(Of ResourceUsageInfo)()
            If project IsNot Nothing AndAlso project.ResourceManager IsNot Nothing AndAlso resourceType IsNot Nothing Then
                For Each resourceUsageInfo In project.ResourceManager.UsedResources
                    ' The type must match exactly, so subclasses of resourceType are not returned.
                    ' This differs from GetDataSourceResourceType, which uses assignability.
                    If resourceUsageInfo.GetType() Is resourceType AndAlso IsResourceSelectable(resourceUsageInfo) Then
                        result.Add(resourceUsageInfo)
                    End If
                Next
            End If
            Return result
        End Function

        Public Shared Function GetResourceTypeDeviceResourceName(resourceType As Type, platform As Platforms.Platform) As String
            ' Internal variable resource types, and their subclasses, all map to one fixed name.
            ' The other types are resolved by the configurable-resource helper for the given
            ' platform.
            If GetType(InternalVariableResource).IsAssignableFrom(resourceType) Then
                Return "InternalValue"
            End If
            Return AdvancedConfigurableResource.GetResourceTypeDeviceResourceName(resourceType, platform)
        End Function
    End Class
End Namespace
