' Base writer that turns an IP2 configurable resource into JSON by packaging device configuration
' requests. InternalWriteToJToken creates a fresh packager for the resource's IP2 platform. It
' then gathers the subclass's requests plus one per runtime object, lets the packager combine
' them, and copies the resulting body's properties into the target node. Subclasses build requests
' through the CreateConfigurationWriteRequest overloads. These take a writer resolver from the
' platform, let a callback register writers on it, and can swap the Tree's JsonAttributeResolver
' for the length of one request.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Network.Data.Rest
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties


Namespace Configuration.IP2.Synchronization

  Public MustInherit Class IP2GfxConfigurableResourceJsonWriter
    Inherits ObjectJsonWriter

    ''' <summary>
    ''' Replaced at the start of every InternalWriteToJToken call and stays Nothing before the first
    ''' one.
    ''' </summary>
    Private m_GfxPackager As IP2GfxConfigurationRequestPackager


#Region " Properties "

    Public Shadows Property ObjectToWrite As IIP2Resource
      Get
        Return MyBase.ObjectToWrite
      End Get
      Set(value As IIP2Resource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Protected ReadOnly Property GfxPackager As IP2GfxConfigurationRequestPackager
      Get
        Return m_GfxPackager
      End Get
    End Property

#End Region ' Properties

#Region " Methods "

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(IIP2Resource).IsAssignableFrom(objectType)
    End Function

#End Region ' Methods

#Region " Requests within node "

    Protected Overrides Function InternalWriteToJToken(node As Newtonsoft.Json.Linq.JToken, createContainerNode As Boolean) As Newtonsoft.Json.Linq.JToken

      ' The resource must be an AdvancedConfigurableResource whose DevicePlatform is an
      ' IP2Platform, or the casts throw. A new packager per write means transient registrations
      ' from an earlier write are not reused.
      SetGfxPackager(New IP2GfxConfigurationRequestPackager(CType(DirectCast(ObjectToWrite, AdvancedConfigurableResource).DevicePlatform, Platforms.IP2.IP2Platform)))

      ' This must run after SetGfxPackager, because subclasses register transient requests on
      ' GfxPackager while building their list.
      Dim requestsToWrite As List(Of IP2ConfigurationRequest) = GetRequestsToPackage()
      requestsToWrite.AddRange(GetRuntimeWriteRequests())

      ' Unpack packaged requests
      Dim body As String = CType(GfxPackager.PackageWriteRequests(ObjectToWrite, requestsToWrite).Data.Body, Network.Data.Rest.Requests.SimpleBodyCreationInfo).Data
      ' The packaged body must be a SimpleBodyCreationInfo whose Data is JSON object text;
      ' otherwise the cast or Parse throws.
      Dim simpleNode As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(body)

      For Each subProperty In simpleNode.Properties()

        ' Values are deep-cloned into node, which must be a JObject. A property name already
        ' present in node makes Add throw.
        DirectCast(node, Newtonsoft.Json.Linq.JObject).Add(subProperty.Name, subProperty.Value.DeepClone())
      Next

      Return node
    End Function

    ''' <summary>
    ''' The returned list is extended in place with runtime requests, so implementations must return
    ''' a fresh mutable list.
    ''' </summary>
    Protected MustOverride Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)

    Private Function GetRuntimeWriteRequests() As List(Of IP2ConfigurationRequest)
      ' Only resources implementing IIP2RuntimeObjectsProvider contribute; others yield an empty
      ' list. Each runtime object becomes one "WriteRuntime" request, and Nothing results are
      ' skipped.
      Dim runtimeObjectsProvider As IIP2RuntimeObjectsProvider = TryCast(ObjectToWrite, IIP2RuntimeObjectsProvider)
      Dim providedRequests As New List(Of IP2ConfigurationRequest)

      If runtimeObjectsProvider IsNot Nothing Then
        Dim runtimeObjects As List(Of IP2RuntimeObject) = runtimeObjectsProvider.ProvideRuntimeObjects()

        For Each runtimeObject As IP2RuntimeObject In runtimeObjects

          Dim configurationRequest As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteRuntime", runtimeObject, Nothing, Nothing)

          If configurationRequest IsNot Nothing Then
            providedRequests.Add(configurationRequest)
          End If
        Next

      End If

      Return providedRequests
    End Function

    Private Sub SetGfxPackager(gfxPackager As IP2GfxConfigurationRequestPackager)
      m_GfxPackager = gfxPackager
    End Sub

