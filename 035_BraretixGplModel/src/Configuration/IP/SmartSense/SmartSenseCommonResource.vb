' Holds the shared configuration of the BLE room device (enumerations, values, group definitions,
' custom images and custom actions) as one project resource, each part kept by its own manager
' object. New resources create the managers in InternalSetupResource, while loaded ones get them
' back from SetObjectData; setup then rebuilds the enumeration manager if its type is wrong and
' prepares definitions and values. Add, remove and value-change events from the managers raise a
' revision counter, and GetCompilableCrcData writes every manager's content into one XML string
' for CRC data. Compilation output is copied into four XML string properties and two filename
' maps, which BuildDeviceFileEntries turns into in-memory language and PNG files for the device.
' Validation needs an IP platform and a successful compile before the base checks run.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Extensions
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' The two mode flags are joined with Or, so both apply. InactiveAllowed goes with
    ''' GetSmartSenseCommonResource, which obtains the instance through CreateInactiveResource.
    ''' </summary>
    <DefaultResourceModeAttribute(ResourceMode.SolidState Or ResourceMode.InactiveAllowed)>
    <ResourceBlockInfoAttribute(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense.SmartSenseModule))>
    <ObjectXmlReaderAttribute(GetType(SmartSenseCommonResourceXmlReader))>
    <ResourceConfigurationInfoAttribute("SmartSenseCommon")>
    <ObjectXmlWriterAttribute(GetType(SmartSenseCommonResourceXmlWriter))>
    <ComponentModel.DescriptionAttribute("BLE Room Device Resources")>
    <Serializable()>
    Public Class SmartSenseCommonResource
        Inherits IPResource
        Implements ISmartSenseResource
        Implements ISmartSenseValueManagerProvider
        Implements ISmartSenseCompilableCrcDataProvider

        ''' <summary>
        ''' The managers are NonSerialized, so GetObjectData and SetObjectData store them by hand
        ''' under named keys, and a new manager field must be added in both. Because they are
        ''' WithEvents, assigning a new instance moves the Handles subscriptions in the revision
        ''' region to that instance.
        ''' </summary>
        <NonSerialized>
        Private WithEvents m_EnumerationManager As SmartSenseEnumerationManager

        <NonSerialized>
        Private WithEvents m_ValueManager As SmartSenseValueManager

        <NonSerialized>
        Private WithEvents m_GroupDefinitionManager As SmartSenseGroupDefinitionManager

        <NonSerialized>
        Private WithEvents m_CustomImageManager As SmartSenseCustomImageManager

        <NonSerialized>
        Private WithEvents m_CustomActionManager As SmartSenseCustomActionManager

        ''' <summary>
        ''' This manager is not stored at all. InternalSetupResource builds a new one for the
        ''' current Project on every setup.
        ''' </summary>
        <NonSerialized>
        Private WithEvents m_ConfigurationCompilationManager As SmartSenseConfigurationCompilationManager

        ''' <summary>
        ''' Maps a language display name to its device filename. ReadLanguagesFromCompilationOutput
        ''' fills it and BuildDeviceFileEntries reads it, so it stays empty until compilation output
        ''' has been read on this instance.
        ''' </summary>
        <NonSerialized>
        Private m_CompilationLanguageFiles As New Dictionary(Of String, String)

        ''' <summary>
        ''' Maps a custom image index to its device filename. It is filled the same way and is also
        ''' empty until compilation output is read.
        ''' </summary>
        <NonSerialized>
        Private m_CompilationImageFiles As New Dictionary(Of Integer, String)

        ''' <summary>
        ''' Is within scope only while GetCompilableCrcData runs, and that state is what
        ''' IsComputingCompilableCrcData reports.
        ''' </summary>
        <NonSerialized>
        Private m_CompilableDataXmlWrittingMonitor As New [Shared].Runtime.ConcurrentExecutionScopeMonitor()

        ''' <summary>
        ''' Each revision handler at the end of the class increases this counter, and its Current
        ''' value is exposed as ConfigurationRevisionNumber.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationRevison As New [Shared].Configuration.RevisionCounter() With {
          .AllowAutomaticReset = UInteger.MaxValue
        }

        <Browsable(False)>
        Public ReadOnly Property ProjectCustomEnumerationManager As CustomEnumerationManager
            Get
                ' Gives Nothing instead of throwing when the resource is not attached to a
                ' project.
                Return If(Project Is Nothing, Nothing, Project.CustomEnumerations)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property EnumerationManager As SmartSenseEnumerationManager
            Get
                Return m_EnumerationManager
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ValueManager As SmartSenseValueManager Implements ISmartSenseValueManagerProvider.ValueManager
            Get
                Return m_ValueManager
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property GroupDefinitionManager As SmartSenseGroupDefinitionManager
            Get
                Return m_GroupDefinitionManager
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CustomImageManager As SmartSenseCustomImageManager
            Get
                Return m_CustomImageManager
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CustomActionManager As SmartSenseCustomActionManager
            Get
                Return m_CustomActionManager
            End Get
        End Property

        ''' <summary>
        ''' The override only adds Browsable(False); the value comes unchanged from the base.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property ObjectDescription As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectDescription
            End Get
        End Property

        ''' <summary>
        ''' This resource gives an empty summarized identification.
        ''' </summary>
        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Stays Nothing until InternalSetupResource has run, and ValidateConfiguration calls it
        ''' without a check.
        ''' </summary>
        Public ReadOnly Property ConfigurationCompilationManager As SmartSenseConfigurationCompilationManager
            Get
                Return m_ConfigurationCompilationManager
            End Get
        End Property

        ''' <summary>
        ''' Each of the four compilation data properties casts the entry registered in
        ''' InitializeProperties, so the key string here must match that registration exactly. The
        ''' value is XML text written by the matching Read...FromCompilationOutput method.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <LegacyNames("CompilationLanguagesXml")>
        Public ReadOnly Property CompilationLanguagesData As GenericProperty(Of String)
            Get
                Return CType(Properties("CompilationLanguagesData"), GenericProperty(Of String))
            End Get

        End Property

        <Browsable(False)>
        <XmlVisible(False)>
        <LegacyNames("CompilationEnumerationsXml")>
        Public ReadOnly Property CompilationEnumerationsData As GenericProperty(Of String)
            Get
                Return CType(Properties("CompilationEnumerationsData"), GenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        <XmlVisible(False)>
        <LegacyNames("CompilationValuesXml")>
        Public ReadOnly Property CompilationValuesData As GenericProperty(Of String)
            Get
                Return CType(Properties("CompilationValuesData"), GenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        <XmlVisible(False)>
        <LegacyNames("CompilationCustomImagesXml")>
        Public ReadOnly Property CompilationCustomImagesData As GenericProperty(Of String)
            Get
                Return CType(Properties("CompilationCustomImagesData"), GenericProperty(Of String))
            End Get
        End Property

        Private ReadOnly Property CompilableDataXmlWrittingMonitor As [Shared].Runtime.ConcurrentExecutionScopeMonitor
            Get
                Return m_CompilableDataXmlWrittingMonitor
            End Get
        End Property

        ''' <summary>
        ''' Callers that reach this resource through ISmartSenseCompilableCrcDataProvider can check
        ''' it to know that a CRC serialization is in progress.
        ''' </summary>
        Public ReadOnly Property IsComputingCompilableCrcData As Boolean Implements ISmartSenseCompilableCrcDataProvider.IsComputingCompilableCrcData
            Get
                Return CompilableDataXmlWrittingMonitor.CurrentlyWithinScope
            End Get
        End Property

        Public ReadOnly Property ConfigurationRevison As [Shared].Configuration.RevisionCounter
            Get
                Return m_ConfigurationRevison
            End Get
        End Property

        ''' <summary>
        ''' It is private yet implements the interface member, so it can only be read through
        ''' ISmartSenseCompilableCrcDataProvider.
        ''' </summary>
        Private ReadOnly Property ConfigurationRevisionNumber As UInteger Implements ISmartSenseCompilableCrcDataProvider.ConfigurationRevisionNumber
            Get
                Return ConfigurationRevison.Current
            End Get
        End Property

#Region "Events"
        ''' <summary>
        ''' Raised again from the compilation manager's event, with this resource as sender and
        ''' empty arguments.
        ''' </summary>
        Public Event CompilationOutputChanged(sender As Object, e As EventArgs)
#End Region

#Region "Constructors"
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region "Initialization"
        ''' <summary>
        ''' Registers the four compilation strings as empty, then calls Save so that empty state
        ''' becomes the saved baseline and HasChanged does not report it. The ?. calls inside Save
        ''' let this run before any manager exists.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Properties.Add(New GenericProperty(Of String)(Me, "CompilationLanguagesData", String.Empty))
            Properties.Add(New GenericProperty(Of String)(Me, "CompilationEnumerationsData", String.Empty))
            Properties.Add(New GenericProperty(Of String)(Me, "CompilationValuesData", String.Empty))
            Properties.Add(New GenericProperty(Of String)(Me, "CompilationCustomImagesData", String.Empty))

            Save()
        End Sub

        ''' <summary>
        ''' Managers are created only for new resources; a loaded resource already has them from
        ''' SetObjectData. The steps after the IsNew block call ValueManager, GroupDefinitionManager
        ''' and CustomActionManager without null checks, so all three must be set by then.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            If IsNew Then
                If m_EnumerationManager Is Nothing Then
                    m_EnumerationManager = CreateEnumerationManager()
                End If
                If m_ValueManager Is Nothing Then
                    m_ValueManager = New SmartSenseValueManager(Me)
                End If
                If m_GroupDefinitionManager Is Nothing Then
                    m_GroupDefinitionManager = New SmartSenseGroupDefinitionManager(Me)
                End If
                If m_CustomImageManager Is Nothing Then
                    m_CustomImageManager = New SmartSenseCustomImageManager(Me)
                End If
                If m_CustomActionManager Is Nothing Then
                    m_CustomActionManager = New SmartSenseCustomActionManager(Me)
                End If
            End If

            ' Runs for new and loaded resources alike. A freshly created manager already has the
            ' right type, so it is kept.
            FixEnumerationManager()

            ' Create the runtime support object(s).
            m_ConfigurationCompilationManager = New SmartSenseConfigurationCompilationManager(Project)

            GroupDefinitionManager.SetupGroupDefinitions()
            CustomActionManager.SetupCustomActions()

            ' Both factory steps run on every setup, not only for new resources.
            ValueManager.Factory.CreateInternalValues()
            ValueManager.Factory.FixSystemValues()
        End Sub
#End Region

#Region "Serialization"
        Protected Overrides Sub SerializeProperty(prop As ObjectProperty, info As SerializationInfo)
            MyBase.SerializeProperty(prop, info)
        End Sub

        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            MyBase.DeserializeProperty(prop, info)
        End Sub

        Protected Overrides Sub OnDeserializationProcessCompleted(context As [Shared].Serialization.DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)
        End Sub

        ''' <summary>
        ''' Each manager is stored with its runtime type, so a derived enumeration manager is
        ''' written as that derived type. Every manager must be non-Nothing here, because GetType is
        ''' called on each.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("SmartSenseEnumerationManager", m_EnumerationManager, m_EnumerationManager.GetType())
            info.AddValue("SmartSenseValueManager", m_ValueManager, m_ValueManager.GetType())
            info.AddValue("SmartSenseGroupDefinitionManager", m_GroupDefinitionManager, m_GroupDefinitionManager.GetType())
            info.AddValue("SmartSenseCustomImageManager", m_CustomImageManager, m_CustomImageManager.GetType())
            info.AddValue("SmartSenseCustomActionManager", m_CustomActionManager, m_CustomActionManager.GetType())
        End Sub

        ''' <summary>
        ''' When the enumeration, value or group-definition key is missing, that field is left
        ''' Nothing. When the custom image or custom action key is missing, an empty manager is
        ''' created instead, so data saved without those keys still loads.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)
            Dim loadedEnumerationManager As SmartSenseEnumerationManager = Nothing
            [Shared].Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "SmartSenseEnumerationManager", loadedEnumerationManager)
            ' Assigning the WithEvents field hooks the revision handlers onto the loaded manager.
            m_EnumerationManager = loadedEnumerationManager

            Dim loadedValueManager As SmartSenseValueManager = Nothing
            [Shared].Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "SmartSenseValueManager", loadedValueManager)
            m_ValueManager = loadedValueManager

            Dim loadedGroupDefinitionManager As SmartSenseGroupDefinitionManager = Nothing
            [Shared].Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "SmartSenseGroupDefinitionManager", loadedGroupDefinitionManager)
            m_GroupDefinitionManager = loadedGroupDefinitionManager

            Dim loadedCustomImageManager As SmartSenseCustomImageManager = Nothing
            If [Shared].Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "SmartSenseCustomImageManager", loadedCustomImageManager) = False Then
                loadedCustomImageManager = New SmartSenseCustomImageManager(Me)
            End If
            m_CustomImageManager = loadedCustomImageManager

            Dim loadedCustomActionManager As SmartSenseCustomActionManager = Nothing
            If [Shared].Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "SmartSenseCustomActionManager", loadedCustomActionManager) = False Then
                loadedCustomActionManager = New SmartSenseCustomActionManager(Me)
            End If
            m_CustomActionManager = loadedCustomActionManager
        End Sub
#End Region

#Region "Life-cycle"
        ''' <summary>
        ''' Checks the base first and stops at the first change it finds. Besides the base, only the
        ''' value, group-definition and custom-action managers are asked. A Nothing manager makes
        ''' the ?. result Nothing, and If treats that as False.
        ''' </summary>
        Public Overrides Function HasChanged() As Boolean
            If MyBase.HasChanged() Then Return True

            If ValueManager?.HasChanged() Then Return True

            If GroupDefinitionManager?.HasChanged() Then Return True

            If CustomActionManager?.HasChanged() Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Saves the base and then the same three managers, skipping any that are Nothing.
        ''' </summary>
        Public Overrides Sub Save()
            MyBase.Save()
            ValueManager?.Save()
            GroupDefinitionManager?.Save()
            CustomActionManager?.Save()
        End Sub

        ''' <summary>
        ''' Rolls back the base and the same three managers, in the same order as Save.
        ''' </summary>
        Public Overrides Sub Cancel()
            MyBase.Cancel()
            ValueManager?.Cancel()
            GroupDefinitionManager?.Cancel()
            CustomActionManager?.Cancel()
        End Sub

        ''' <summary>
        ''' Only the value manager is told about the new measurement system.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As Network.Data.MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)
            If ValueManager IsNot Nothing Then ValueManager.ChangeMeasurementSystem(newSystem)
        End Sub
