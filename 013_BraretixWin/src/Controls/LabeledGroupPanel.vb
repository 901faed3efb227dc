Option Explicit On
Option Strict On

Namespace Controls
    ''' <summary>
    ''' Encapsulates a group panel with a label indicator
    ''' </summary>
    Public Class LabeledGroupPanel
        Inherits Panel

#Region " Private Declarations "
        ''' <summary>
        ''' Created with the panel and never replaced; the Header property exposes it so callers can
        ''' set its properties directly.
        ''' </summary>
        Private WithEvents m_Header As New GroupLabelHeader
        Private m_BodyContainer As Control
#End Region

#Region " Public Delegates "
        ''' <summary>
        ''' Represents the method that handles the <see cref="ExpansionStateChanged"/> event.
        ''' </summary>
        Public Delegate Sub ExpansionStateChangedEventHandler(ByVal sender As Object, ByVal e As ExpansionStateChangedEventArgs)
#End Region

#Region " Public Event "
        ''' <summary>
        ''' Occurs when the header <see cref="ExpansionIndicator"/> is clicked. 
        ''' </summary>
        Public Event ExpansionStateChanged As ExpansionStateChangedEventHandler
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Gets the <see cref="GroupLabelHeader"/> object contained in this group panel.
        ''' </summary>
        Public ReadOnly Property Header As GroupLabelHeader
            Get
                Return Me.m_Header
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the body conatainer control
        ''' </summary>
        ''' <value>The BodyContainer.</value>
        Public Property BodyContainer As Control
            Get
                Return Me.m_BodyContainer
            End Get
            Set(ByVal value As Control)
                ' Reference comparison; assigning the same control again does nothing.
                If Not Me.m_BodyContainer Is value Then
                    Dim previousContainer = Me.m_BodyContainer
                    Me.m_BodyContainer = value
                    OnBodyConatinerChanged(previousContainer, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the <see cref="ExpansionState"/> to denote whether
        ''' this object is expanded or collapsed.
        ''' </summary>
        Public Property ExpansionState() As ExpansionState
            Get
                ' NoExpander maps to Expanded, so a header without an indicator reports Expanded.
                Return GetExpansionStateFromExpansionIndicator(Me.m_Header.ExpansionIndicator)
            End Get
            Set(ByVal value As ExpansionState)
                ' This always yields Expanded or Collapsed, never NoExpander; the header raises
                ' its change event, and the body is updated, only if the indicator actually
                ' differs.
                Me.m_Header.ExpansionIndicator = GetExpansionIndicatorFromExpansionState(value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the expanded image of this object  
        ''' </summary>
        Public Property ExpansionIndicatorExpandedImage() As Image
            Get
                Return Me.Header.ExpansionIndicatorExpandedImage
            End Get
            Set(ByVal value As Image)
                Me.Header.ExpansionIndicatorExpandedImage = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the collapsed image of this object 
        ''' </summary>
        Public Property ExpansionIndicatorCollapsedImage() As Image
            Get
                Return Me.Header.ExpansionIndicatorCollapsedImage
            End Get
            Set(ByVal value As Image)
                Me.Header.ExpansionIndicatorCollapsedImage = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the offset for the tools panel from right.
        ''' </summary>
        ''' <Remarks>
        ''' The tools will always be right aligned.
        ''' Hence there is no offset required for left.
        ''' </Remarks>
        Public Property ToolsRightOffset As Integer
            Get
                Return Me.Header.ToolsRightOffset
            End Get
            Set(ByVal value As Integer)
                Me.Header.ToolsRightOffset = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the label text for the header.
        ''' </summary>
        Public Property LabelText() As String
            Get
                Return Me.Header.LabelText
            End Get
            Set(ByVal value As String)
                Me.Header.LabelText = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets label font for the header.
        ''' </summary>
        Public Property LabelFont() As Font
            Get
                Return Me.Header.LabelFont
            End Get
            Set(ByVal value As Font)
                Me.Header.LabelFont = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets label normal back color for the header
        ''' </summary>
        Public Property LabelBackColor() As Color
            Get
                Return Me.Header.NormalBackColor
            End Get
            Set(ByVal value As Color)
                Me.Header.NormalBackColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets label hot track back color
        ''' </summary>
        Public Property LabelHotTrackBackColor() As Color
            Get
                Return Me.Header.HotTrackBackColor
            End Get
            Set(ByVal value As Color)
                Me.Header.HotTrackBackColor = value
            End Set
        End Property
#End Region

#Region " Public Constructor "
        ''' <summary>
        ''' Initializes a new instance of the <see cref="LabeledGroupPanel"/> class.
        ''' </summary>
        Public Sub New()
            'Set the Header's auto size and docking properties
            Me.m_Header.AutoSize = True
            Me.m_Header.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.m_Header.Dock = DockStyle.Top
            ' The header is docked top; a body container added later is docked Fill below it.
            Me.Controls.Add(Me.m_Header)
        End Sub
#End Region

#Region " Header Event Handlers "
        ''' <summary>
        ''' Handles Label Header's mouse up to support clicking really.
        ''' </summary>
        Protected Overridable Sub OnHeaderMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_Header.MouseUp
            ' Only the left button toggles, and only while the indicator is shown; NoExpander is
            ' left unchanged.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If Me.m_Header.ShowExpansionIndicator Then
                    Select Case Me.m_Header.ExpansionIndicator
                        Case ExpansionIndicator.Expanded
                            Me.m_Header.ExpansionIndicator = ExpansionIndicator.Collapsed
                        Case ExpansionIndicator.Collapsed
                            Me.m_Header.ExpansionIndicator = ExpansionIndicator.Expanded
                    End Select
                End If
            End If
            ' Called after any mouse button is released, whether or not anything toggled.
            Me.Focus()
        End Sub

        ''' <summary>
        ''' Handles <see cref="GroupLabelHeader.ExpansionIndicatorChanged"/> event raised by the object's
        ''' header. Raises the <see cref="ExpansionStateChanged"/> event.
        ''' </summary>
        Protected Overridable Sub OnHeaderExpansionIndicatorChanged(ByVal sender As Object, ByVal e As ExpansionIndicatorEventArgs) Handles m_Header.ExpansionIndicatorChanged
            'Show/hide the body as per expansion state.
            If Not Me.m_BodyContainer Is Nothing Then
                ' The body is hidden only when Collapsed; NoExpander keeps it visible.
                Me.m_BodyContainer.Visible = (Me.ExpansionState = ExpansionState.Expanded)
            End If

            Dim oldExpansionState = GetExpansionStateFromExpansionIndicator(e.OldIndicator)
            Dim newExpansionState = GetExpansionStateFromExpansionIndicator(e.NewIndicator)
            ' Moving between NoExpander and Expanded changes the indicator but not the state, so
            ' body visibility is reapplied without raising ExpansionStateChanged.
            If oldExpansionState <> newExpansionState Then
                OnExpansionStateChanged(oldExpansionState, newExpansionState)
            End If
        End Sub
#End Region

#Region " Protected Methods "
        ''' <summary>
        ''' Handles set/change in body container.
        ''' Removes the previous body container and adds the new one if needed.
        ''' </summary>
        ''' <param name="oldContainer">Old Container.</param>
        ''' <param name="newContainer">New Container.</param>
        Protected Overridable Sub OnBodyConatinerChanged(ByVal oldContainer As Control, ByVal newContainer As Control)
            ' The old container is removed only if it is still parented here; a control already
            ' moved elsewhere is left alone.
            If Not oldContainer Is Nothing AndAlso (oldContainer.Parent Is Me) Then
                Me.Controls.Remove(oldContainer)
            End If
            ' A container already parented here is not re-docked or re-added. Its visibility is
            ' not set here and only follows the state on the next indicator change.
            If Not newContainer Is Nothing AndAlso Not (newContainer.Parent Is Me) Then
                newContainer.Dock = DockStyle.Fill
                Me.Controls.Add(newContainer)
                ' Sending the header to the back makes it dock first, so it keeps the top strip
                ' and the Fill body takes the space below.
                Me.m_Header.SendToBack()
            End If
        End Sub

        ''' <summary>
        ''' Gets the <see cref="ExpansionState"/> from the appropriate <see cref="ExpansionIndicator"/>
        ''' </summary>
        ''' <param name="indicator">The expansion indicator to use</param>
        Private Function GetExpansionStateFromExpansionIndicator(ByVal indicator As ExpansionIndicator) As ExpansionState
            ' Only Collapsed maps to Collapsed; Expanded and NoExpander both give Expanded.
            If indicator = ExpansionIndicator.Collapsed Then
                Return ExpansionState.Collapsed
            Else
                Return ExpansionState.Expanded
            End If
        End Function

        ''' <summary>
        ''' Gets the <see cref="ExpansionIndicator"/> from the appropriate <see cref="ExpansionState"/>
        ''' </summary>
        ''' <param name="expansionSate">The expansion state  to use</param>
        Private Function GetExpansionIndicatorFromExpansionState(ByVal expansionSate As ExpansionState) As ExpansionIndicator
            ' The reverse mapping never produces NoExpander.
            If expansionSate = ExpansionState.Collapsed Then
                Return ExpansionIndicator.Collapsed
            Else
                Return ExpansionIndicator.Expanded
            End If
        End Function

        ''' <summary>
        ''' Raises the <see cref="ExpansionStateChanged"/> event.
        ''' </summary>
        ''' <param name="oldState">The old expansion state</param>
        ''' <param name="newState">The new expansion state</param>
        Protected Overridable Sub OnExpansionStateChanged(ByVal oldState As ExpansionState, ByVal newState As ExpansionState)
            RaiseEvent ExpansionStateChanged(Me, New ExpansionStateChangedEventArgs(oldState, newState))
        End Sub

#End Region

    End Class
End Namespace
