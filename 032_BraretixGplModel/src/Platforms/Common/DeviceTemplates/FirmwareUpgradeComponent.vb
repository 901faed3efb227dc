' Describes firmware upgrade settings read from one template XML element: a default file id, the
' maximum image length, a version id, which devices the upgrade covers, and a list of compatible
' model types. The constructor fills all of this once. GetFirmwareFileId then resolves the file id
' to use. For an extension template, the model type can pick a per-device file id from the
' supported-device list, and otherwise the component's own FileId is used.
Imports System.Xml
Imports Braretix.Shared
Imports Braretix.Shared.Xml

Namespace Platforms.Common.DeviceTemplates
    ''' <summary>
    ''' Represents the FirmwareUpgrade component.
    ''' </summary>
    Public Class FirmwareUpgradeComponent
        Inherits DeviceTemplateComponent

#Region " Attributes "

        Private m_FileId As Integer
        Private m_VersionId As Integer
        Private m_MaxLength As Integer
        Private m_SupportsAllDevices As Boolean
        ''' <summary>
        ''' Stays empty when the SupportedDevices element is missing or marked supportsAll, because
        ''' entries are only read when neither holds.
        ''' </summary>
        Private m_SupportedDevices As New List(Of DeviceExtensionFirmwareInfo)
        Private m_CompatibleDeviceModelTypes As New List(Of String)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the FileID reserved for the Firmware image.
        ''' </summary>
        Public ReadOnly Property FileId() As Integer
            Get
                Return m_FileId
            End Get
        End Property

        ''' <summary>
        ''' Gets the MaxLength of the Firmware image.
        ''' </summary>
        Public ReadOnly Property MaxLength() As Integer
            Get
                Return m_MaxLength
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the Firmware upgrade applies to all devices.
        ''' </summary>
        Public ReadOnly Property SupportsAllDevices() As Boolean
            Get
                Return m_SupportsAllDevices
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of supported devices.
        ''' </summary>
        Public ReadOnly Property SupportedDevices() As List(Of DeviceExtensionFirmwareInfo)
            Get
                Return m_SupportedDevices
            End Get
        End Property

        ''' <summary>
        ''' Gets the VersionID of the FirmwareUpgrade application.
        ''' </summary>
        Public ReadOnly Property VersionId() As Integer
            Get
                Return m_VersionId
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of products that are compatible with this firmware.
        ''' </summary>
        Public ReadOnly Property CompatibleDeviceModelTypes() As List(Of String)
            Get
                Return m_CompatibleDeviceModelTypes
            End Get
        End Property

#End Region

#Region " Initialization "

        ''' <summary>
        ''' Creates a new <see cref="FirmwareUpgradeComponent"></see> from the given XML element.
        ''' </summary>
        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)

            ' Absent attributes fall back to these defaults: file id 3, max length 256000, version
            ' id 1.
            m_FileId = template.TemplateManager.GetAttributeValue("fileId", node, 3)
            m_MaxLength = template.TemplateManager.GetAttributeValue("maxLength", node, 256000)
            m_VersionId = template.TemplateManager.GetAttributeValue("versionId", node, 1)

            ' The XmlNode indexer returns the first child element named SupportedDevices, or
            ' Nothing when there is none; in that case SupportsAllDevices stays False and the list
            ' stays empty.
            Dim xmlSupportedDevices As XmlNode = node("SupportedDevices")

            If xmlSupportedDevices IsNot Nothing Then
                m_SupportsAllDevices = template.TemplateManager.GetAttributeValue("supportsAll", xmlSupportedDevices, False)

                ' With supportsAll true, the SupportedDevice children are ignored entirely.
                If Not m_SupportsAllDevices Then
                    For Each xmlSupportedDevice As XmlNode In xmlSupportedDevices.SelectNodes("child::SupportedDevice")
                        Dim supportedDeviceModelType As String = template.TemplateManager.GetAttributeValue("modelType", xmlSupportedDevice, [String].Empty)
                        'NOTE: default for deviceTemplateFileId is -1 meaning that FirmwareUpgradeComponent.FileId must be used
                        Dim supportedDeviceTemplateFileId As Integer = template.TemplateManager.GetAttributeValue("fileId", xmlSupportedDevice, -1)

                        ' A SupportedDevice with a missing or empty modelType is dropped, together
                        ' with its fileId.
                        If Not String.IsNullOrEmpty(supportedDeviceModelType) Then
                            Me.m_SupportedDevices.Add(New DeviceExtensionFirmwareInfo(supportedDeviceModelType, supportedDeviceTemplateFileId))
                        End If
                    Next
                End If
            End If

            Dim xmlCompatibleDeviceModels As XmlNodeList = node.SelectNodes("child::CompatibleDeviceModel")

            ' Each CompatibleDeviceModel child adds one entry in document order, with the
            ' modelType as read, so duplicates remain.
            For Each xmlModelType As XmlNode In xmlCompatibleDeviceModels
                Dim modelType = template.TemplateManager.GetAttributeValue("modelType", xmlModelType, [String].Empty)
                Me.m_CompatibleDeviceModelTypes.Add(modelType)
            Next
        End Sub


        ''' <summary>
        ''' Only Extension templates consult the supported-device list. The first entry whose model
        ''' type matches case-insensitively supplies the id. If nothing matches, or the match
        ''' carries -1 because it had no fileId attribute, FileId is returned. Example: with FileId
        ''' 3 and an entry "ABC" whose fileId is 7, ("abc", Extension) gives 7, while any other
        ''' template type gives 3.
        ''' </summary>
        Public Function GetFirmwareFileId(templateType As DeviceTemplateType, modelType As String) As Integer
            If templateType = DeviceTemplateType.Extension Then
                Dim extFileId As Integer = -1

                For Each supportedDevice As DeviceExtensionFirmwareInfo In SupportedDevices
                    If String.Equals(modelType, supportedDevice.ModelType, StringComparison.InvariantCultureIgnoreCase) Then
                        extFileId = supportedDevice.FileId
                        Exit For
                    End If
                Next

                If extFileId <> -1 Then
                    Return extFileId
                End If
            End If

            Return FileId
        End Function

#End Region
    End Class
End Namespace