#End Region

#Region "Sub-resources events handling"
        ''' <summary>
        ''' Passes the compilation manager's notification on to this resource's listeners.
        ''' </summary>
        Private Sub OnCompilationOutputChanged(sender As Object, e As EventArgs) Handles m_ConfigurationCompilationManager.CompilationOutputChanged
            RaiseEvent CompilationOutputChanged(Me, EventArgs.Empty)
        End Sub
#End Region

#Region "Compilation Data"
        ''' <summary>
        ''' The Using scope marks the monitor for exactly as long as the XML is built and ends it on
        ''' Dispose, even if writing throws. The result is one root "Common" element with five
        ''' children in a fixed order: Enumerations, Values, Groups, CustomActions, CustomImages.
        ''' The same content in the same order gives the same string. An empty collection still
        ''' gives its empty element. All five managers must be non-Nothing.
        ''' </summary>
        Public Function GetCompilableCrcData() As String Implements ISmartSenseCompilableCrcDataProvider.GetCompilableCrcData
            Using New [Shared].Runtime.ConcurrentExecutionScope(CompilableDataXmlWrittingMonitor)
                Dim xmlDocument As New System.Xml.XmlDocument()
                Dim rootNode = [Shared].Xml.XmlTools.AppendElement(xmlDocument, "Common")

                Dim enumerationsNode = [Shared].Xml.XmlTools.AppendElement(rootNode, "Enumerations")
                For Each e In EnumerationManager.Enumerations
                    [Shared].Properties.ObjectXmlHelper.WriteToXmlNode(e, enumerationsNode)
                Next

                Dim valuesNode = [Shared].Xml.XmlTools.AppendElement(rootNode, "Values")
                For Each v In ValueManager.Values
                    [Shared].Properties.ObjectXmlHelper.WriteToXmlNode(v, valuesNode)
                Next

                Dim groupsNode = [Shared].Xml.XmlTools.AppendElement(rootNode, "Groups")
                For Each g In GroupDefinitionManager.GroupDefinitions
                    [Shared].Properties.ObjectXmlHelper.WriteToXmlNode(g, groupsNode)
                Next

                Dim customActionsNode = [Shared].Xml.XmlTools.AppendElement(rootNode, "CustomActions")
                For Each customAction In CustomActionManager.CustomActions
                    [Shared].Properties.ObjectXmlHelper.WriteToXmlNode(customAction, customActionsNode)
                Next

                Dim customImagesNode = [Shared].Xml.XmlTools.AppendElement(rootNode, "CustomImages")
                For Each customImage In CustomImageManager.CustomImages
                    [Shared].Properties.ObjectXmlHelper.WriteToXmlNode(customImage, customImagesNode)
                Next

                ' InnerXml of a document with no declaration node returns just the element markup.
                Return xmlDocument.InnerXml
            End Using
        End Function
