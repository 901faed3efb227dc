Namespace Configuration
    ''' <summary>
    ''' Stores information about a renumbering operation
    ''' </summary>
    Public Class ResourcesRenumberedEventArgs
        Inherits EventArgs
        Private m_ResourceInfos As List(Of ResourceIndexChangeEventArgs)

        ''' <summary>
        ''' The type of the resources affected by the renumbering
        ''' </summary>
        Public ReadOnly Property ResourceType As Type
            Get
                ' Only the first entry is inspected. An empty list, or a first entry without a
                ' resource, gives Nothing.
                If (m_ResourceInfos.Count <= 0) Then
                    Return Nothing
                End If

                Dim firstResource As ResourceUsageInfo = m_ResourceInfos(0).Resource
                If (firstResource Is Nothing) Then
                    Return Nothing
                End If

                Return firstResource.GetType()
            End Get
        End Property

        ''' <summary>
        ''' Gets the affected resources information
        ''' </summary>
        Public ReadOnly Property ResourceInfos As List(Of ResourceIndexChangeEventArgs)
            Get
                Return m_ResourceInfos
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of ResourcesRenumberedEventArgs
        ''' </summary>
        Public Sub New(ByVal values As List(Of ResourceIndexChangeEventArgs))
            ' The list is kept by reference, so later changes the caller makes to it show through
            ' ResourceInfos.
            Me.m_ResourceInfos = values
        End Sub
    End Class
End Namespace
