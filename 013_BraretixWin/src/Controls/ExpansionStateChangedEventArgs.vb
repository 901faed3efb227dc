Option Explicit On
Option Strict On

Namespace Controls
    ''' <summary>
    ''' Provides data for the <see cref="LabeledGroupPanel.ExpansionStateChanged"/> event
    ''' </summary>
    Public Class ExpansionStateChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Both values are fixed at construction and cannot be changed by handlers.
        ''' </summary>
        Private m_OldState As ExpansionState
        Private m_NewState As ExpansionState

#Region " Public Properties "
        ''' <summary>
        ''' Gets the old <see cref="ExpansionState"/> before <see cref="LabeledGroupPanel.ExpansionStateChanged"/> event was raised
        ''' </summary>
        Public ReadOnly Property OldState As ExpansionState
            Get
                Return Me.m_OldState
            End Get
        End Property

        ''' <summary>
        ''' Gets the new <see cref="ExpansionState"/> before <see cref="LabeledGroupPanel.ExpansionStateChanged"/> event was raised
        ''' </summary>
        Public ReadOnly Property NewState As ExpansionState
            Get
                Return Me.m_NewState
            End Get
        End Property
#End Region

#Region " Public Constructor "
        ''' <summary>
        ''' Initializes a new instance of ExpansionStateChangedEventArgs class
        ''' </summary>
        ''' <param name="oldState">The Old Expansion State</param>
        ''' <param name="newState">The New Expansion State</param>
        Public Sub New(ByVal oldState As ExpansionState, ByVal newState As ExpansionState)
            ' LabeledGroupPanel builds this only after mapping both indicators to states and
            ' finding them different, so a move between NoExpander and Expanded never produces
            ' one.
            Me.m_OldState = oldState
            Me.m_NewState = newState
        End Sub
#End Region

    End Class
End Namespace
