Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Provides a GFX JSON reader to deserialize a GFX <see cref="IP2SmartVueSceneConfigurationResource" />.
    ''' </summary>
    ''' <remarks>This object reader uses the <see cref="IP2SmartVueSceneConfigurationResourceJsonAttributeProvider" /> specialized for JSON reading.</remarks>
    Public Class IP2SmartVueSceneConfigurationResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueSceneConfigurationResourceGfxJsonReader"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Gets or sets the <see cref="IP2SmartVueSceneConfigurationResource" /> to deserialize.
        ''' </summary>
        ''' <value>The <see cref="IP2SmartVueSceneConfigurationResource" /> to deserialize.</value>
        Public Overloads Property ObjectToRead As IP2SmartVueSceneConfigurationResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2SmartVueSceneConfigurationResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base calls this override to read the configuration node.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ReadSmartVueSceneConfiguration(node)
        End Sub

        Private Sub ReadSmartVueSceneConfiguration(node As JToken)
            ' Reads the "Read" request, passing True through to the base.
            ReadRequestConfiguration(node, "Read",
                    Sub(readerResolver As ObjectReaderResolver)
                        ' The runtime type is mapped, so subclasses are also parsed by the plain
                        ' scene configuration JSON reader.
                        readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2SmartVueSceneConfigurationResourceJsonReader))
                    End Sub, True)
        End Sub
    End Class
End Namespace
