Imports Braretix.Gpl.Model.Shapes.Properties
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 text line info json writer for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LcdScreenTextLineInfoJsonAttributeProvider))>
    Public Class IP2LcdScreenTextLineInfoJsonWriter
        Inherits ComponentJsonWriter

#Region "Properties"
        ''' <summary>
        ''' Text line info to write
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP.LcdScreenTextLineInfo
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToWrite, IP.LcdScreenTextLineInfo)
            End Get
            Set(value As IP.LcdScreenTextLineInfo)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Subclasses of LcdScreenTextLineInfo are accepted too. Which properties are written and
        ''' under which names comes from the provider named on the class.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP.LcdScreenTextLineInfo).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
