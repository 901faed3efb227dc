' Event data that carries the SmartSense custom image an event concerns. The image is fixed by the
' constructor, exposed read-only, and stored without any check for Nothing.
Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Base <see cref="SmartSenseCustomImage"/> event data.
    ''' </summary>
    Public Class SmartSenseCustomImageEventArgs
        Inherits EventArgs

        Private m_CustomImage As SmartSenseCustomImage
        Public ReadOnly Property CustomImage As SmartSenseCustomImage
            Get
                Return m_CustomImage
            End Get
        End Property

        Public Sub New(customImage As SmartSenseCustomImage)
            m_CustomImage = customImage
        End Sub
    End Class
End Namespace