#End Region

#Region "Compilation"
        ''' <summary>
        ''' Reads languages, enumerations, values and custom images. Group definitions and custom
        ''' actions are not read from the output.
        ''' </summary>
        Public Sub ReadFromCompilationOutput(compilationOutput As SmartSenseConfigurationCompilationOutput)
            ReadLanguagesFromCompilationOutput(compilationOutput)
            ReadEnumerationsFromCompilationOutput(compilationOutput)
            ReadValuesFromCompilationOutput(compilationOutput)
            ReadCustomImagesFromCompilationOutput(compilationOutput)
        End Sub

        ''' <summary>
        ''' The writer is set to include both the language file and its CRC in the stored XML.
        ''' </summary>
        Private Sub ReadLanguagesFromCompilationOutput(compilationOutput As SmartSenseConfigurationCompilationOutput)
            Dim writer = compilationOutput.CommonOutput.Languages.CreateWriter(Of SmartSenseCompilationLanguageCollectionXmlWriter)(Nothing)
            writer.XmlIncludeLanguageFile = True
            writer.XmlIncludeLanguageFileCrc = True
            CompilationLanguagesData.Value = writer.WriteToXml()

            ' The map is cleared and then rebuilt. Because the key is the display name, two
            ' languages with the same display name leave one entry, holding the filename of the
            ' later one.
            m_CompilationLanguageFiles.Clear()
            For Each language In compilationOutput.CommonOutput.Languages
                m_CompilationLanguageFiles(language.Language.DisplayName.Value) = language.Language.FormatDeviceFilename()
            Next
        End Sub

        Private Sub ReadEnumerationsFromCompilationOutput(compilationOutput As SmartSenseConfigurationCompilationOutput)
            ' Stores the compiled enumerations as one XML string.
            CompilationEnumerationsData.Value = ObjectXmlHelper.WriteToXml(compilationOutput.CommonOutput.Enumerations)

        End Sub

        Private Sub ReadValuesFromCompilationOutput(compilationOutput As SmartSenseConfigurationCompilationOutput)
            ' Stores the compiled values as one XML string.
            CompilationValuesData.Value = ObjectXmlHelper.WriteToXml(compilationOutput.CommonOutput.Values)
        End Sub

        Private Sub ReadCustomImagesFromCompilationOutput(compilationOutput As SmartSenseConfigurationCompilationOutput)
            ' Stores the compiled custom images as XML. The filename map is then rebuilt with the
            ' image Index as key, so a repeated index keeps the last filename.
            CompilationCustomImagesData.Value = ObjectXmlHelper.WriteToXml(compilationOutput.CommonOutput.CustomImages)

            m_CompilationImageFiles.Clear()
            For Each image In compilationOutput.CommonOutput.CustomImages
                m_CompilationImageFiles(image.Image.Index) = image.Image.FormatDeviceFilename()
            Next
        End Sub

#End Region

#Region "Device Resource Life-cycle & Transfer"
        ''' <summary>
        ''' Gives the single filter passed to SmartSenseLanguageHelper when a language file's
        ''' content is generated.
        ''' </summary>
        Private Function LanguageFilters() As String()
            Return {"bacnetip"}
        End Function

        ''' <summary>
        ''' Base entries come first, then one entry per language file, then one per image. If no
        ''' compilation output has been read on this instance, only the base entries are returned.
        ''' </summary>
        Protected Overrides Function BuildDeviceFileEntries() As List(Of IDeviceFileEntry)
            Dim result = MyBase.BuildDeviceFileEntries()
            For Each file In m_CompilationLanguageFiles
                result.Add(CreateDeviceFileEntryForLanguage(file.Key, file.Value))
            Next

            For Each image In m_CompilationImageFiles
                result.Add(CreateDeviceFileEntryForImage(image.Key, image.Value))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Takes the folder of this resource's device file path and joins it with the language
        ''' filename, using forward slashes. For example, a path "A\B\R" with "en.xml" gives
        ''' "A/B/en.xml". DirectCast throws InvalidCastException if DevicePlatform is not an
        ''' IPPlatform.
        ''' </summary>
        Private Function CreateDeviceFileEntryForLanguage(languageDisplayName As String, languageFileName As String) As IDeviceFileEntry
            Dim deviceSpecificFolder = GetResourceDeviceFilePath(DirectCast(DevicePlatform, IPPlatform), Me, False)
            Dim fullPath = IO.Path.Combine(IO.Path.GetDirectoryName(deviceSpecificFolder), languageFileName).Replace("\", "/")

            If String.IsNullOrEmpty(fullPath) Then Return Nothing

            ' The file body is built again from the display name and written as UTF-8. Write
            ' leaves the stream's position at its end.
            Dim stream As New IO.MemoryStream()
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(SmartSenseLanguageHelper.GetSmartSenseLanguageXmlContent(languageDisplayName, LanguageFilters()))
            stream.Write(bytes, 0, bytes.Length)

            Return New DeviceFileEntry(fullPath, stream, False, Me)
        End Function

        ''' <summary>
        ''' Builds the path the same way as the language entry, then reads the image data from
        ''' CustomImageManager by index.
        ''' </summary>
        Private Function CreateDeviceFileEntryForImage(imageIndex As Integer, imageFilename As String) As IDeviceFileEntry
            Dim deviceSpecificFolder = GetResourceDeviceFilePath(DirectCast(DevicePlatform, IPPlatform), Me, False)
            Dim fullPath = IO.Path.Combine(IO.Path.GetDirectoryName(deviceSpecificFolder), imageFilename).Replace("\", "/")

            If String.IsNullOrEmpty(fullPath) Then Return Nothing

            Dim customImage = CustomImageManager.GetCustomImage(imageIndex)

            ' Gives Nothing when no custom image has that index any more, for example one removed
            ' after the last compilation.
            If customImage Is Nothing Then Return Nothing

            Dim stream As New IO.MemoryStream()
            ' Every image is encoded as PNG, whatever format it was loaded from.
            customImage.Data.Value.Save(stream, Drawing.Imaging.ImageFormat.Png)

            Return New DeviceFileEntry(fullPath, stream, False, Me)
        End Function
#End Region

#Region "Accessors"
        ''' <summary>
        ''' Gives Nothing if the resource manager, its project or that project's device platform is
        ''' missing. Otherwise it asks CreateInactiveResource for this type at index 0.
        ''' </summary>
        Public Shared Function GetSmartSenseCommonResource(resourceManager As Configuration.ResourceManager) As SmartSenseCommonResource
            If resourceManager Is Nothing Then Return Nothing
            If resourceManager.Project Is Nothing Then Return Nothing
            If resourceManager.Project.DevicePlatform Is Nothing Then Return Nothing

            Return DirectCast(resourceManager.CreateInactiveResource(GetType(SmartSenseCommonResource), 0), SmartSenseCommonResource)
        End Function
#End Region

#Region "Validation"
        ''' <summary>
        ''' The platform type is checked before any compilation starts. Reading Result waits for the
        ''' compile step, and the base validation runs only after a Succeeded result.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platform)
            If TypeOf platform IsNot IPPlatform Then
                Throw New InvalidConfigurationException("The BLE Room Device is not supported by the current device.")
            End If

            Dim compilationResult = ConfigurationCompilationManager.CompileConfigurationIfNeeded().Result

            If compilationResult <> SmartSenseConfigurationCompilationResult.Succeeded Then
                Throw New InvalidConfigurationException("There are errors in the BLE Room Device configuration which prevent it from being sent to the device.")
            End If

            MyBase.ValidateConfiguration(platform)
        End Sub
