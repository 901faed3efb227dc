Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Properties
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 text line info json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LcdScreenTextLineInfoJsonAttributeProvider))>
    Public Class IP2LcdScreenTextLineInfoJsonReader
        Inherits ComponentJsonReader

#Region "Properties"
        ''' <summary>
        ''' Text line info to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP.LcdScreenTextLineInfo
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if the
                ' base holds any other type, and returns Nothing when it holds Nothing.
                Return DirectCast(MyBase.ObjectToRead, IP.LcdScreenTextLineInfo)
            End Get
            Set(value As IP.LcdScreenTextLineInfo)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' IsAssignableFrom also accepts subclasses of LcdScreenTextLineInfo, so this reader is
        ''' picked for them as well.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP.LcdScreenTextLineInfo).IsAssignableFrom(objectType)
        End Function
    End Class

End Namespace
