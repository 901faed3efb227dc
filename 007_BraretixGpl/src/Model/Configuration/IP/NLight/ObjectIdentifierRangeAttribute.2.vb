' Attributes placed on fields, at most one of each per field, that record an identifier offset, an
' offset range, or whether poles apply.
Namespace Model.Configuration.IP.NLight

    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public Class ObjectIdentifierOffsetAttribute
        Inherits Attribute

        Private m_Offset As Integer

        Public ReadOnly Property Offset As Integer
            Get
                Return m_Offset
            End Get
        End Property

        Public Sub New(offset As Integer)
            m_Offset = offset
        End Sub
    End Class

    ''' <summary>
    ''' The constructor arguments named minIdentifier and maxIdentifier are stored as MinOffset and
    ''' MaxOffset, in that order.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public Class ObjectIdentifierOffsetRangeAttribute
        Inherits Attribute

        Private m_MinOffset As Integer
        Private m_MaxOffset As Integer

        Public ReadOnly Property MinOffset As Integer
            Get
                Return m_MinOffset
            End Get
        End Property

        Public ReadOnly Property MaxOffset As Integer
            Get
                Return m_MaxOffset
            End Get
        End Property

        Public Sub New(minIdentifier As Integer, maxIdentifier As Integer)
            m_MinOffset = minIdentifier
            m_MaxOffset = maxIdentifier
        End Sub
    End Class

    ''' <summary>
    ''' Carries an explicit Boolean rather than relying on the attribute's presence, so a field can
    ''' be marked as not pole-applicable.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public Class PoleApplicableAttribute
        Inherits Attribute
        Private m_IsPoleApplicable As Boolean

        Public ReadOnly Property IsPoleApplicable As Boolean
            Get
                Return m_IsPoleApplicable
            End Get
        End Property

        Public Sub New(isPoleApplicable As Boolean)
            m_IsPoleApplicable = isPoleApplicable
        End Sub

    End Class

End Namespace
