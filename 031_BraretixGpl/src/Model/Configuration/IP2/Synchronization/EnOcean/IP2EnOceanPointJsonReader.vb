' Reads one IP2EnOceanPoint from JSON with no logic of its own. The ObjectAttributeProvider
' attribute supplies the key names and hidden properties from
' IP2EnOceanPointJsonAttributeProvider.
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP2.Synchronization.EnOcean
''' <summary>
''' Specify the EnOcean Point Json Reader
''' </summary>
<ObjectAttributeProvider(GetType(IP2EnOceanPointJsonAttributeProvider))>
Public Class IP2EnOceanPointJsonReader
    Inherits ComponentJsonReader

#Region "Public Properties"

    Public Shadows Property ObjectToRead As IP2EnOceanPoint
        Get
            Return CType(MyBase.ObjectToRead, IP2EnOceanPoint)
        End Get
        Set(ByVal value As IP2EnOceanPoint)
            MyBase.ObjectToRead = value
        End Set
    End Property

#End Region

#Region "Overrides Methods"

    ''' <inheritdoc/>
    Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
        ' Accepts IP2EnOceanPoint and any subclass of it.
        Return GetType(IP2EnOceanPoint).IsAssignableFrom(objectType)
    End Function

#End Region

End Class
End Namespace
