' Holds the menu state for one port display name, created and then updated in place by
' PortVisibilityManager as it walks the selected blocks' ports.
Imports System.Windows.Forms

Namespace Utils
Public Class PortVisibilityMappedValues
    'Properties used to set the Menu's item checkState
    Public Property Checked As CheckState
        Get
            Return Me.m_Checked
        End Get
        Set(ByVal value As CheckState)
            ' Becomes Indeterminate when the selected blocks disagree on that port's visibility.
            If Me.m_Checked <> value Then
                Me.m_Checked = value
            End If
        End Set
    End Property
    Private m_Checked As CheckState

    Public Property MenuEnable As Boolean
        Get
            Return Me.m_MenuEnable
        End Get
        Set(ByVal value As Boolean)
            ' The manager only moves this from False to True, so one same-named port that need not
            ' be connected and has no external connections enables the item.
            If Me.m_MenuEnable <> value Then
                Me.m_MenuEnable = value
            End If
        End Set
    End Property
    Private m_MenuEnable As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal checked As CheckState, ByVal menuEnable As Boolean)
        Me.m_Checked = checked
        Me.m_MenuEnable = menuEnable
    End Sub

End Class
End Namespace
