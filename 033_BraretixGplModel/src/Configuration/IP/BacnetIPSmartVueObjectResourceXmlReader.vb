' Narrows the generic BACnet IP object resource XML reader to Smart Vue object resources, so the
' reading logic comes from the base class and only the accepted type and the typed ObjectToRead
' view change.
#Region " Imports "


Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Xml

#End Region

Namespace Configuration.IP
    Public Class BacnetIPSmartVueObjectResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader

        ''' <summary>
        ''' Shadows the base property with a Smart Vue typed view; the getter narrows whatever the
        ''' base holds to BacnetIPSmartVueObjectResource.
        ''' </summary>
        Public Overloads Property ObjectToRead As BacnetIPSmartVueObjectResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As BacnetIPSmartVueObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#Region " Overriden methods "

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            ' IsAssignableFrom also accepts subclasses: a type derived from
            ' BacnetIPSmartVueObjectResource returns True, while the plain base resource type
            ' returns False.
            Return GetType(BacnetIPSmartVueObjectResource).IsAssignableFrom(objectType)
        End Function

#End Region

    End Class

End Namespace
