Namespace Lon.AX.Protocol

''' <summary>
''' Represents a class that contains information about a AX device network variable.
''' </summary>
Public Class NetworkVariableInfo

    ''' <summary>
    ''' Type and selector are set only by the constructor and never change afterwards.
    ''' </summary>
    Private m_Selector As Integer
    Private m_Type As TypeFormatInfo

    ''' <summary>
    ''' Gets the NV selector.
    ''' </summary>
    Public ReadOnly Property Selector As Integer
        Get
            Return m_Selector
        End Get
    End Property

    ''' <summary>
    ''' Gets the NV type.
    ''' </summary>
    Public ReadOnly Property Type As TypeFormatInfo
        Get
            Return m_Type
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="NetworkVariableInfo"/> class by using a specific type and selector.
    ''' </summary>
    ''' <param name="type">The type of the NV.</param>
    ''' <param name="selector">The selector of the NV.</param>
    Public Sub New(type As TypeFormatInfo, selector As Integer)
        m_Type = type
        m_Selector = selector
    End Sub

End Class
End Namespace
