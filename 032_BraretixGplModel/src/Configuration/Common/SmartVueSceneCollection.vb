Imports System.Runtime.Serialization

Namespace Configuration.Common
    ''' <summary>
    ''' Collection for <see cref="SmartVueScene"/>
    ''' </summary>
    <Serializable()>
    Public Class SmartVueSceneCollection
        Inherits Braretix.Shared.Collections.PowerList(Of SmartVueScene)

        ''' <summary>
        ''' The owner link is not stored when serialized, so it does not travel with the saved list.
        ''' </summary>
        <NonSerialized()>
        Private m_Owner As SmartVueScene

        Public ReadOnly Property Owner As SmartVueScene
            Get
                Return m_Owner
            End Get
        End Property

        Public Sub New(ByVal owner As SmartVueScene)
            m_Owner = owner
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartVueSceneCollection"/> class from serialization info.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The streaming context.</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Only the base list contents are rebuilt here, so Owner is Nothing after
            ' deserialization.
            MyBase.New(info, context)
        End Sub

    End Class
End Namespace
