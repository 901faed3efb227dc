' Narrows the generic IP resource XML reader to Smart Vue scene configuration resources by
' overriding only the type check and adding a typed ObjectToRead view.
#Region " Imports "


Imports Braretix.Shared.Xml

#End Region

Namespace Configuration.IP

    Public Class IPSmartVueSceneConfigurationResourceXmlReader
        Inherits IPResourceXmlReader

        Public Overloads Property ObjectToRead As IPSmartVueSceneConfigurationResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IPSmartVueSceneConfigurationResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#Region " Overriden methods "

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            ' Derived scene configuration types are also accepted, because the check is
            ' assignability and not an exact type match.
            Return GetType(IPSmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

#End Region

    End Class

End Namespace
