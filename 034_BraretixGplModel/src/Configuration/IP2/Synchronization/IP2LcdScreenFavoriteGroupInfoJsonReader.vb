' Reads a LcdScreenFavoriteGroupInfo from JSON through the component reader base and the favorite
' group attribute provider. The class only narrows ObjectToRead to that type and accepts it, or a
' subclass, in CanRead; all parsing stays in the base.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    <ObjectAttributeProvider(GetType(IP2LcdScreenFavoriteGroupInfoJsonAttributeProvider))>
    Public Class IP2LcdScreenFavoriteGroupInfoJsonReader
        Inherits ComponentJsonReader

#Region "Properties"
        Public Overloads Property ObjectToRead As LcdScreenFavoriteGroupInfo
            Get
                Return DirectCast(MyBase.ObjectToRead, LcdScreenFavoriteGroupInfo)
            End Get
            Set(value As LcdScreenFavoriteGroupInfo)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(LcdScreenFavoriteGroupInfo).IsAssignableFrom(objectType)
        End Function
#End Region

    End Class

End Namespace
