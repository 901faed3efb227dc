' Serializes an IP2BacnetSunblindOutputObjectResource to JSON through the inherited BACnet object
' writer. Property names and visibility come from
' IP2SunblindOutputObjectResourceJsonAttributeProvider under the "Bacnet" key. The class adds only
' a typed view of the object and a filter that drops the alarm property while it has no value.
Imports System

Namespace Configuration.IP2.Synchronization

    <Braretix.Shared.Properties.ObjectAttributeProvider(GetType(IP2SunblindOutputObjectResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2SunblindOutputObjectResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Typed view over the base ObjectToWrite. The getter's CType throws InvalidCastException
        ''' if a different resource type was assigned through the base property.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetSunblindOutputObjectResource
            Set(value As IP2BacnetSunblindOutputObjectResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetSunblindOutputObjectResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base filter runs first, so its exclusions stand; this override can only narrow the
        ''' set further.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As Braretix.Shared.Properties.ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then
                Return False
            End If

            ' Select Case True compares by reference, so only the current object's own
            ' AlarmProperty instance is tested. An alarm whose value is Nothing is left out of the
            ' JSON, and any other value is written.
            Select Case True
                Case prop Is ObjectToWrite.AlarmProperty
                    Return ObjectToWrite.AlarmProperty.Value IsNot Nothing
                Case Else
                    Return True
            End Select
        End Function

#End Region

    End Class

End Namespace
