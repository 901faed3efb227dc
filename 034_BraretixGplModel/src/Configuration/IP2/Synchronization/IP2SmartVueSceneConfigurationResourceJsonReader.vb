Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Provides a JSON reader to deserialize an <see cref="IP2SmartVueSceneConfigurationResource"/>.
    ''' </summary>
    ''' <remarks>This object reader uses the <see cref="IP2SmartVueSceneConfigurationResourceJsonAttributeProvider"/> specialized for JSON reading.</remarks>
    <ObjectAttributeProvider(GetType(IP2SmartVueSceneConfigurationResourceJsonAttributeProvider))>
    Public Class IP2SmartVueSceneConfigurationResourceJsonReader
        Inherits IPResourceJsonReader

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueSceneConfigurationResourceJsonReader"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Gets or sets the <see cref="IP2SmartVueSceneConfigurationResource"/> to read.
        ''' </summary>
        ''' <value>The <see cref="IP2SmartVueSceneConfigurationResource"/> to read.</value>
        Public Overloads Property ObjectToRead As IP2SmartVueSceneConfigurationResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2SmartVueSceneConfigurationResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc />
        Overrides Function CanRead(objectType As System.Type) As Boolean
            ' Accepts the resource type and its subclasses. All reading behaviour comes from
            ' IPResourceJsonReader and the attached attribute provider.
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

    End Class
End Namespace
