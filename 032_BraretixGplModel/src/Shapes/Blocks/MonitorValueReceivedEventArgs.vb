' Carries one single-precision value and its ready-made display text to event handlers. Both are
' fixed by the constructor and exposed read-only.
Imports System.ComponentModel

Namespace Shapes.Blocks
Public Class MonitorValueReceivedEventArgs
    Inherits EventArgs

    Private m_Value As Single
    Private m_FormattedValue As String

    Public ReadOnly Property Value As Single
        Get
            Return Me.m_Value
        End Get
    End Property

    Public ReadOnly Property FormattedValue As String
        Get
            Return Me.m_FormattedValue
        End Get
    End Property

    Public Sub New(ByVal value As Single, ByVal formattedValue As String)
        Me.m_Value = value
        Me.m_FormattedValue = formattedValue
    End Sub
End Class

End Namespace
