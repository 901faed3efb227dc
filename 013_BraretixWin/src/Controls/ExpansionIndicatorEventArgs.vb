Option Explicit On
Option Strict On

Namespace Controls
    ''' <summary>
    ''' Provides data for the <see cref="GroupLabelHeader.ExpansionIndicatorChanged"/> event
    ''' </summary>
    Public Class ExpansionIndicatorEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Both values are fixed at construction and the class exposes no setters, so every handler
        ''' sees the same indicator pair.
        ''' </summary>
        Private m_OldIndicator As ExpansionIndicator
        Private m_NewIndicator As ExpansionIndicator

#Region " Public Properties "
        ''' <summary>
        ''' Gets the old <see cref="ExpansionIndicator"/> before <see cref="GroupLabelHeader.ExpansionIndicatorChanged"/> event was raised
        ''' </summary>
        Public ReadOnly Property OldIndicator As ExpansionIndicator
            Get
                Return Me.m_OldIndicator
            End Get
        End Property

        ''' <summary>
        ''' Gets the new <see cref="ExpansionIndicator"/> before <see cref="GroupLabelHeader.ExpansionIndicatorChanged"/> event was raised
        ''' </summary>
        Public ReadOnly Property NewIndicator As ExpansionIndicator
            Get
                Return Me.m_NewIndicator
            End Get
        End Property
#End Region

#Region " Public Constructor "
        ''' <summary>
        ''' Initializes a new instance of ExpansionIndicatorEventArgs class
        ''' </summary>
        ''' <param name="oldIndicator">The old Expansion Indicator</param>
        ''' <param name="newIndicator">The new Expansion Indicator</param>
        Public Sub New(ByVal oldIndicator As ExpansionIndicator, ByVal newIndicator As ExpansionIndicator)
            ' GroupLabelHeader raises its event only when the indicator actually changes, so from
            ' that source these two values always differ.
            Me.m_OldIndicator = oldIndicator
            Me.m_NewIndicator = newIndicator
        End Sub
#End Region

    End Class
End Namespace
