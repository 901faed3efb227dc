Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Provides a JSON writer to serialize an <see cref="IP2SmartVueBacnetObjectResource"/> into a JSON object.
    ''' </summary>
    ''' <remarks>This object writer uses the <see cref="IP2SmartVueObjectResourceJsonAttributeProvider"/> specialized for JSON writing.</remarks>
    <ObjectAttributeProvider(GetType(IP2SmartVueObjectResourceJsonAttributeProvider), "SmartVueInput")>
    Public Class IP2SmartVueObjectResourceSmartVueInputJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueObjectResourceSmartVueInputJsonWriter"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Typed view of the base ObjectToWrite. The getter and setter use the base storage, so
        ''' both views always refer to the same object.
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
            ' The base filter runs first. This override can only drop more properties and never
            ' brings back one the base rejected.
            If Not MyBase.ShouldWriteProperty(prop) Then Return False
            ' The unit is written only for analog inputs. For every other object type it is left
            ' out, even when the base would write it.
            If prop Is ObjectToWrite.ObjectUnit Then Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
            Return True
        End Function

        ''' <inheritdoc />
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
        End Sub
    End Class
End Namespace
