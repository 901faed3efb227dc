' Reads a sunblind output object resource from JSON with the inherited BACnet object reader,
' taking attributes from IP2SunblindOutputObjectResourceJsonAttributeProvider under the
' "SunblindOutputObject" key; it adds only a typed ObjectToRead and a type check.
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System

Namespace Configuration.IP2.Synchronization

    <ObjectAttributeProvider(GetType(IP2SunblindOutputObjectResourceJsonAttributeProvider),
                             "SunblindOutputObject")>
    Public Class IP2SunblindOutputObjectResourceJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Sub New()
            ' No default constructor implementation.
        End Sub

#Region "Properties"

        ''' <summary>
        ''' CType in the getter throws if the base ObjectToRead holds an unrelated type.
        ''' </summary>
        Public Property ObjectToRead As IP2BacnetSunblindOutputObjectResource
            Set(value As IP2BacnetSunblindOutputObjectResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetSunblindOutputObjectResource)
            End Get
        End Property

        ''' <summary>
        ''' Accepts the resource type and its subclasses.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(objectType)
        End Function

#End Region

    End Class

End Namespace
