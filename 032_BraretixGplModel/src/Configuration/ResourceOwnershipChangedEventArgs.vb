Namespace Configuration
    ''' <summary>
    ''' Class managing the ownership changed arguments
    ''' </summary>
    Public Class ResourceOwnershipChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' These are set only by the constructor, so handlers cannot replace the references they
        ''' receive.
        ''' </summary>
        Private m_Resource As ResourceUsageInfo
        Private m_OldOwner As ResourceUsageInfo
        Private m_NewOwner As ResourceUsageInfo

        ''' <summary>
        ''' Returns the resource from which the OwnershipChanged occurred
        ''' </summary>
        Public ReadOnly Property Resource() As ResourceUsageInfo
            Get
                Return Me.m_Resource
            End Get
        End Property

        ''' <summary>
        ''' Get the previous owner resource reference
        ''' </summary>
        Public ReadOnly Property OldOwner() As ResourceUsageInfo
            Get
                Return Me.m_OldOwner
            End Get
        End Property

        ''' <summary>
        ''' Get the new owner resource reference of the Ownership changed
        ''' </summary>
        Public ReadOnly Property NewOwner() As ResourceUsageInfo
            Get
                Return Me.m_NewOwner
            End Get
        End Property

        ''' <summary>
        ''' Class constructor
        ''' </summary>
        Public Sub New(ByVal resource As ResourceUsageInfo, ByVal oldOwner As ResourceUsageInfo, ByVal newOwner As ResourceUsageInfo)
            ' Arguments are stored as given, with no null check, so either owner may be Nothing if
            ' the raiser passes it.
            Me.m_Resource = resource
            Me.m_OldOwner = oldOwner
            Me.m_NewOwner = newOwner
        End Sub

    End Class
End Namespace