#End Region

#Region "Enumeration manager creation"
        ''' <summary>
        ''' A derived resource can override this to use a derived manager. That type needs
        ''' constructors taking (owner) and (owner, existing manager), because
        ''' Activator.CreateInstance is called with those argument lists and throws
        ''' MissingMethodException if they are absent.
        ''' </summary>
        Protected Overridable Function GetEnumerationManagerType() As Type
            Return GetType(SmartSenseEnumerationManager)
        End Function

        ''' <summary>
        ''' The types are compared exactly, so any other type is rebuilt from the existing one, even
        ''' a subclass of the expected type. Example: a loaded base SmartSenseEnumerationManager in
        ''' a resource whose GetEnumerationManagerType returns a subclass is replaced by that
        ''' subclass, built from the loaded manager.
        ''' </summary>
        Protected Overridable Sub FixEnumerationManager()
            If EnumerationManager Is Nothing Then Exit Sub

            If EnumerationManager.GetType() IsNot GetEnumerationManagerType() Then
                m_EnumerationManager = CreateEnumerationManager(EnumerationManager)
            End If
        End Sub

        Private Function CreateEnumerationManager() As SmartSenseEnumerationManager
            Return DirectCast(Activator.CreateInstance(GetEnumerationManagerType(), Me), SmartSenseEnumerationManager)
        End Function

        Private Function CreateEnumerationManager(existingManager As SmartSenseEnumerationManager) As SmartSenseEnumerationManager
            Return DirectCast(Activator.CreateInstance(GetEnumerationManagerType(), Me, existingManager), SmartSenseEnumerationManager)
        End Function
