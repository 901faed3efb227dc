' Immutable event data pairing one resource with the index it had before a change and the index it
' has after it. ResourcesRenumberedEventArgs keeps a list of these, one per affected resource.
Namespace Configuration
    Public Class ResourceIndexChangeEventArgs
        Inherits EventArgs

        Private m_Resource As ResourceUsageInfo
        Private m_OldIndex As Integer
        Private m_NewIndex As Integer

        Public ReadOnly Property Resource() As ResourceUsageInfo
            Get
                Return Me.m_Resource
            End Get
        End Property

        Public ReadOnly Property OldIndex() As Integer
            Get
                Return Me.m_OldIndex
            End Get
        End Property

        Public ReadOnly Property NewIndex() As Integer
            Get
                Return Me.m_NewIndex
            End Get
        End Property

        ''' <summary>
        ''' Values are stored exactly as given, so nothing stops the resource from being Nothing or
        ''' the two indexes from being equal.
        ''' </summary>
        Public Sub New(resource As ResourceUsageInfo, oldIndex As Integer, newIndex As Integer)
            Me.m_Resource = resource
            Me.m_OldIndex = oldIndex
            Me.m_NewIndex = newIndex
        End Sub
    End Class
End Namespace
