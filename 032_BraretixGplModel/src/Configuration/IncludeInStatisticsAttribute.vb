' Class-level attribute holding two Boolean flags that are fixed at construction and exposed
' read-only.
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration
    ''' <summary>
    ''' Only classes can carry it, and by the AttributeUsage default a class can carry at most one.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class IncludeInStatisticsAttribute
        Inherits Attribute

        Private m_Include As Boolean
        Public ReadOnly Property Include As Boolean
            Get
                Return m_Include
            End Get
        End Property

        Private m_Unlimited As Boolean
        Public ReadOnly Property Unlimited As Boolean
            Get
                Return m_Unlimited
            End Get
        End Property

        ''' <summary>
        ''' Unlimited defaults to False when only the include flag is given.
        ''' </summary>
        Public Sub New(include As Boolean)
            ' Chains to the two-argument constructor, so both fields are assigned in one place.
            Me.New(include, False)
        End Sub
        Public Sub New(include As Boolean, unlimited As Boolean)
            m_Include = include
            m_Unlimited = unlimited
        End Sub
    End Class
End Namespace
