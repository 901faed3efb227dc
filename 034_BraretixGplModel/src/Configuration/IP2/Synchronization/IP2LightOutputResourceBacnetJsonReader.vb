Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light output resource bacnet json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightOutputResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2LightOutputResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

#Region "Properties"
        ''' <summary>
        ''' Light output to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetLightOutputResource
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetLightOutputResource)
            End Get
            Set(value As IP2BacnetLightOutputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Additionaly to base function Insert
        ''' </summary>
        ''' <param name="prop">The object property</param>
        ''' <returns></returns>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' ObjectName, ObjectUnit and DefaultAction are always skipped here. The LightOutput
            ' section supplies ObjectUnit for analog outputs and DefaultAction.
            Select Case True
                Case prop Is ObjectToRead.ObjectName
                    Return False
                Case prop Is ObjectToRead.ObjectUnit
                    Return False
                Case prop Is ObjectToRead.DefaultAction
                    Return False
                Case prop Is ObjectToRead.CovIncrement
                    ' A COV increment only applies to analog outputs.
                    Return ObjectToRead.ObjectType = ObjectType.AnalogOutput
                Case prop Is ObjectToRead.AlarmProperty
                    ' The alarm is read only if the resource already has one. A null alarm stays
                    ' null even if the JSON holds one.
                    Return ObjectToRead.AlarmProperty.Value IsNot Nothing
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

    End Class

End Namespace
