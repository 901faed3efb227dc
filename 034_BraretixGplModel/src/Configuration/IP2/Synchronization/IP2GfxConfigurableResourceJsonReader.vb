' Base for readers that fill an IP2 resource from a JSON document of device requests. A subclass
' implements ReadConfigration and calls ReadRequestConfiguration for each request it needs. The
' request is looked up by name on the resource's IP2 platform, and its URI is formatted into a
' regular expression. The first entry under references whose url matches supplies its body node.
' That body is read into the resource, or another target, with a reader resolver built by the
' platform. A callback can register extra readers on that resolver, and an attribute resolver can
' be swapped into the Tree service for one read and restored afterwards, even when the read
' throws.
#Region "Imports"

Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

#End Region

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' The resource must be an AdvancedConfigurableResource whose platform is an IP2Platform,
    ''' because both the resolver creation and the request lookup cast to these with DirectCast.
    ''' </summary>
    Public MustInherit Class IP2GfxConfigurableResourceJsonReader

        Inherits ObjectJsonReader

#Region "Properties"

        ''' <summary>
        ''' Typed view of the base object; CanRead limits it to IIP2Resource implementations.
        ''' </summary>
        Public Overloads Property ObjectToRead As IIP2Resource
            Get
                Return DirectCast(MyBase.ObjectToRead, IIP2Resource)
            End Get
            Set(value As IIP2Resource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return (GetType(IIP2Resource).IsAssignableFrom(objectType))
        End Function

        ''' <summary>
        ''' The inContainerNode flag is ignored; the whole node goes to the subclass.
        ''' </summary>
        Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)


            ReadConfigration(node)

        End Sub

        Protected MustOverride Sub ReadConfigration(node As JToken)

        ''' <summary>
        ''' These overloads all funnel into the six-argument form with a Nothing target, which means
        ''' the resource itself is read; omitted options become no pattern and no attribute
        ''' resolver.
        ''' </summary>
        Protected Sub ReadRequestConfiguration(node As JToken, requestName As String, resolverSetupCallback As Action(Of ObjectReaderResolver))
            ReadRequestConfiguration(node, requestName, Nothing, resolverSetupCallback, False, Nothing)
        End Sub

        Protected Sub ReadRequestConfiguration(node As JToken, requestName As String, resolverSetupCallback As Action(Of ObjectReaderResolver), attributeResolver As Braretix.Shared.Properties.JsonAttributeResolver)
            ReadRequestConfiguration(node, requestName, Nothing, resolverSetupCallback, False, attributeResolver)
        End Sub

        Protected Sub ReadRequestConfiguration(node As JToken, requestName As String, resolverSetupCallback As Action(Of ObjectReaderResolver), usePattern As Boolean)
            ReadRequestConfiguration(node, requestName, Nothing, resolverSetupCallback, usePattern, Nothing)
        End Sub

        Protected Sub ReadRequestConfiguration(node As JToken, requestName As String, resolverSetupCallback As Action(Of ObjectReaderResolver), usePattern As Boolean, attributeResolver As Braretix.Shared.Properties.JsonAttributeResolver)
            ReadRequestConfiguration(node, requestName, Nothing, resolverSetupCallback, usePattern, attributeResolver)
        End Sub

        ''' <summary>
        ''' If the request or a matching reference is missing, the body node is Nothing, and the
        ''' read below then does nothing.
        ''' </summary>
        Protected Sub ReadRequestConfiguration(node As JToken, requestName As String, objectToRead As Object, resolverSetupCallback As Action(Of ObjectReaderResolver), usePattern As Boolean, attributeResolver As Braretix.Shared.Properties.JsonAttributeResolver)
            ReadReferenceConfiguration(GetRequestReferenceBodyNode(node, requestName, usePattern), objectToRead, resolverSetupCallback, attributeResolver)
        End Sub


        ''' <summary>
        ''' Unlike the request path, this entry rejects a Nothing target, because here Nothing would
        ''' silently fall back to the resource.
        ''' </summary>
        Protected Sub ReadReferenceConfiguration(node As JToken, objectToRead As Object, resolverSetupCallback As Action(Of ObjectReaderResolver))

            If objectToRead Is Nothing Then
                Throw New ArgumentNullException("objectToRead")
            End If

            ReadReferenceConfiguration(node, objectToRead, resolverSetupCallback, Nothing)

        End Sub

        Private Sub ReadReferenceConfiguration(node As JToken, readTarget As Object, resolverSetupCallback As Action(Of ObjectReaderResolver), attributeResolver As Braretix.Shared.Properties.JsonAttributeResolver)
            'Read node configurations for given request
            Dim container As JContainer = TryCast(node, JContainer)
            ' Non-container nodes, including Nothing, are skipped without error.
            If container IsNot Nothing Then
                ' The resolver is requested from the platform on each call, and the callback can
                ' register request-specific readers on it before the read.
                Dim readerResolver As ObjectReaderResolver = DirectCast(DirectCast(ObjectToRead, AdvancedConfigurableResource).DevicePlatform, IP2Platform).CreateConfigurationDefaultReaderResolver()
                If resolverSetupCallback IsNot Nothing Then
                    resolverSetupCallback(readerResolver)
                End If
                Dim attributeResolverToSave As Braretix.Shared.Properties.JsonAttributeResolver = Nothing
                Try
                    If attributeResolver IsNot Nothing Then
                        ' The current resolver is saved first; with no Tree it is Nothing, and the
                        ' register and unregister calls do nothing.
                        attributeResolverToSave = GetAttributeResolver()
                        UnregisterAttributeResolver(attributeResolverToSave)
                        RegisterAttributeResolver(attributeResolver)
                    End If
                    ReadReferenceConfiguration(container, readTarget, readerResolver)
                Finally
                    ' Runs even if the read throws; if no resolver was registered before, the
                    ' saved value is Nothing and re-registering it does nothing, leaving none
                    ' registered.
                    If attributeResolver IsNot Nothing Then
                        'restore attribute resolver
                        UnregisterAttributeResolver(attributeResolver)
                        RegisterAttributeResolver(attributeResolverToSave)
                    End If
                End Try
            End If
        End Sub

        Private Sub ReadReferenceConfiguration(node As JToken, readTarget As Object, readerResolver As ObjectReaderResolver)
            If readTarget Is Nothing Then
                ' A Nothing target falls back to ObjectToRead.
                ObjectJsonHelper.ReadFromJToken(ObjectToRead, node, readerResolver)
            Else
                ObjectJsonHelper.ReadFromJToken(readTarget, node, readerResolver)
            End If
        End Sub

        Protected Function GetRequestReferenceBodyNode(node As JToken, requestName As String, usePattern As Boolean) As JToken
            'Get DeviceResource-Platform (tag) request
            Dim request As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromObject(DirectCast(DirectCast(ObjectToRead, AdvancedConfigurableResource).DevicePlatform, IP2Platform), ObjectToRead, requestName)
            ' Nothing when the platform has no request of that name for this resource.
            If request Is Nothing Then
                Return Nothing
            End If

            'Construct request uri pattern    
            Dim uriPattern As String = $"{DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(request.Uri, ObjectToRead.FormatParameters, usePattern))}$"

            'Read request 'references' node containing resource definitions
            Dim node2 As JToken = Me.GetReferenceNodesFromUriPattern(node, uriPattern).FirstOrDefault()
            ' The pattern gets a trailing $, so a url must end with the formatted URI but is not
            ' anchored at its start; only the first match is used, and the result is Nothing if no
            ' reference matches or it lacks a body.
            Dim requestBodyNode As JToken = node2?.SelectToken("body")

            Return requestBodyNode
        End Function

        Protected Function GetReferenceNodesFromUriPattern(node As JToken, uriPattern As String) As List(Of JToken)

            'Read request 'references' node containing resource definitions
            Dim retVal As New List(Of JToken)
            ' SelectToken is called on node directly, so node must not be Nothing; without a
            ' references node the list is empty.
            Dim referencesNode As JToken = node.SelectToken("references")
            If referencesNode IsNot Nothing Then
                ' Only container children are tested, and entries with a missing or empty url are
                ' skipped; every match is returned in document order.
                For Each referenceNode As JContainer In referencesNode.Children(Of JContainer)()
                    Dim url As String = JsonTools.Read(Of String)(referenceNode, "url")
                    If Not String.IsNullOrEmpty(url) Then
                        Dim pattern As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(uriPattern)
                        If pattern.Match(url).Success Then
                            retVal.Add(referenceNode)
                        End If
                    End If
                Next
            End If

            Return retVal

        End Function

        Private Function GetAttributeResolver() As Braretix.Shared.Properties.JsonAttributeResolver
            ' Without a Tree there is no service to read, register or remove.
            If Tree Is Nothing Then
                Return Nothing
            Else
                Return Tree.GetService(Of Braretix.Shared.Properties.JsonAttributeResolver)()
            End If
        End Function

        Private Sub RegisterAttributeResolver(attributeResolver As Braretix.Shared.Properties.JsonAttributeResolver)
            If attributeResolver IsNot Nothing AndAlso Tree IsNot Nothing Then
                Tree.RegisterService(attributeResolver)
            End If
        End Sub

        Private Sub UnregisterAttributeResolver(attributeResolver As Braretix.Shared.Properties.JsonAttributeResolver)
            If attributeResolver IsNot Nothing AndAlso Tree IsNot Nothing Then
                Tree.UnregisterService(attributeResolver)
            End If
        End Sub

#End Region

    End Class

End Namespace
