Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Rest
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Shared.Runtime
Imports System.IO
Imports Braretix.Shared.Properties
Imports System.Drawing
Imports Braretix.Shared
Imports Braretix.Shared.Xml
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP
    ''' <summary>
    ''' Base ancestor for IPTEL, ERS and VAV resources.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    <PlatformResource(GetType(Platforms.IP.IPPlatform))>
    <DefaultXmlElementPath("Configuration")>
    <ObjectXmlReader(GetType(IPResourceXmlReader))>
    <ObjectXmlWriter(GetType(IPResourceXmlWriter))>
    Public MustInherit Class IPResource
        Inherits AdvancedConfigurableResource
        Implements Platforms.IP.IDeviceFileEntryProvider

        ''' <summary>
        ''' Shared images are built once, the first time the type is used, and are then reused by
        ''' every instance.
        ''' </summary>
        Public Shared ReadOnly Property AlarmImage As Image = ResourceUsageInfo.ConvertImageToResourceColorScheme(DirectCast(ResourceObjectStore.GetResourceObject("Alarm", "BlockImages", My.Resources.BlockImages.ResourceManager), Image))
        Public Shared ReadOnly Property TrendLogImage As Image = ResourceUsageInfo.ConvertImageToResourceColorScheme(DirectCast(ResourceObjectStore.GetResourceObject("TrendLog", "BlockImages", My.Resources.BlockImages.ResourceManager), Image))

        <System.ComponentModel.DisplayName("Description")>
        <System.ComponentModel.Category("General")>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        Public Overridable ReadOnly Property ObjectDescription As ReflectionMemberProperty(Of String)
            Get
                ' The key must match the name registered in InitializeProperties, or this lookup
                ' finds nothing.
                Return Properties("ObjectDescription")
            End Get
        End Property

        Public Overrides ReadOnly Property IsConfigured As Boolean
            Get
                ' IP resources are always reported as configured, whatever their property values.
                Return True
            End Get
        End Property

