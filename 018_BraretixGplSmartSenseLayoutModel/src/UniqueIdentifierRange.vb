''' <summary>
''' An inclusive block of consecutive ids from Start to End, where Start never exceeds End. Each
''' setter checks against the other bound's current value. A caller moving a range must therefore
''' change the bounds in an order that never crosses them, as UniqueIdentifierCollection does when
''' growing or shrinking ranges by one.
''' </summary>
Public Class UniqueIdentifierRange

#Region "Public Properties"

    Public Property Start As Integer
        Get
            Return m_Start
        End Get
        Set(value As Integer)
            If (value > [End]) Then
                Throw New ArgumentOutOfRangeException(NameOf(value), "An identifier range cannot start with a value that is higher than its end")
            End If

            m_Start = value
        End Set
    End Property
    Private m_Start As Integer

    Public Property [End] As Integer
        Get
            Return m_End
        End Get
        Set(value As Integer)
            If (value < Start) Then
                Throw New ArgumentOutOfRangeException(NameOf(value), "An identifier range cannot end with a value that is less than its start")
            End If

            m_End = value
        End Set
    End Property
    Private m_End As Integer

    Public ReadOnly Property Count As Integer
        Get
            ' The count is inclusive: [4-6] gives 1 + (6 - 4) = 3, and a single-id range gives 1.
            Return 1 + ([End] - Start)
        End Get
    End Property

#End Region

#Region "Ctors"

    ''' <summary>
    ''' A single-id range has Start equal to End, so no check is needed.
    ''' </summary>
    Public Sub New(id As Integer)
        m_Start = id
        m_End = id
    End Sub

    Public Sub New(start As Integer, [end] As Integer)
        If ([end] < start) Then
            Throw New ArgumentOutOfRangeException(NameOf([end]), "An identifier range cannot end with a value that is less than its start")
        End If

        m_Start = start
        m_End = [end]
    End Sub

#End Region

End Class
