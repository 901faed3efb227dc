Imports Braretix.Shared.ObjectWrite

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Provides a GFX JSON writer to serialize an <see cref="IP2SmartVueSceneConfigurationResource"/> into a GFX <see cref="IP2ConfigurationWrite"/> object.
    ''' </summary>
    ''' <remarks>This object writer uses the <see cref="IP2SmartVueSceneConfigurationResourceJsonAttributeProvider"/> specialized for GFX JSON writing.</remarks>
    Public Class IP2SmartVueSceneConfigurationResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueSceneConfigurationResourceGfxJsonWriter"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Gets or sets the <see cref="IP2SmartVueSceneConfigurationResource"/> to serialize.
        ''' </summary>
        ''' <value>The <see cref="IP2SmartVueSceneConfigurationResource"/> to serialize.</value>
        Public Overloads Property ObjectToWrite As IP2SmartVueSceneConfigurationResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SmartVueSceneConfigurationResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc />
        Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The scene configuration write always comes first, followed by one request per binding.
        ''' Packaging follows this list order.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)
            requests.Add(GetSmartVueSceneConfigurationWriteRequest())
            requests.AddRange(GetBindingWriteRequests())

            Return requests
        End Function

        Private Function GetSmartVueSceneConfigurationWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("Write",
                    Sub(writerResolver As ObjectWriterResolver)
                        ' The runtime type is mapped to the plain JSON writer, so subclasses are
                        ' serialized by it too.
                        writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartVueSceneConfigurationResourceJsonWriter))
                    End Sub)
        End Function

        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)

            ' When the binding refresh fails, no binding requests are produced, but the
            ' configuration write is still sent.
            If ObjectToWrite.TryRefreshBindings() Then
                For Each binding In ObjectToWrite.BindingManager.GetBindings()
                    ' Each binding is the payload of its own request, with no writer-resolver
                    ' setup.
                    requests.Add(MyBase.CreateConfigurationWriteRequest("WriteBacnetSmartVueRegisterBinding", binding, Nothing))
                Next
            End If
            Return requests
        End Function

    End Class
End Namespace
