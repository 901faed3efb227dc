' Radio button whose Checked state can be frozen. Turning read-only on saves AutoCheck and then
' disables it. Any change that still occurs is undone in OnCheckedChanged without raising the
' event.
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace Controls
    Public Class RadioButton
        Inherits System.Windows.Forms.RadioButton
        Private m_ReadOnly As Boolean = False
        Private m_Locked As Boolean
        ''' <summary>
        ''' AutoCheck value saved when read-only turns on and restored when it turns off.
        ''' </summary>
        Private m_AutoCheck As Boolean = True
        ''' <summary>
        ''' Determines wether the Checked property can be changed on this RadioButton.
        ''' </summary>
        ''' <value><c>True</c> if thi state cannot be changed; otherwise, <c>False</c>.</value>
        ''' <remarks></remarks>
        <Category("Braretix")> _
        <Description("Controls whether the Checked state can be changed or not.")> _
        <DefaultValue(False)> _
        Public Property [ReadOnly]() As Boolean
            Get
                Return m_ReadOnly
            End Get
            Set(value As Boolean)
                ' Only an actual transition acts, so setting True twice cannot overwrite the saved
                ' value with False.
                If value AndAlso Not m_ReadOnly Then
                    m_AutoCheck = AutoCheck
                    AutoCheck = False
                ElseIf Not value AndAlso m_ReadOnly Then
                    AutoCheck = m_AutoCheck
                End If
                m_ReadOnly = value
            End Set
        End Property

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            If m_Locked Then Return
            If Not m_ReadOnly Then
                MyBase.OnCheckedChanged(e)
            Else
                ' Setting Checked re-enters this method, and the flag makes that nested call
                ' return at once.
                m_Locked = True
                Checked = Not Checked
                m_Locked = False
            End If
        End Sub

    End Class

End Namespace
