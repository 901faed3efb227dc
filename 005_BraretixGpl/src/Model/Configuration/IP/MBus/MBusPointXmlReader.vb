' Exposes the base reader's object as MBusPoint and accepts MBusPoint and derived types. It does
' not override the type name resolver, so the ComponentXmlReader default applies.
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.MBus

    ''' <summary>
    ''' Reads MBusPoint and its subclasses, with every property handled by ComponentXmlReader.
    ''' </summary>
    Public Class MBusPointXmlReader
        Inherits ComponentXmlReader

        Public Shadows Property ObjectToRead() As MBusPoint
            Get
                Return CType(MyBase.ObjectToRead, MBusPoint)
            End Get
            Set(value As MBusPoint)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' IsAssignableFrom is true for MBusPoint itself and for every subclass.
            Return GetType(MBusPoint).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