#End Region ' Requests within node

#Region " Configuration Requests "

    Protected Overloads Function CreateConfigurationWriteRequest(requestName As String, resolverSetupCallback As Action(Of ObjectWriterResolver)) As IP2ConfigurationRequest
      Return CreateConfigurationWriteRequest(requestName, Nothing, resolverSetupCallback, Nothing)
    End Function

    Protected Overloads Function CreateConfigurationWriteRequest(requestName As String, resolverSetupCallback As Action(Of ObjectWriterResolver), attributeResolver As JsonAttributeResolver) As IP2ConfigurationRequest
      Return CreateConfigurationWriteRequest(requestName, Nothing, resolverSetupCallback, attributeResolver)
    End Function

    Protected Overloads Function CreateConfigurationWriteRequest(requestName As String, objectToWrite As Object, resolverSetupCallback As Action(Of ObjectWriterResolver)) As IP2ConfigurationRequest
      ' Nothing is rejected here because the private overload treats Nothing as "write the
      ' resource itself".
      If objectToWrite Is Nothing Then Throw New ArgumentNullException("objectToWrite")

      Return CreateConfigurationWriteRequest(requestName, objectToWrite, resolverSetupCallback, Nothing)
    End Function

    Private Overloads Function CreateConfigurationWriteRequest(requestName As String, objectToWrite As Object, resolverSetupCallback As Action(Of ObjectWriterResolver), attributeResolver As JsonAttributeResolver) As IP2ConfigurationRequest
      ' Each request gets its own resolver from the platform, so writers registered by the
      ' callback affect only this request.
      Dim writerResolver As ObjectWriterResolver = CType(DirectCast(Me.ObjectToWrite, AdvancedConfigurableResource).DevicePlatform, Platforms.IP2.IP2Platform).CreateConfigurationDefaultWriterResolver()

      If resolverSetupCallback IsNot Nothing Then
        resolverSetupCallback(writerResolver)
      End If

      Dim previousAttributeResolver As JsonAttributeResolver = Nothing

      Try

        ' The Tree's current JsonAttributeResolver is remembered, removed and replaced by the
        ' given one while the request is created.
        If attributeResolver IsNot Nothing Then
          previousAttributeResolver = GetAttributeResolver()

          UnregisterAttributeResolver(previousAttributeResolver)
          RegisterAttributeResolver(attributeResolver)
        End If

        Return CreateConfigurationWriteRequest(requestName, objectToWrite, writerResolver)

      Finally
        ' The previous resolver is restored even if creation throws. If there was none before,
        ' RegisterAttributeResolver ignores Nothing.
        If attributeResolver IsNot Nothing Then
          UnregisterAttributeResolver(attributeResolver)
          RegisterAttributeResolver(previousAttributeResolver)
        End If
      End Try
    End Function

    Private Overloads Function CreateConfigurationWriteRequest(requestName As String, objectToWrite As Object, writerResolver As ObjectWriterResolver) As IP2ConfigurationRequest
      If objectToWrite Is Nothing Then
        Return Me.ObjectToWrite.CreateDeviceConfigurationWriteRequest(requestName, writerResolver)
      End If

      Return Me.ObjectToWrite.CreateDeviceConfigurationWriteRequest(requestName, objectToWrite, writerResolver)
    End Function

    Private Function GetAttributeResolver() As JsonAttributeResolver
      Return If(Tree Is Nothing, Nothing, Tree.GetService(Of JsonAttributeResolver)())
    End Function

    Private Sub RegisterAttributeResolver(attributeResolver As JsonAttributeResolver)
      ' Without a Tree, getting, registering and unregistering all do nothing, so the swap has no
      ' effect.
      If attributeResolver Is Nothing OrElse Tree Is Nothing Then Return

      Tree.RegisterService(attributeResolver)
    End Sub

    Private Sub UnregisterAttributeResolver(attributeResolver As JsonAttributeResolver)
      If attributeResolver Is Nothing OrElse Tree Is Nothing Then Return

      Tree.UnregisterService(attributeResolver)
    End Sub

#End Region ' Configuration Requests

  End Class

End Namespace
