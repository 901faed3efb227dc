Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light sunblind resource input bacnet json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightAndSunblindModuleInputResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2LightAndSunblindModuleInputResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

#Region "Properties"
        ''' <summary>
        ''' Light and sunblind module input to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetLightAndSunblindModuleInputResource
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetLightAndSunblindModuleInputResource)
            End Get
            Set(value As IP2BacnetLightAndSunblindModuleInputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Subclasses of the input resource are accepted too.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Additionaly to base function Insert
        ''' </summary>
        ''' <param name="prop">The object property</param>
        ''' <returns></returns>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' The base filter runs first. This override can only exclude more properties, never
            ' bring back one the base rejected.
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' Select Case True takes the first case whose expression is true. Is compares
            ' references, so only this object's own ObjectName instance matches.
            Select Case True
                ' ObjectName is never taken from the Bacnet section. The LightSunblindInput reader
                ' does not exclude it.
                Case prop Is ObjectToRead.ObjectName
                    Return False
            End Select

            Return True
        End Function


        ''' <summary>
        ''' This override was made to prevent the description to be written
        ''' </summary>
        ''' <param name="rootNode"></param>
        Protected Overrides Sub ReadDescriptionFromJObject(rootNode As JContainer)
            'Nothing to do
        End Sub


        ''' <summary>
        ''' Processes formats
        ''' </summary>
        ''' <param name="rootNode">The container to read from</param>
        Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
            'Read state-texts.    
            Dim stateTexts As Dictionary(Of Integer, String) = ReadStateTexts(rootNode)

            'Create a resource format from state-texts and set it
            ReadFormatFromStateTexts(stateTexts)
        End Sub

        ''' <summary>
        ''' State-text are only read for enumerator
        ''' </summary>
        ''' <returns>True to read the state-texts</returns>
        Protected Overrides Function ShouldReadFormat() As Boolean
            'A format can only be configured for Enumator.
            Return ObjectToRead.ResourceFormat Is Nothing OrElse
                   TypeOf ObjectToRead.ResourceFormat Is Shapes.Blocks.BooleanFormat OrElse
                   TypeOf ObjectToRead.ResourceFormat Is Shapes.Blocks.EnumFormat
        End Function

    End Class

End Namespace
