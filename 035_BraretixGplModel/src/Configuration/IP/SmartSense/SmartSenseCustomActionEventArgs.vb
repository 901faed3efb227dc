' Event data that carries one SmartSenseCustomAction, set once in the constructor and readable by
' handlers only through the CustomAction property.
Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Base <see cref="SmartSenseCustomAction"/> event data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseCustomActionEventArgs
        Inherits EventArgs

        Private m_CustomAction As SmartSenseCustomAction
        Public ReadOnly Property CustomAction As SmartSenseCustomAction
            Get
                Return m_CustomAction
            End Get
        End Property

        ''' <summary>
        ''' The argument is stored without any check, so passing Nothing leaves CustomAction
        ''' returning Nothing.
        ''' </summary>
        Public Sub New(customAction As SmartSenseCustomAction)
            m_CustomAction = customAction
        End Sub
    End Class
End Namespace
