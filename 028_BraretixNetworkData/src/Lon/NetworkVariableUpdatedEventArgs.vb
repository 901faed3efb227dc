' Carries a network variable together with the decoded value and raw bytes captured when its
' change was reported, for NetworkVariableUpdated subscribers.
Namespace Lon

Public Class NetworkVariableUpdatedEventArgs
    Inherits EventArgs

    Private m_NetworkVariable As NetworkVariable
    Private m_Value As Object
    Private m_RawValue As Byte()

    Public ReadOnly Property NetworkVariable() As NetworkVariable
        Get
            Return m_NetworkVariable
        End Get
    End Property

    Public ReadOnly Property RawValue() As Byte()
        Get
            Return m_RawValue
        End Get
    End Property

    Public ReadOnly Property Value() As Object
        Get
            Return m_Value
        End Get
    End Property

    ''' <summary>
    ''' The byte array is stored by reference, so later changes to that array show through RawValue.
    ''' </summary>
    Public Sub New(ByVal networkVariable As NetworkVariable, ByVal value As Object, ByVal rawValue As Byte())
        m_NetworkVariable = networkVariable
        m_Value = value
        m_RawValue = rawValue
    End Sub

End Class

End Namespace
