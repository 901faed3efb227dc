Namespace Platforms

''' <summary>
''' Class Range to represent a range between two floats.
''' </summary>
Public Class Range

    ''' <summary>
    ''' Both bounds start at 0.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Values are stored as given; nothing keeps MinValue at or below MaxValue, so (5, 2) is
    ''' accepted.
    ''' </summary>
    Public Sub New(minValue As Single, maxValue As Single)
        m_MinValue = minValue
        m_MaxValue = maxValue
    End Sub

    Private m_MinValue As Single
    ''' <summary>
    ''' Gets or sets the min value of the range.
    ''' </summary>
    Public Property MinValue As Single
        Get
            Return m_MinValue
        End Get
        Set(value As Single)
            m_MinValue = value
        End Set
    End Property

    Private m_MaxValue As Single
    ''' <summary>
    ''' Gets or sets the max value of the range.
    ''' </summary>
    Public Property MaxValue As Single
        Get
            Return m_MaxValue
        End Get
        Set(value As Single)
            m_MaxValue = value
        End Set
    End Property
End Class
End Namespace
