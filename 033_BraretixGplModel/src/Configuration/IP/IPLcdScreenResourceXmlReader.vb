' Reads LCD screen resources from XML through the generic IP resource reader. It adds only a typed
' ObjectToRead view and a CanRead check that accepts this resource type and its subclasses.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    Public Class IPLcdScreenResourceXmlReader
        Inherits IPResourceXmlReader

#Region " Object to Read "

        Public Overloads Property ObjectToRead As IPLcdScreenResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IPLcdScreenResource)
            End Get
            Set(value As IPLcdScreenResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region ' Object to Read

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IPLcdScreenResource).IsAssignableFrom(objectType)
        End Function


    End Class

End Namespace
