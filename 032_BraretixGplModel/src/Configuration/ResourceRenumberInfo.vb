Namespace Configuration
    ''' <summary>
    ''' Store resource renumbering information
    ''' </summary>
    Public Class ResourceRenumberInfo
        Private m_Resource As ResourceUsageInfo
        ''' <summary>
        ''' One-based number: GetResourceIndexesMapping subtracts 1, so NewNumber 1 becomes index 0.
        ''' </summary>
        Private m_NewNumber As Integer

        ''' <summary>
        ''' Get the resource on which the renumbering will be performed
        ''' </summary>
        Public ReadOnly Property Resource() As ResourceUsageInfo
            Get
                Return Me.m_Resource
            End Get
        End Property

        ''' <summary>
        ''' Get the new number of the resource
        ''' </summary>
        Public ReadOnly Property NewNumber() As Integer
            Get
                Return Me.m_NewNumber
            End Get
        End Property

        ''' <summary>
        ''' Initialize a ResourceRenumberInfo instance
        ''' </summary>
        ''' <param name="resource">Resource on which to perform the renumbering</param>
        ''' <param name="newNumber">The new number of the resource</param>
        Public Sub New(resource As ResourceUsageInfo, newNumber As Integer)
            ' Stored as given, with no range check.
            Me.m_Resource = resource
            Me.m_NewNumber = newNumber
        End Sub
    End Class
End Namespace
