Imports System.Text.RegularExpressions
Imports System.Reflection
Imports System.Xml
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Xml

Namespace Platforms.Common.DeviceTemplates
''' <summary>
''' One manager per platform. Templates are kept both in a dictionary keyed by lowercased ModelType
''' and in a list in load order, and both must change together.
''' </summary>
Public MustInherit Class DeviceTemplateManager
    Private m_DeviceTemplates As New Dictionary(Of String, DeviceTemplate)
    Private m_DeviceTemplateList As New List(Of DeviceTemplate)

    ''' <summary>
    ''' Returs the List(Of DeviceTemplate) supported by platform
    ''' </summary>
    Public ReadOnly Property DeviceTemplates As List(Of DeviceTemplate)
        Get
            Return m_DeviceTemplateList
        End Get
    End Property

    ''' <summary>
    ''' Shared by all managers and read only while templates load. Changing it affects only later
    ''' loads.
    ''' </summary>
    Private Shared _IncludeDebugOnlyDevices As Boolean
    Public Shared Property IncludeDebugOnlyDevices() As Boolean
        Get
            Return _IncludeDebugOnlyDevices
        End Get
        Set(value As Boolean)
            _IncludeDebugOnlyDevices = value
        End Set
    End Property

    Public MustOverride ReadOnly Property SupportedPlatformType As Type

#Region "Public interface"

    ''' <summary>
    ''' Replaces the current device templates with the ones specified in the xml file named <paramref name="fileName"/>
    ''' </summary>
    Public Sub ReadDeviceTemplatesFromFile(fileName As String)
        ReadDeviceTemplateDefinition(System.IO.File.ReadAllText(fileName))
    End Sub

    ''' <summary>
    ''' Replaces the current device templates with the ones specified in the xml resource named <paramref name="resourceName"/> contained
    ''' within the specified assembly <paramref name="asm"/>.
    ''' </summary>
    Public Sub ReadDeviceTemplatesFromResource(asm As Assembly, resourceName As String)
        Dim xmlDefinition As String
        ' The resource name is prefixed with the namespace of Project, not a namespace of asm.
        Using stream As System.IO.Stream = asm.GetManifestResourceStream(GetType(Braretix.Gpl.Model.Project).Namespace & "." & resourceName)
            Dim buffer(CInt(stream.Length - 1)) As Byte
            stream.Read(buffer, 0, buffer.Length)
            ' The bytes are decoded as UTF-8, and a leading byte-order mark is dropped.
            xmlDefinition = System.Text.Encoding.UTF8.GetString(buffer).TrimStart(ChrW(&HFEFF))
        End Using
        ReadDeviceTemplateDefinition(xmlDefinition)
    End Sub

    ''' <summary>
    ''' Replaces the current device templates with the ones specified in <paramref name="xmlDefinition"/>.
    ''' </summary>
    Public Sub ReadDeviceTemplateDefinition(xmlDefinition As String)
        Dim xmlDoc As New XmlDocument()
        ' The XML is parsed before clearing, so a malformed document throws and leaves the current
        ' templates in place.
        xmlDoc.LoadXml(xmlDefinition)

        m_DeviceTemplates.Clear()
        m_DeviceTemplateList.Clear()
        LoadTemplatesFromDocument(xmlDoc)

        ' Extension templates are merged after the base ones. Where component names collide, the
        ' base template's component is kept. Each extension type needs a constructor taking one
        ' argument, which receives Nothing.
        For Each type As Type In Platform.GetExtensionsForPlatformType(SupportedPlatformType)
            Dim extension As PlatformExtension = DirectCast(Activator.CreateInstance(type, New Object() {Nothing}), PlatformExtension)
            If (TypeOf extension Is StackBasedPlatformExtension) Then
                MergeWith(DirectCast(extension, StackBasedPlatformExtension).GetDeviceTemplateExtension)
            End If
        Next

        ' Compatibility pairs are applied last, so they can name model types that extensions
        ' added.
        Dim sect As PlatformConfigurationSection = ConfigurationTools.GetSection(Of PlatformConfigurationSection)()
        For Each compMod As String In sect.CompatibleDeviceModels.ToItemList
            ' Entries take the form "A=B". Entries without "=" are skipped, and any part after a
            ' second "=" is ignored.
            Dim ar() As String = compMod.Split("="c)
            If (ar.Length > 1) Then
                Dim t1 As DeviceTemplate = Me.GetTemplateForModelType(ar(0))
                Dim t2 As DeviceTemplate = Me.GetTemplateForModelType(ar(1))
                If (t1 IsNot Nothing AndAlso t2 IsNot Nothing) Then
                    Dim firm1 As FirmwareUpgradeComponent = DirectCast(t1.GetComponent(GetType(FirmwareUpgradeComponent)), FirmwareUpgradeComponent)
                    Dim firm2 As FirmwareUpgradeComponent = DirectCast(t2.GetComponent(GetType(FirmwareUpgradeComponent)), FirmwareUpgradeComponent)
                    ' The link is recorded both ways, and only when both model types exist and
                    ' both have a firmware upgrade component.
                    If (firm1 IsNot Nothing AndAlso firm2 IsNot Nothing) Then
                        firm1.CompatibleDeviceModelTypes.Add(t2.ModelType)
                        firm2.CompatibleDeviceModelTypes.Add(t1.ModelType)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub LoadTemplatesFromDocument(document As XmlDocument)
        Dim templateNodes As XmlNodeList = document.SelectNodes("/DeviceTemplates/DeviceTemplate")
        Dim template As DeviceTemplate
        For Each node As XmlNode In templateNodes
            ' A debugOnly template loads only when IncludeDebugOnlyDevices is set or the build is
            ' a debug version.
            If (IncludeDebugOnlyDevices OrElse Not String.Equals(GetAttributeValue("debugOnly", node, "false").Trim, "true", StringComparison.InvariantCultureIgnoreCase) OrElse Platform.IsDebugVersion) Then
                template = New DeviceTemplate(Me)
                ' Registration comes first, because decoding picks each component's type from the
                ' registered names.
                RegisterTemplateComponents(template)
                template.DecodeDeviceTemplate(node)
                If (GetTemplateForModelType(template.ModelType) IsNot Nothing) Then
                    ' A repeated model type only contributes components that are new to the first
                    ' template. The first template's name, generation, type and obsolete flag stay
                    ' unchanged.
                    GetTemplateForModelType(template.ModelType).MergeWith(template)
                Else
                    ' A template with no modelType is dropped without notice.
                    If (Not String.IsNullOrEmpty(template.ModelType)) Then
                        m_DeviceTemplates.Add(template.ModelType.ToLower, template)
                        m_DeviceTemplateList.Add(template)
                    End If
                End If
            End If
        Next
    End Sub

    Protected Overridable Sub RegisterTemplateComponents(template As DeviceTemplate)
        ' Each template gets fresh extension instances. For the same short name, a later
        ' extension's registration overrides an earlier one's.
        For Each type As Type In Platform.GetExtensionsForPlatformType(SupportedPlatformType)
            DirectCast(Activator.CreateInstance(type, New Object() {Nothing}), PlatformExtension).RegisterTemplateComponents(template)
        Next
    End Sub

    ''' <summary>
    ''' Adds to the loaded templates instead of replacing them. Nothing or an empty string is
    ''' ignored.
    ''' </summary>
    Public Sub MergeWith(xmlDefinition As String)
        If (String.IsNullOrEmpty(xmlDefinition)) Then
            Return
        End If

        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(xmlDefinition)

        LoadTemplatesFromDocument(xmlDoc)
    End Sub

    Public Function GetTemplateForModelType(modelType As String) As DeviceTemplate
        ' Lookup ignores case through ToLower. A Nothing modelType throws.
        If (m_DeviceTemplates.ContainsKey(modelType.ToLower)) Then
            Return m_DeviceTemplates(modelType.ToLower)
        End If
        Return Nothing
    End Function

    Public Shared Function GetTemplateForModelType(platformType As Type, modelType As String) As DeviceTemplate
        ' Returns Nothing when the platform has no template manager.
        Return GetPlatformDeviceTemplateManager(platformType)?.GetTemplateForModelType(modelType)
    End Function

    ''' <summary>
    ''' Gets the value of the XmlAttribute with the name "<paramref name="attributeName"/>" for the specified xml node. The resulting value
    ''' will be formatted based on the formatting specified in the xml attribute value.
    ''' </summary>
    ''' <remarks>
    ''' Formatting string of an attribute value doesn't support nested expressions. Any formatting expression must be
    ''' terminated before an other one starts.
    ''' </remarks>
    Public Function GetAttributeValue(attributeName As String, fromNode As XmlNode, defaultValue As Object) As String
        ' Each {key} or {key:default} expression is passed through GetVariableValue. With the base
        ' implementation, "x{count:4}y" becomes "x4y" and "{ model }" becomes "model". A key
        ' cannot contain "}", ":" or whitespace, and a default runs up to the first "}" and is
        ' trimmed.
        Dim value As String = XmlTools.GetAttributeValue(attributeName, fromNode, defaultValue)

        Dim keywords As MatchCollection
        Dim exp As String = String.Empty
        exp &= "\{"            'Start keyword
        exp &= "(\s*)?"        'Whitespace
        exp &= "(?<key>[^}:\s]+)" 'All characters before the end keywordSeparator
        exp &= "\s*(:\s*(?<defaultValue>[^}]+))?(\s*)?" 'Optional default value after the keywordSeparator
        exp &= "\}"            'End keyword

        keywords = Regex.Matches(value, exp, RegexOptions.RightToLeft)

        For Each m As Match In keywords
            If (m.Groups("defaultValue").Success) Then
                ' Replace substitutes every occurrence of the matched text, so an expression that
                ' repeats is resolved in one pass.
                value = value.Replace(m.Value, GetVariableValue(m.Groups("key").Value, m.Groups("defaultValue").Value.Trim))
            Else
                value = value.Replace(m.Value, GetVariableValue(m.Groups("key").Value, String.Empty))
            End If
        Next

        Return value
    End Function

    ''' <summary>
    ''' Gets the device dependant value for the specified keyword. If the keyword is not known, the defaultValue
    ''' is returned instead.
    ''' </summary>
    Protected Overridable Function GetVariableValue(keyword As String, defaultValue As String) As String
        ' The base version never resolves keywords. It returns the default, or the keyword text
        ' when the default is empty, and overrides supply the device values.
        If (Not String.IsNullOrEmpty(defaultValue)) Then
            Return defaultValue
        End If
        Return keyword
    End Function

    Protected Sub RemoveTemplate(templateToRemove As DeviceTemplate)
        m_DeviceTemplateList.Remove(templateToRemove)
        ' Removes the template from both collections so they stay in step.
        m_DeviceTemplates.Remove(templateToRemove.ModelType.ToLower)
    End Sub

    ''' <summary>
    ''' Gets the type to be used as the DeviceTemplateComponent type for the node element when a specific DeviceTemplateComponent
    ''' cannot be automatically be associated with the node element (based on its name). The default behavior always returns 
    ''' DeviceTemplateComponent.
    ''' </summary>
    ''' <param name="componentNode"></param>
    Public Overridable Function GetGenericTypeForUnknownComponentNode(componentNode As System.Xml.XmlNode) As Type
        ' Any type returned here needs a constructor taking (XmlNode, DeviceTemplate).
        Return GetType(DeviceTemplateComponent)
    End Function

    ''' <summary>
    ''' Gets a list of all the supported device model names (devices types). This list returns every
    ''' type of device that is a ISupportsDeviceTemplate with platformType that this template manager
    ''' supports. This method is useful for adding extensions.
    ''' </summary>
    Public Function GetSupportedExtensionDeviceNames(devicePlatform As ISupportsDeviceTemplate) As List(Of String)
        Dim nameList As New List(Of String)

        ' Only Extension templates with a DeviceInformation component are considered, and names
        ' may repeat across templates.
        For Each extensionTemplate As DeviceTemplate In DeviceTemplates.FindAll(
                Function(template As DeviceTemplate)
                    Return template.Type.Equals(DeviceTemplateType.Extension) AndAlso
                           template.GetComponent("DeviceInformation") IsNot Nothing
                End Function
        )
            ' A component named FirmwareUpgrade that is not a FirmwareUpgradeComponent makes
            ' DirectCast throw.
            If DoesFirmwareSupportDevicePlatform(DirectCast(extensionTemplate.GetComponent("FirmwareUpgrade"), FirmwareUpgradeComponent), devicePlatform) Then
                For Each ext As DeviceInformationExtension In DirectCast(extensionTemplate.GetComponent("DeviceInformation"), DeviceInformationComponent).Extensions
                    nameList.Add(ext.Name)
                Next
            End If
        Next

        Return nameList
    End Function

    ''' <summary>
    ''' Verifies if the given firmware supports the specified device platform.
    ''' </summary>
    ''' <param name="firmware">The firmware to verify</param>
    ''' <param name="platform"></param>
    Private Function DoesFirmwareSupportDevicePlatform(firmware As FirmwareUpgradeComponent, platform As ISupportsDeviceTemplate) As Boolean
        ' A missing firmware component never supports the platform. SupportsAllDevices accepts any
        ' platform. Otherwise the model types must match, ignoring case.
        Return (firmware IsNot Nothing AndAlso (firmware.SupportsAllDevices OrElse (firmware.SupportedDevices.Exists(Function(device As DeviceExtensionFirmwareInfo) String.Equals(device.ModelType, platform.DeviceTemplate.ModelType, StringComparison.InvariantCultureIgnoreCase)))))
    End Function

#End Region


    ''' <summary>
    ''' Returns the device model type for a specific device.
    ''' </summary>
    Public Shared Function GetDeviceModelType(device As IDevice) As String
        Dim modelType As String = String.Empty
        ' The database information service is preferred. The result is an empty string when the
        ' device is Nothing or has neither service.
        Dim databaseDeviceInfo = device?.GetService(Of IDatabaseDeviceInformationService)
        If (databaseDeviceInfo IsNot Nothing) Then
            modelType = databaseDeviceInfo.ModelId
        Else
            Dim deviceInformation = device?.GetService(Of IDeviceInformationService)
            If (deviceInformation IsNot Nothing) Then
                modelType = deviceInformation.ModelId
            End If
        End If
        Return modelType
    End Function

    ''' <summary>
    ''' Based on the device model type specified in the device CCO, this method will call the registered method:
    ''' <seealso cref="ChangeDeviceTemplateProviderAttribute"/>.
    ''' </summary>    
    Public Shared Sub ChangeDeviceTemplate(device As IDevice, deviceTemplate As DeviceTemplate)
        ' The target platform comes from the template's manager. A Nothing template or manager
        ' does nothing.
        Dim platformType As Type = deviceTemplate?.TemplateManager?.SupportedPlatformType

        ' We want the method with the Custom attribute ChangeDeviceTemplateProviderAttribute
        ' The registered method name depends on the platform which is why we must look for it as shown below
        If platformType IsNot Nothing AndAlso platformType.IsDefined(GetType(ChangeDeviceTemplateProviderAttribute), True) Then
            Dim att As ChangeDeviceTemplateProviderAttribute = DirectCast(platformType.GetCustomAttributes(GetType(ChangeDeviceTemplateProviderAttribute), True)(0), ChangeDeviceTemplateProviderAttribute)
            ' The named method must be static and take (IDevice, DeviceTemplate).
            Dim changeTemplateMethod As MethodInfo = platformType.GetMethod(att.ChangeDeviceTemplateMethodName, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            Try
                ' Every exception is swallowed, including when the method name does not resolve,
                ' so callers get no signal that the change failed.
                changeTemplateMethod.Invoke(Nothing, New Object() {device, deviceTemplate})
            Catch ex As Exception
                'Do nothing.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Nothing is cached here, so each call invokes the platform's static, parameterless provider
    ''' method again. Any failure yields Nothing.
    ''' </summary>
    Private Shared Function GetPlatformDeviceTemplateManager(platformType As Type) As DeviceTemplateManager
        Dim templateManager As DeviceTemplateManager = Nothing
        ' We want the method with the Custom attribute DeviceTemplateManagerProviderAttribute
        ' The registered method name depends on the platform which is why we must look for it as shown below
        If platformType.IsDefined(GetType(DeviceTemplateManagerProviderAttribute), True) Then
            Dim att As DeviceTemplateManagerProviderAttribute = DirectCast(platformType.GetCustomAttributes(GetType(DeviceTemplateManagerProviderAttribute), True)(0), DeviceTemplateManagerProviderAttribute)
            Dim getManagerMethod As MethodInfo = platformType.GetMethod(att.GetManagerMethodName, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            Try
                templateManager = DirectCast(getManagerMethod.Invoke(Nothing, New Object() {}), DeviceTemplateManager)
            Catch ex As Exception
                'Do nothing.
            End Try
        End If
        Return templateManager
    End Function

    Private Shared Function IsPlatformTypeSupportsTemplate(platformType As Type) As Boolean
        Return (GetPlatformDeviceTemplateManager(platformType) IsNot Nothing)
    End Function

    ''' <summary>
    ''' Returns True if any of the Device's platforms supports the template
    ''' </summary>    
    Public Shared Function DoesDevicePlatformsSupportsTemplate(device As IDevice) As Boolean
        ' True as soon as any platform has a template manager, whatever the device's model type.
        For Each platformType As Type In PlatformManager.GetPlatformTypesSupportingDevice(device)
            If (IsPlatformTypeSupportsTemplate(platformType)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Based on the device model type specified in the device CCO, gets the registered DeviceTemplate of this model type.
    ''' Only DeviceTemplates in registered platforms of this device will be returned. Empty list if none.
    ''' </summary>
    Public Shared Function GetDeviceModelTemplates(device As IDevice) As List(Of DeviceTemplate)
        Dim templates As New List(Of DeviceTemplate)
        Dim modelType As String = GetDeviceModelType(device)
        ' Returns at most one template per platform. An empty model type finds none, because
        ' templates without a model type are never registered.
        For Each platformType As Type In PlatformManager.GetPlatformTypesSupportingDevice(device)
            Dim templateManager As DeviceTemplateManager = GetPlatformDeviceTemplateManager(platformType)
            Dim template As DeviceTemplate = templateManager?.GetTemplateForModelType(modelType)
            If (template IsNot Nothing) Then
                templates.Add(template)
            End If
        Next
        Return templates
    End Function

    ''' <summary>
    ''' Gets all the DeviceTemplates registered in the platforms supporting this device.
    ''' Empty list if none.
    ''' </summary>
    Public Shared Function GetSupportedDeviceModels(device As IDevice) As List(Of DeviceTemplate)
        ' The same model type can appear once for each platform. Extension and obsolete templates
        ' are included.
        Dim templates As New List(Of DeviceTemplate)
        For Each platformType As Type In PlatformManager.GetPlatformTypesSupportingDevice(device)
            Dim templateManager As DeviceTemplateManager = GetPlatformDeviceTemplateManager(platformType)
            If (templateManager IsNot Nothing) Then
                templates.AddRange(templateManager.DeviceTemplates)
            End If
        Next
        Return templates
    End Function


End Class
End Namespace
