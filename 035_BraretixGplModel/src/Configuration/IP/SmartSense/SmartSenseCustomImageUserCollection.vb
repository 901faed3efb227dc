' Keeps a list of ISmartSenseCustomImageUser items together with the SmartSenseCustomImage they
' belong to. The owner is fixed when the list is built.
Imports Braretix.Shared.Collections

Namespace Configuration.IP.SmartSense
    <Serializable()> _
    Public Class SmartSenseCustomImageUserCollection
        Inherits PowerList(Of ISmartSenseCustomImageUser)

#Region " Private attributes "

        ''' <summary>
        ''' Set only by the constructor and exposed read-only. It is serialized along with the list.
        ''' </summary>
        Private m_CustomImage As SmartSenseCustomImage

#End Region

#Region " Public properties "

        Public ReadOnly Property CustomImage() As SmartSenseCustomImage
            Get
                Return m_CustomImage
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal customImage As SmartSenseCustomImage)
            m_CustomImage = customImage
        End Sub

#End Region

    End Class
End Namespace
