' Serializable PowerList of Favorite items that can be looked up by the resource each favorite
' refers to.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections

Namespace Configuration
    <Serializable()>
    Public Class FavoriteCollection
        Inherits PowerList(Of Favorite)

#Region "Constants"

#End Region

#Region "Fields"

#End Region

#Region "Public Properties"
        Default Public ReadOnly Property Favorite(resource As AdvancedConfigurableResource) As Favorite
            Get
                For Each fav In Me
                    ' Linear scan that matches Resource.Value by reference. It returns the first
                    ' hit, or Nothing when no favorite points at that resource instance.
                    If fav.Resource.Value Is resource Then Return fav
                Next

                Return Nothing
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Deserialization constructor, passed straight to the base list.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region "Public Methods"
#End Region

#Region "Protected Methods"

#End Region

#Region "Private Methods"
#End Region

    End Class

End Namespace
