Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq

Namespace Model.Configuration.IP2.Synchronization.EnOcean
''' <summary>
''' This Json Reader will take a EnOceanDeviceResource and build the JsonReaders.
''' </summary>
Public Class IP2EnOceanDeviceResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

#Region "Public Properties"

    ''' <summary>
    ''' Object to Read
    ''' </summary>
    Public Shadows Property ObjectToRead As IP2EnOceanDeviceResource
        Get
            Return CType(MyBase.ObjectToRead, IP2EnOceanDeviceResource)
        End Get
        Set(value As IP2EnOceanDeviceResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

#End Region

#Region "Overrides Methods"

    ''' <inheritdoc/>
    Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
        ' Matching is by assignability, so subclasses of IP2EnOceanDeviceResource also use this
        ' reader.
        Return GetType(IP2EnOceanDeviceResource).IsAssignableFrom(objectType)
    End Function

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Configuration reading is routed to the EnOcean-specific "Read" request.
    ''' </summary>
    Protected Overrides Sub ReadConfigration(ByVal node As Newtonsoft.Json.Linq.JToken)
        ReadEnOceanDeviceConfiguration(node)
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Adds EnOcean relevant JsonReaders to the attributes
    ''' </summary>
    ''' <param name="node"></param>
    Private Sub ReadEnOceanDeviceConfiguration(node As JToken)
        ' Registration is keyed on the runtime type, so the resource and its points are read by
        ' IP2EnOceanDeviceResourceJsonReader. That reader handles the points itself in ReadPoints.
        ReadRequestConfiguration(node, "Read", Sub(readerResolver As ObjectReaderResolver)
                                                   'Register the readers for the deviceResource and its Points
                                                   readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2EnOceanDeviceResourceJsonReader))
                                               End Sub, True)
    End Sub

#End Region

End Class
End Namespace
