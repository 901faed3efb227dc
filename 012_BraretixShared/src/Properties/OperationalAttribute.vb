Namespace Properties

    ''' <summary>
    ''' Marks the property as operational or not.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class OperationalAttribute
        Inherits Attribute
        Implements IBooleanAttribute

        Private m_Operational As Boolean
        Public ReadOnly Property Operational() As Boolean
            Get
                Return m_Operational
            End Get
        End Property

        ''' <summary>
        ''' Used when the one-argument constructor builds a non-operational marker.
        ''' </summary>
        Private m_NonOperationalState As PropertyOperationState = PropertyOperationState.CurrentlyUnused
        Public ReadOnly Property OperationState() As PropertyOperationState
            Get
                ' An operational marker always reports Normal, even if a nonOperationalState was
                ' passed.
                If Operational Then
                    Return PropertyOperationState.Normal
                Else
                    Return m_NonOperationalState
                End If
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="operational">Indicates if the property is operational or not.</param>
        Public Sub New(ByVal operational As Boolean)
            m_Operational = operational
        End Sub

        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="operational">Indicates if the property is operational or not.</param>
        ''' <param name="nonOperationalState">The state when the property is not operational.</param>
        Public Sub New(ByVal operational As Boolean, ByVal nonOperationalState As PropertyOperationState)
            m_Operational = operational
            m_NonOperationalState = nonOperationalState
        End Sub

#Region "IBooleanAttribute Implementation"

        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                ' True when operational, or when non-operational with state Unavailable.
                ' New(False) gives CurrentlyUnused and so False; New(False, Unavailable) gives
                ' True.
                If Not Operational AndAlso OperationState <> PropertyOperationState.Unavailable Then
                    Return False
                End If
                Return True
            End Get
        End Property

#End Region

    End Class

End Namespace
