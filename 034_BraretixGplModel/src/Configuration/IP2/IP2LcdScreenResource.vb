' Models the IP2 LCD screen resource and turns it into device configuration requests. A write
' sends the regular gfx configuration first. It then sends a zipped store named LcdScreen1.zip,
' built from the base class's file entries. The overrides here create the entries for
' configuration.json, for a per-language XML file under languages/ and for a PNG About image under
' images/. Reads mirror this with a gfx read and a store read that accepts a missing store, while
' deletes cover only the gfx configuration. Favorites groups are exposed to collection code keyed
' by their names.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP2

    ''' <summary>
    ''' A <see cref="IPLcdScreenResource"/> type for the <see cref="IP2Platform"/>
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet")>
    <ResourceBlockInfo(GetType(IP2LcdScreen))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2LcdScreenResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2LcdScreenResourceGfxJsonReader))>
    Public Class IP2LcdScreenResource
        Inherits IPLcdScreenResource
        Implements IIP2Resource
        Implements ICollectionElementKeyProvider
        Implements IIP2RuntimeObjectsProvider

        '======================================================================================================================================================

#Region "Constants"

        ''' <summary>
        ''' These are relative paths inside the store archive: the configuration JSON sits at its
        ''' root, and the About image and the language files go into these two folders.
        ''' </summary>
        Private Const ConfigurationFileName As String = "configuration.json"
        Private Const AboutImageFolder As String = "images"
        Private Const LanguagesFolder As String = "languages"

#End Region

