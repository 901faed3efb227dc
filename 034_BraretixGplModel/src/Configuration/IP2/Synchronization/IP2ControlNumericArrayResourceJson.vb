' Connects JSON reading and writing for numeric-array control resources to the Gfx configuration
' requests. For the "Read" request, the Gfx reader registers
' IP2ControlNumericArrayResourceJsonReader for the resource's runtime type. The Gfx writer
' packages one "Write" request that registers the matching JSON writer, and the sort variant
' packages none. The plain reader and writer both name
' IP2ControlNumericArrayResourceJsonAttributeProvider, which adds JSON names on top of the base
' attributes. Each Shadows property gives typed access to the base class's ObjectToRead or
' ObjectToWrite.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Logging
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports NLog
Imports System.Collections.Generic
Imports System.Linq

Namespace Configuration.IP2.Synchronization
    Public Class IP2ControlNumericArrayResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        ''' <summary>
        ''' A typed view of the base ObjectToRead. The getter and setter both use the base property,
        ''' so the two names always refer to the same object.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2ControlNumericArrayResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2ControlNumericArrayResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overloads Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2ControlNumericArrayResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Registers the reader against the runtime type of ObjectToRead, so ObjectToRead must be
        ''' set before this runs. A derived resource type gets the same reader.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadRequestConfiguration(node, "Read", Sub(readerResolver)
                                                       readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2ControlNumericArrayResourceJsonReader))
                                                   End Sub, True)
        End Sub
    End Class

    Public Class IP2SortControlNumericArrayResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Shadows Property ObjectToWrite As IP2SortControlNumericArrayResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SortControlNumericArrayResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts IP2SortControlNumericArrayResource and any type derived from it.
        ''' </summary>
        Public Overloads Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SortControlNumericArrayResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Returns an empty list, so this writer packages no configuration requests.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest)()
        End Function
    End Class

    Public Class IP2ControlNumericArrayResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Properties"

        ''' <summary>
        ''' A typed view of the base ObjectToWrite. Reads and writes go through the base property,
        ''' so there is a single stored object.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2ControlNumericArrayResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2ControlNumericArrayResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overloads Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2ControlNumericArrayResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Always exactly one request: the "Write" request built below.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest) From {
                GetWriteRequest()
            }
        End Function

        Private Function GetWriteRequest() As IP2ConfigurationRequest
            ' The writer is keyed on ObjectToWrite's runtime type, so ObjectToWrite must be set
            ' before GetRequestsToPackage is called.
            Return CreateConfigurationWriteRequest("Write", Sub(writerResolver)
                                                                writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2ControlNumericArrayResourceJsonWriter))
                                                            End Sub)
        End Function

#End Region
    End Class


    Public Class IP2ControlNumericArrayResourceJsonAttributeProvider
        Inherits AdvancedConfigurableResourceJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2ControlNumericArrayResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Runs the base provider first. It then gives ObjectName, ObjectDescription, Size and
        ''' Persist the JSON names key, description, size and persist.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim controlVectorResource As IP2ControlNumericArrayResource = TryCast(container, IP2ControlNumericArrayResource)
            If controlVectorResource IsNot Nothing Then
                propertyAttributes.AddAttribute(controlVectorResource.ObjectName, New JsonPropertyNameAttribute("key"))
                propertyAttributes.AddAttribute(controlVectorResource.ObjectDescription, New JsonPropertyNameAttribute("description"))
                propertyAttributes.AddAttribute(controlVectorResource.Size, New JsonPropertyNameAttribute("size"))
                propertyAttributes.AddAttribute(controlVectorResource.Persist, New JsonPropertyNameAttribute("persist"))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Ties this reader to the attribute provider above, so reading uses the same JSON names as
    ''' writing.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ControlNumericArrayResourceJsonAttributeProvider))>
    Public Class IP2ControlNumericArrayResourceJsonReader
        Inherits AdvancedConfigurableResourceJsonReader

        Public Shadows Property ObjectToRead As IP2ControlNumericArrayResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2ControlNumericArrayResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overloads Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2ControlNumericArrayResource).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Shares the reader's attribute provider, so written JSON uses the names the reader expects.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ControlNumericArrayResourceJsonAttributeProvider))>
    Public Class IP2ControlNumericArrayResourceJsonWriter
        Inherits AdvancedConfigurableResourceJsonWriter

#Region "Properties"

        Public Shadows Property ObjectToWrite As IP2ControlNumericArrayResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2ControlNumericArrayResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overloads Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2ControlNumericArrayResource).IsAssignableFrom(objectType)
        End Function

#End Region

    End Class

End Namespace