#Region "Construction/Destruction"

        Protected Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        'Pour retrouver le bon control de la sérialisation, que l'on soit en 32 bits ou pas
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"


        Protected Overrides Sub InitializeProperties()
            ' Base properties are registered first; the "ObjectDescription" key added here is the
            ' one the ObjectDescription property reads.
            MyBase.InitializeProperties()

            Properties.Add(New ReflectionMemberProperty(Of String)(Me, "ObjectDescription", "Description"))
        End Sub


        ''' <summary>
        ''' Retrieve the resource configuration data.
        ''' </summary>
        ''' <returns>The resource configuration data.</returns>
        ''' <remarks>The data will be cloned and the object is safe to modify.</remarks>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' The cast throws if DevicePlatform is not an IPPlatform, the only platform this class
            ' is declared for.
            Return DirectCast(DevicePlatform, IPPlatform).GetResourceConfigurationData(Me)
        End Function

        ''' <summary>
        ''' Commit the configuration data to a resource.
        ''' </summary>
        ''' <param name="platform">The platform.</param>
        ''' <param name="data">The data.</param>
        ''' <remarks>The data will be assigned directly without cloning.</remarks>
        Protected Overrides Sub WriteConfigurationDataToDevice(platform As Platforms.Platform, data As IResourceConfigurationData)
            DirectCast(platform, IPPlatform).WriteResourceConfigurationDataToDevice(Me, data)

            ' Reached only when the device write did not throw, so a failed write never raises the
            ' success notification.
            Me.OnSuccessfulConfigurationWrite(platform)
        End Sub


        ''' <summary>
        ''' Retrieve the data of the same type that the one of <see cref="GetConfigurationData()"/> from the device.
        ''' </summary>
        ''' <returns>The configuration data object.</returns>
        ''' <remarks>Throws an exception when reading the data fails.</remarks>
        Protected Overrides Function GetConfigurationDataFromDevice(platform As Platforms.Platform) As IResourceConfigurationData
            ' Reading is left to the IP platform; any failure propagates to the caller.
            Return DirectCast(DevicePlatform, IPPlatform).GetResourceConfigurationDataFromDevice(Me)
        End Function


        ''' <summary>
        ''' Assign the configuration data of the resource, maybe save it to file if saveAfter = true.
        ''' </summary>
        ''' <param name="data">The configuration data to assign.</param>
        ''' <param name="saveAfter">A flag specifying if we should save the configuration after.</param>
        ''' <remarks>The data is not cloned so the source data (and its modification) has an effect on the layer object.</remarks>
        Public Overrides Sub AssignConfigurationData(ByVal data As IResourceConfigurationData, ByVal saveAfter As Boolean)
            DirectCast(DevicePlatform, IPPlatform).AssignResourceConfigurationData(Me, data, saveAfter)
        End Sub


        ''' <summary>
        ''' Implemented privately so callers go through the interface; subclasses change the entries
        ''' by overriding BuildDeviceFileEntries.
        ''' </summary>
        Friend Function ProvideDeviceFileEntriesToWrite() As List(Of IDeviceFileEntry) Implements IDeviceFileEntryProvider.ProvideDeviceFileEntriesToWrite
            Return Me.BuildDeviceFileEntries()
        End Function


        ''' <summary>
        ''' Returns an empty list, never Nothing, when the resource has no device file.
        ''' </summary>
        Protected Overridable Function BuildDeviceFileEntries() As List(Of IDeviceFileEntry)
            Dim entries = New List(Of IDeviceFileEntry)

            Dim entry = Me.CreateDeviceFileEntryForResource()
            If Not entry Is Nothing Then
                entries.Add(entry)
            End If

            Return entries
        End Function

        Protected Overridable Function CreateDeviceFileEntryForResource() As IDeviceFileEntry
            Dim useUpdateFile As Boolean
            ' useUpdateFile is filled in by the ByRef call along with the path.
            Dim filePath = GetDeviceFilePath(useUpdateFile)
            ' The device template has no file for this resource, so nothing is written for it.
            If String.IsNullOrEmpty(filePath) Then
                Return Nothing
            End If

            ' The stream is not disposed here; it is handed to the entry along with the path.
            Dim ms = New MemoryStream()
            ' Encoding.GetBytes emits no byte order mark, so the bytes hold only the UTF-8 encoded
            ' XML.
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(ObjectXmlHelper.WriteToXml(Me))
            ms.Write(bytes, 0, bytes.Length)

            Return New DeviceFileEntry(filePath, ms, useUpdateFile, Me)
        End Function

        Public Shared Function GetResourceDeviceFilePath(ByVal platform As IPPlatform, ByVal resource As IPResource) As String
            Return GetResourceDeviceFilePath(platform, resource, False)
        End Function

        Public Shared Function GetResourceDeviceFilePath(ByVal platform As IPPlatform, ByVal resource As IPResource, ByRef useUpdateFile As Boolean) As String
            ' With no matching component the method returns early and leaves useUpdateFile
            ' unchanged.
            Dim component = IPDeviceFileEntryWriter.GetDeviceFileComponentFromObject(platform, resource)
            If component Is Nothing Then
                Return Nothing
            End If

            Dim filePath = component.FilePath
            useUpdateFile = component.UseUpdateFile

            Dim params As Dictionary(Of DeviceFileComponentFormatParameter, String) = New Dictionary(Of DeviceFileComponentFormatParameter, String)
            ' File paths use 1-based resource numbers: Index 0 gives "1", Index 4 gives "5".
            params.Add(DeviceFileComponentFormatParameter.ResourceNumber, resource.Index + 1)

            Return DeviceFileComponent.FormatParameters(filePath, params)
        End Function

        Public Function GetDeviceFilePath() As String
            Return GetDeviceFilePath(False)
        End Function

        Public Overridable Function GetDeviceFilePath(ByRef useUpdateFile As Boolean) As String
            Return GetResourceDeviceFilePath(DevicePlatform, Me, useUpdateFile)
        End Function


        Protected Overridable Function ShouldAutoUpdateProperties() As Boolean
            ' Automatic updates are suppressed during a batch update or deserialization so loaded
            ' values are not overwritten.
            If InUpdate Then Return False
            If Deserializing OrElse InDeserializationProcess Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Returns False when the value was not applied, letting the caller tell skipped updates
        ''' from applied ones.
        ''' </summary>
        Protected Overridable Function TryAutoUpdateProperty(ByVal prop As ObjectProperty, ByVal value As Object) As Boolean
            If Not Me.ShouldAutoUpdateProperties Then Return False
            prop.Value = value
            Return True
        End Function


        ''' <summary>
        ''' Performs custom resource configuration validation.
        ''' </summary>
        ''' <param name="platform">Platform against which to perform validation.</param>
        ''' <exception cref="ConfigurationValidationISException">Thrown when validation fails.</exception>
        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            ' Base validation runs first; if it throws, ValidateProperties is never reached.
            MyBase.ValidateConfiguration(platform)

            ValidateProperties()
        End Sub

#End Region

    End Class

End Namespace
