' Event data that carries one smart sense entity, which is set once in the constructor and read
' back through Entity.
Namespace Configuration.IP.SmartSense
    Public Class SmartSenseEntityEventArgs
        Inherits EventArgs

        Private m_Entity As ISmartSenseEntity

        Public ReadOnly Property Entity As ISmartSenseEntity
            Get
                Return m_Entity
            End Get
        End Property

        Public Sub New(entity As ISmartSenseEntity)
            m_Entity = entity
        End Sub
    End Class

End Namespace
