' Narrows the graphical-configuration reader to sunblind output resources. CanRead accepts the
' sunblind type and its subtypes, and the typed ObjectToRead stores into and casts from the base
' property. The ReadConfigration override sends the node to ReadRequestConfiguration with a
' callback that registers the reader.
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.Common
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Reads a sunblind output's graphical configuration through the single "ReadSunblindOutput"
    ''' request.
    ''' </summary>
    Public Class IP2SunblindOutputResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Sub New()

        End Sub

#Region "Properties"

        ''' <summary>
        ''' The getter's CType throws InvalidCastException if the base property holds another type,
        ''' and returns Nothing if it holds Nothing.
        ''' </summary>
        Public Property ObjectToRead As IP2BacnetSunblindOutputResource
            Set(value As IP2BacnetSunblindOutputResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetSunblindOutputResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' IsAssignableFrom also accepts derived sunblind types, and returns False for a
            ' Nothing objectType.
            Return GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(objectType)
        End Function

#End Region

        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadSunblindOutputConfiguration(node)
        End Sub

        ''' <summary>
        ''' Maps the runtime type of ObjectToRead to IP2SunblindOutputResourceJsonReader, together
        ''' with a JsonAttributeResolver. That reader is declared with
        ''' IP2SunblindOutputResourceJsonAttributeProvider.
        ''' </summary>
        Private Sub ReadSunblindOutputConfiguration(node As JToken)
            ReadRequestConfiguration(node,
                                     "ReadSunblindOutput",
                                     Sub(readerResolver As ObjectReaderResolver)
                                         ' The runtime type is used, so a subclass instance gets
                                         ' the same registration. ObjectToRead must already be
                                         ' set, or GetType fails on Nothing.
                                         readerResolver.RegisterObjectReader(ObjectToRead.GetType,
                                                                             GetType(IP2SunblindOutputResourceJsonReader))
                                     End Sub,
                                     True,
                                     New JsonAttributeResolver)
        End Sub

    End Class
End Namespace
