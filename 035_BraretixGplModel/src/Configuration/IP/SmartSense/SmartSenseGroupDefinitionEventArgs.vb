' Carries a SmartSenseGroupDefinition as event data: the constructor stores the given definition
' without any check, and GroupDefinition returns that same reference afterwards.
Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Base <see cref="SmartSenseGroupDefinition"/> event data.
    ''' </summary>
    Public Class SmartSenseGroupDefinitionEventArgs
        Inherits EventArgs

        Private m_GroupDefinition As SmartSenseGroupDefinition
        Public ReadOnly Property GroupDefinition As SmartSenseGroupDefinition
            Get
                Return m_GroupDefinition
            End Get
        End Property

        Public Sub New(groupDefinition As SmartSenseGroupDefinition)
            m_GroupDefinition = groupDefinition
        End Sub
    End Class
End Namespace