#Region "Members"

        ''' <summary>
        ''' This field is not serialized. VB runs field initializers in every constructor after
        ''' MyBase.New, the deserialization constructor included, so a loaded instance also gets a
        ''' fresh LCD-specific handler bound to itself rather than Nothing.
        ''' </summary>
        <NonSerialized()>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2LcdScreenConfigurationDataHandler(Me)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the About screen style
        ''' </summary>
        <CustomEnumProvider("GetAboutScreenStyles", False, True)>
        Public Overrides ReadOnly Property AboutScreenStyle As GenericProperty(Of LcdScreenAboutPageDisplayStyle)
            Get
                ' The value is the base property unchanged; what differs is the attribute above,
                ' which names GetAboutScreenStyles as the source of its allowed choices.
                Return MyBase.AboutScreenStyle
            End Get
        End Property

        ''' <summary>
        ''' This is a private interface implementation, so it is reachable only through the
        ''' interface; the parameters come from the shared IP2 resource extensions.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return IP2ResourceExtensions.GetComponentFormatParameters(Me)
            End Get
        End Property

        ''' <summary>
        ''' This is a private interface implementation; the id is computed by the shared IP2
        ''' resource extensions from this instance.
        ''' </summary>
        Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
            Get
                Return IP2ResourceExtensions.GetResourceConfigurationId(Me)
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="IP2LcdScreenResource"/> instance.
        ''' </summary>
        ''' <param name="index">The <see cref="IP2LcdScreenResource"/> index.</param>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Custom deserialization constructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Gets the available About screen style list
        ''' </summary>
        ''' <returns>The About screen style list</returns>
        Protected Function GetAboutScreenStyles() As List(Of PropertyEnumMember)
            ' The choices are built from every value of the enum except IP, and each is paired
            ' with its enum description. The attribute on AboutScreenStyle refers to this method
            ' by its string name, so renaming it requires changing that string too.
            Dim allowedAboutStyles As New List(Of PropertyEnumMember)
            For Each style As LcdScreenAboutPageDisplayStyle In [Enum].GetValues(GetType(LcdScreenAboutPageDisplayStyle))
                'Do not support IP about screen style on IP2
                If (style = LcdScreenAboutPageDisplayStyle.IP) Then
                    Continue For
                End If

                allowedAboutStyles.Add(New PropertyEnumMember(style, EnumTools.GetEnumMemberDescription(GetType(LcdScreenAboutPageDisplayStyle), style)))
            Next

            Return allowedAboutStyles
        End Function

        ''' <summary>
        ''' Creates the file entry for the configuration.
        ''' </summary>
        ''' <returns>The file entry for the configuration.</returns>
        Protected Overrides Function CreateDeviceFileEntryForResource() As IDeviceFileEntry
            Dim fileNameWithPath As String = GetConfigurationFilePath()
            If (String.IsNullOrEmpty(fileNameWithPath)) Then
                Return Nothing
            End If

            ' The configuration bytes are copied into a new MemoryStream, which the
            ' DeviceFileEntry receives together with the path and this resource as owner.
            Dim stream = New MemoryStream()
            Dim fileData = GetConfigurationFileData()
            stream.Write(fileData, 0, fileData.Length)

            Return New DeviceFileEntry(fileNameWithPath, stream, False, Me)
        End Function

        ''' <summary>
        ''' Creates the file entry for the language.
        ''' </summary>
        ''' <param name="language">The language to create the entry from.</param>
        ''' <returns>The file entry for the language.</returns>
        Protected Overrides Function CreateDeviceFileEntryForLanguage(language As LcdScreenLanguageInfo) As IDeviceFileEntry
            ' The path is the languages folder plus the language's file name; for example, a
            ' LanguageFile of fr.xml gives languages/fr.xml.
            Dim fileNameWithPath As String = GetLanguageFilePath(language)
            If (String.IsNullOrEmpty(fileNameWithPath)) Then
                Return Nothing
            End If

            Dim stream = New MemoryStream()
            ' The content is the XML generated from the language's display name and this screen's
            ' language filters, encoded as UTF-8.
            Dim fileData = GetLanguageFileData(language)
            stream.Write(fileData, 0, fileData.Length)

            Return New DeviceFileEntry(fileNameWithPath, stream, False, Me)

        End Function

        ''' <summary>
        ''' Creates the file entry for the About image.
        ''' </summary>
        ''' <returns>The file entry for the About image.</returns>
        Protected Overrides Function CreateDeviceFileEntryForAboutImage() As IDeviceFileEntry
            Dim fileNameWithPath As String = GetAboutImageFilePath()
            Dim stream = New MemoryStream()
            ' The preview is copied into a new Bitmap and saved as PNG. Only the copy is disposed;
            ' the image returned by GetAboutImagePreview is not.
            Using bmp = New Bitmap(Me.GetAboutImagePreview())
                bmp.Save(stream, ImageFormat.Png)
            End Using
            Return New DeviceFileEntry(fileNameWithPath, stream, False, Me)
        End Function

        Private Function CreateDeviceConfigurationStoreWriteRequest() As IP2ConfigurationRequest
            ' Entries from BuildDeviceFileEntries are compressed into one archive, which is sent
            ' as LcdScreen1.zip through the WriteStore component request.
            Dim fileEntries = IPDeviceFileEntryWriter.CompressEntries(Me.BuildDeviceFileEntries())
            Return IP2ResourceExtensions.CreateDeviceConfigurationWriteFileRequest(Me, "LcdScreen1.zip", fileEntries, "WriteStore")
        End Function

        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            ' The gfx configuration request is added first, then the store request. A builder that
            ' returns Nothing is skipped, so the list can hold zero, one or two requests.
            Dim requests As New List(Of IP2ConfigurationRequest)

            'Regular gfx request
            Dim request = IP2ResourceExtensions.CreateDeviceConfigurationWriteRequest(Me)
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            'Store request, not a block
            request = CreateDeviceConfigurationStoreWriteRequest()
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            Return requests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            ' Reads follow the same pairing as writes: the gfx read comes first, then the store
            ' read, and a Nothing from either builder is left out.
            Dim request = IP2ResourceExtensions.CreateDeviceConfigurationReadRequest(Me)
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            request = CreateDeviceConfigurationStoreReadRequest()
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            Return requests
        End Function

        Private Function CreateDeviceConfigurationStoreReadRequest() As IP2ConfigurationRequest
            ' CType throws if DevicePlatform is not an IP2Platform. A Nothing result means no
            ' ReadStore component request exists for this resource, and then no store read is
            ' made.
            Dim componentRequest = DeviceRestComponent.GetComponentRequestFromObject(CType(DevicePlatform, IP2Platform), Me, "ReadStore")
            If (componentRequest Is Nothing) Then
                Return Nothing
            End If

            Dim creationInfo = componentRequest.GetCreationInfo(Me)
            creationInfo.SupportedHttpStatusCodes.Add(Net.HttpStatusCode.NotFound) 'If not found, then resource don't have store configurations
            ' Any body prepared by the creation info is cleared, so the store read is sent without
            ' one.
            creationInfo.Body = Nothing

            ' The context is built from this resource and travels with the request.
            Dim context = New IP2ResourceConfigurationContext(Me)

            Return New IP2ConfigurationRequest(creationInfo, context)
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            ' Only the gfx configuration is deleted; no request targets the store archive.
            Dim request = IP2ResourceExtensions.CreateDeviceConfigurationDeleteRequest(Me)
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            Return requests
        End Function

        Public Function CanProvideElementKey(collection As IList) As Boolean Implements ICollectionElementKeyProvider.CanProvideElementKey
            ' This is a reference comparison: only the exact list held by FavoritesGroups
            ' qualifies, not another list holding the same groups.
            Return (collection Is Me.FavoritesGroups.Value)
        End Function

        Private Function GetElementKey(collection As IList, element As Object) As String Implements ICollectionElementKeyProvider.GetElementKey
            If Not (Me.CanProvideElementKey(collection)) Then
                ' Any other collection is rejected with an ArgumentException before any lookup.
                Throw New ArgumentException(String.Format("Invalid {0} argument. The {1} is not supported by the {2}", NameOf([collection]), NameOf([collection]), Me.GetType().Name))
            ElseIf (collection Is Me.FavoritesGroups.Value) Then
                ' The element is matched by reference and keyed by its Name value; an element that
                ' is not in the list yields String.Empty.
                Dim favoritesGroup = Me.FavoritesGroups.Value.FirstOrDefault(Function(p) p Is element)
                If (favoritesGroup IsNot Nothing) Then
                    Return favoritesGroup.Name.Value
                End If
            End If

            Return String.Empty
        End Function

        Private Function GetElementFromKey(collection As IList, key As String) As Object Implements ICollectionElementKeyProvider.GetElementFromKey
            If Not (Me.CanProvideElementKey(collection)) Then
                Throw New ArgumentException(String.Format("Invalid {0} argument. The {1} is not supported by the {2}", NameOf([collection]), NameOf([collection]), Me.GetType().Name))
            ElseIf (collection Is Me.FavoritesGroups.Value) Then
                ' The lookup ignores case under invariant rules, so Main and MAIN find the same
                ' group. If several names differ only in case, the first in list order wins, and
                ' no match returns Nothing.
                Dim favoritesGroup = Me.FavoritesGroups.Value.FirstOrDefault(Function(p) String.Equals(p.Name.Value, key, StringComparison.InvariantCultureIgnoreCase))
                If (favoritesGroup IsNot Nothing) Then
                    Return favoritesGroup
                End If
            End If

            Return Nothing
        End Function

        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' Builds one runtime object of type Lcd from this resource's Write request.
            Return New IP2RuntimeObjectCollection({
                IP2ResourceExtensions.CreateRuntimeObjectFromRequest(Me, IP2RuntimeObjectType.Lcd, "Write")
            })
        End Function

        Private Function GetConfigurationFilePath() As String
            Return ConfigurationFileName
        End Function

        Private Function GetConfigurationFileData() As Byte()
            Dim writerResolver As ObjectWriterResolver = CType(DevicePlatform, IP2Platform).CreateConfigurationDefaultWriterResolver()
            ' Registering the file writer for this runtime type replaces the platform default, so
            ' configuration.json is written with IP2LcdScreenResourceFileJsonWriter rather than
            ' the gfx writer named in the class attributes.
            writerResolver.RegisterObjectWriter(Me.GetType(), GetType(IP2LcdScreenResourceFileJsonWriter))
            Return System.Text.Encoding.UTF8.GetBytes(ObjectJsonHelper.WriteToJson(Me, writerResolver))
        End Function

        Public Overloads Function GetLanguageFilePath(language As LcdScreenLanguageInfo) As String
            Return $"{LanguagesFolder}/{language.LanguageFile.Value}"
        End Function

        Private Function GetLanguageFileData(language As LcdScreenLanguageInfo) As Byte()
            Return System.Text.Encoding.UTF8.GetBytes(LcdScreenLanguageHelper.GetLcdScreenLanguageXmlContent(language.DisplayName.Value, Me.LanguageFilters(), True))
        End Function

        Public Function GetAboutImageFilePath() As String
            ' The file name is fixed, so the path is always images/LcdAboutImage.png.
            Return $"{AboutImageFolder}/{"LcdAboutImage.png"}"
        End Function

        Private Function GetAboutImageFileData() As Byte()
            ' Uses the same PNG encoding as the About image entry but returns bytes; ToArray is
            ' called before the stream is disposed, so the data stays available.
            Using stream As New MemoryStream()
                Using bmp = New Bitmap(Me.GetAboutImagePreview())
                    bmp.Save(stream, ImageFormat.Png)
                End Using

                Return stream.ToArray()
            End Using
        End Function

#End Region

    End Class
End Namespace