#End Region

#Region "Configuration revision"
        ''' <summary>
        ''' Each add or remove raises the revision by one and never lowers it. Adding an enumeration
        ''' and then removing it leaves the counter two higher, not back where it started.
        ''' </summary>
        Private Sub OnEnumerationAdded(sender As Object, e As SmartSenseEnumerationEventArgs) Handles m_EnumerationManager.EnumerationAdded
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnEnumerationRemoved(sender As Object, e As SmartSenseEnumerationEventArgs) Handles m_EnumerationManager.EnumerationRemoved
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnValueAdded(sender As Object, e As SmartSenseValueEventArgs) Handles m_ValueManager.ValueAdded
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnValueRemoved(sender As Object, e As SmartSenseValueEventArgs) Handles m_ValueManager.ValueRemoved
            ConfigurationRevison?.Increase()
        End Sub

        ''' <summary>
        ''' Property-change events raise the revision only when the root event reports a changed
        ''' value. Other property notifications leave the revision unchanged.
        ''' </summary>
        Private Sub OnValuePropertyChanged(sender As Object, e As SmartSenseValuePropertyChangedEventArgs) Handles m_ValueManager.ValuePropertyChanged
            If Not e.RootEvent.ValueChanged Then Return
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnGroupDefinitionAdded(sender As Object, e As SmartSenseGroupDefinitionEventArgs) Handles m_GroupDefinitionManager.GroupDefinitionAdded
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnGroupDefinitionRemoved(sender As Object, e As SmartSenseGroupDefinitionEventArgs) Handles m_GroupDefinitionManager.GroupDefinitionRemoved
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnGroupDefinitionPropertyChanged(sender As Object, e As SmartSenseGroupDefinitionPropertyChangedEventArgs) Handles m_GroupDefinitionManager.GroupDefinitionPropertyChanged
            If Not e.RootEvent.ValueChanged Then Return
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnCustomImageAdded(sender As Object, e As SmartSenseCustomImageEventArgs) Handles m_CustomImageManager.CustomImageAdded
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnCustomImageRemoved(sender As Object, e As SmartSenseCustomImageEventArgs) Handles m_CustomImageManager.CustomImageRemoved
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnCustomImagePropertyChanged(sender As Object, e As SmartSenseCustomImagePropertyChangedEventArgs) Handles m_CustomImageManager.CustomImagePropertyChanged
            If Not e.RootEvent.ValueChanged Then Return
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnCustomActionAdded(sender As Object, e As SmartSenseCustomActionEventArgs) Handles m_CustomActionManager.CustomActionAdded
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnCustomActionRemoved(sender As Object, e As SmartSenseCustomActionEventArgs) Handles m_CustomActionManager.CustomActionRemoved
            ConfigurationRevison?.Increase()
        End Sub

        Private Sub OnCustomActionPropertyChanged(sender As Object, e As SmartSenseCustomActionPropertyChangedEventArgs) Handles m_CustomActionManager.CustomActionPropertyChanged
            If Not e.RootEvent.ValueChanged Then Return
            ConfigurationRevison?.Increase()
        End Sub
#End Region

    End Class

End Namespace
