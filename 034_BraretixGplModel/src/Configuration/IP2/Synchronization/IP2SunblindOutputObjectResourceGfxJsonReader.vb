' Reads a Gfx configuration for a sunblind output object as two named requests,
' "ReadSunblindOutputObject" and "ReadBacnet". Each request handles the same node with its own
' reader type, registered for the object's runtime type. ReadConfigration runs the sunblind-output
' request first and the BACnet request second. ObjectToRead must be set before reading, because
' each registration lambda calls its GetType.
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.Common
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System

Namespace Configuration.IP2.Synchronization
    Public Class IP2SunblindOutputObjectResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Sub New()

        End Sub

#Region "Properties"

        ''' <summary>
        ''' Typed view over the base ObjectToRead. CType throws if the base holds another resource
        ''' type.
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
        ''' IsAssignableFrom accepts IP2BacnetSunblindOutputObjectResource and any type derived from
        ''' it.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(objectType)
        End Function

#End Region

        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadSunblindOutputObjectConfiguration(node)
            ReadBacnetConfiguration(node)
        End Sub

        ''' <summary>
        ''' The lambda maps the concrete type of ObjectToRead to
        ''' IP2SunblindOutputObjectResourceJsonReader, so a subclass instance is still handled. Of
        ''' the two requests, only this one also passes a JsonAttributeResolver.
        ''' </summary>
        Private Sub ReadSunblindOutputObjectConfiguration(node As JToken)
            ReadRequestConfiguration(node,
                                     "ReadSunblindOutputObject",
                                     Sub(readerResolver As ObjectReaderResolver)
                                         readerResolver.RegisterObjectReader(ObjectToRead.GetType,
                                                                             GetType(IP2SunblindOutputObjectResourceJsonReader))
                                     End Sub,
                                     True,
                                     New JsonAttributeResolver)
        End Sub

        ''' <summary>
        ''' Follows the same pattern as the sunblind-output request, but routes to
        ''' IP2SunblindOutputObjectResourceBacnetJsonReader and passes no attribute resolver.
        ''' </summary>
        Private Sub ReadBacnetConfiguration(node As JToken)
            ReadRequestConfiguration(node,
                                     "ReadBacnet",
                                     Sub(readerResolver As ObjectReaderResolver)
                                         readerResolver.RegisterObjectReader(ObjectToRead.GetType,
                                                                             GetType(IP2SunblindOutputObjectResourceBacnetJsonReader))
                                     End Sub,
                                     True)
        End Sub

    End Class
End Namespace
