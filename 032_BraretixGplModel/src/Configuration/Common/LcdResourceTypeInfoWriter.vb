' Writes the header entry and per-resource information for one resource type into the two streams
' filled by the manager's resource-information step. A type with no resources writes nothing, and
' that is how the caller decides whether to count it.
Imports System.IO
Imports Braretix.Shared.Tools

Namespace Configuration.Common
    Public Class LcdResourceTypeInfoWriter
        Public ReadOnly Property Manager As LcdScreenConfigurationManager
            Get
                Return m_Manager
            End Get
        End Property

        Private ReadOnly m_Manager As LcdScreenConfigurationManager

        Public ReadOnly Property ResourceType As Type
            Get
                Return m_ResourceType
            End Get
        End Property

        Private ReadOnly m_ResourceType As Type

        Public ReadOnly Property WriteInactiveResources As Boolean
            Get
                Return m_WriteInactiveResources
            End Get
        End Property

        Private ReadOnly m_WriteInactiveResources As Boolean

        Public Sub New(manager As LcdScreenConfigurationManager, resourceType As Type)
            Me.New(manager, resourceType, False)
        End Sub

        Public Sub New(manager As LcdScreenConfigurationManager, resourceType As Type, ByVal writeInactiveResources As Boolean)
            m_Manager = manager
            m_ResourceType = resourceType
            m_WriteInactiveResources = writeInactiveResources
        End Sub

        Public Sub WriteToStream(platform As Platforms.Platform, headerStream As Stream, infoStream As Stream)
            If WriteInactiveResources Then
                ' Inactive resources for every index up to the platform maximum are created first,
                ' so that GetResources, asked to include inactive ones, returns the full set.
                For resIndex As Integer = 0 To Manager.Platform.GetMaximumNumberOfResource(ResourceType) - 1
                    Manager.Project.ResourceManager.CreateInactiveResource(ResourceType, resIndex)
                Next
            End If

            Dim resources As List(Of ResourceUsageInfo) = Manager.Project.ResourceManager.GetResources(ResourceType, WriteInactiveResources)

            If resources.Count = 0 Then
                Return
            End If

            ' The four-byte entry holds the page id, the resource count, and the info stream
            ' position before this type's entries, which is the offset of its data within the info
            ' section. For example, a type that follows one whose info took 12 bytes gets offset
            ' 12.
            headerStream.WriteByte(CByte(Manager.GetResourcePageId(ResourceType)))
            headerStream.WriteByte(CByte(resources.Count))
            headerStream.Write(BinaryConverter.GetBytes(CULng(infoStream.Position), 2, platform.DefaultEndianness), 0, 2)

            For Each res As ResourceUsageInfo In resources
                Manager.CreateInformationWriterForResource(res).WriteToStream(platform, infoStream)
            Next
        End Sub
    End Class
End Namespace
