' Extends PropertyContainerDynamicUI with a settable GplApplication reference, held in a private
' field that stays Nothing until a caller assigns it.
Imports Braretix.Network.Win.ObjectTree

Namespace UIPlatforms.Common.Configuration.ObjectTree

    Public Class CommonPropertyContainerDynamicUI
        Inherits PropertyContainerDynamicUI


        Private m_Application As GplApplication = Nothing

        Public Property Application() As GplApplication
            Get
                Return m_Application
            End Get
            Set(ByVal value As GplApplication)
                m_Application = value
            End Set
        End Property

    End Class

End Namespace
