Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Provides a JSON writer to serialize an <see cref="IP2SmartVueBacnetObjectResource"/> into a JSON object.
    ''' </summary>
    ''' <remarks>This object writer uses the <see cref="IP2SmartVueObjectResourceJsonAttributeProvider"/> specialized for JSON writing.</remarks>
    <ObjectAttributeProvider(GetType(IP2SmartVueObjectResourceJsonAttributeProvider))>
    Public Class IP2SmartVueObjectResourceSmartVueJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueObjectResourceSmartVueJsonWriter"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Typed view of the base ObjectToWrite. The getter and setter use the base storage.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2SmartVueBacnetObjectResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SmartVueBacnetObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc />
        Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' Every object property is suppressed, so this writer emits no property values,
            ' whatever the attribute provider allows.
            Return False
        End Function

        ''' <summary>
        ''' An empty override, so no description is written.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
        End Sub
    End Class
End Namespace
