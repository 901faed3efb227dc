Imports System
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Represents a <see cref="IP2BacnetIOModuleResource"/> attribute provider.
    ''' </summary>
    Public Class IP2IOModuleResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        ''' <summary>
        ''' Initializes a new instance of <see cref="IP2IOModuleResourceJsonAttributeProvider"/> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Determines whether or not the provider can provide information for the given <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> of the object.</param>
        ''' <returns>True if the provider can provide information about this type of object; otherwise, false.</returns>
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            ' Subclasses of IP2BacnetIOModuleResource are accepted too.
            Return GetType(IP2BacnetIOModuleResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Gets the attributes for the properties of the given <see cref="IObjectPropertyContainer"/>.
        ''' </summary>
        ''' <param name="container">The <see cref="IObjectPropertyContainer"/> for which to retrieve the property attributes.</param>
        ''' <param name="propertyAttributes">The <see cref="DynamicAttributesDictionary(Of ObjectProperty)">attributes dictionary</see> to fill.</param>
        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, IP2BacnetIOModuleResource)
            If resource Is Nothing Then Return

            ' ModuleId is hidden in the JSON and also skipped by the reader, so it lives only in
            ' the model.
            propertyAttributes.AddAttribute(resource.ModuleId, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub
    End Class

    ''' <summary>
    ''' Represents an <see cref="IP2BacnetIOModuleResource"/> BACnet JSON reader.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2IOModuleResourceJsonAttributeProvider))>
    Public Class IP2IOModuleResourceBacnetJsonReader
        Inherits IPResourceJsonReader

        ''' <summary>
        ''' Gets or sets the object to read.
        ''' </summary>
        Public Shadows Property ObjectToRead() As IP2BacnetIOModuleResource
            Get
                ' DirectCast throws InvalidCastException if the base holds another type.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetIOModuleResource)
            End Get
            Set(value As IP2BacnetIOModuleResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether or not the reader can read the given <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> of the object.</param>
        ''' <returns>True if the reader can read this type of object; otherwise, false.</returns>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetIOModuleResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
            ' A True match does nothing: ModuleId is never read from JSON and keeps its model
            ' value.
            Select Case prop Is ObjectToRead.ModuleId
                Case True
                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' Represents an <see cref="IP2BacnetIOModuleResource"/> BACnet JSON writer.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2IOModuleResourceJsonAttributeProvider))>
    Public Class IP2IOModuleResourceBacnetJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Gets or sets the object to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite() As IP2BacnetIOModuleResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetIOModuleResource)
            End Get
            Set(value As IP2BacnetIOModuleResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether or not the writer can write the given <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> of the object.</param>
        ''' <returns>True if the writer can write this type of object; otherwise, false.</returns>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetIOModuleResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The base virtual properties are written first.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            ' "key" is the 1-based position written as text: Index 0 gives "1", Index 4 gives "5".
            JsonTools.WriteElementValueFromPath(rootNode, "key", (ObjectToWrite.Index + 1).ToString())
            JsonTools.WriteElementValueFromPath(rootNode, "configured-module-type-id", ObjectToWrite.GetModelType())

            ' The module type number is written only when the extension I/O module package is not
            ' lower than the version given here. On older packages the key is left out. DirectCast
            ' throws InvalidCastException if the platform is not an IP2Platform.
            If Not DirectCast(ObjectToWrite.DevicePlatform, IP2Platform).DeviceRequirementManager.IsPackageVersionLowerThan("com.braretix.dcaf.extensioniomodule", New Version(2, 3, 24073, 1)) Then
                JsonTools.WriteElementValueFromPath(rootNode, "configured-module-type-number", ObjectToWrite.GetModelNumber())
            End If
        End Sub
    End Class

End Namespace
