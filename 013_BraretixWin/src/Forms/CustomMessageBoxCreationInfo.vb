Namespace Forms

    ''' <summary>
    ''' Creation information for a custom message box
    ''' </summary>
    Public MustInherit Class CustomMessageBoxCreationInfo

        Private Const DefaultButtons As Integer = 0

        ''' <summary>
        ''' This value is also the floor for MessageControlMaxWidth. It is in unscaled units, and
        ''' the controls scale it through ScalingHelper.
        ''' </summary>
        Protected Const DefaultMessageControlMaxWidth As Integer = 387

        ''' <summary>
        ''' Create the message control based on the creation info
        ''' </summary>
        Protected MustOverride Function CreateMessageControl(scalingHelper As ScalingHelper) As Control

        ''' <summary>
        ''' Get the control
        ''' </summary>
        Public Function GetMessageControl(scalingHelper As ScalingHelper) As Control
            ' The control is created once and reused. The Disposed handler clears the cache so a
            ' later call builds a fresh control instead of returning a disposed one. While a
            ' control is cached, the scalingHelper passed on later calls is not used.
            If m_Control IsNot Nothing Then
                Return m_Control
            Else

                Dim ctrl = CreateMessageControl(scalingHelper)
                AddHandler ctrl.Disposed, Sub(s, e)
                                              m_Control = Nothing
                                          End Sub
                m_Control = ctrl
                Return ctrl
            End If
        End Function

        ''' <summary>
        ''' The form owner
        ''' </summary>
        Public Property Owner As IWin32Window

        ''' <summary>
        ''' Caption of the message box
        ''' </summary>
        Public Property Caption As String

        ''' <summary>
        ''' Icon of the message box
        ''' </summary>
        Public Property Icon As MessageBoxIcon = MessageBoxIcon.None

        ''' <summary>
        ''' Maximum width of the message control
        ''' </summary>
        Public Property MessageControlMaxWidth As Integer
            Get
                Return m_MessageControlMaxWidth
            End Get
            Set(value As Integer)
                ' Values below the default are raised to it, so the width can only be widened. For
                ' example, setting 200 stores 387.
                m_MessageControlMaxWidth = Math.Max(value, DefaultMessageControlMaxWidth)
            End Set
        End Property

        ''' <summary>
        ''' Buttons to display. There can be only one, two or three buttons.
        ''' </summary>
        Public Property Buttons As CustomMessageBoxButtonInfo()
            Get
                Return m_Buttons
            End Get
            Set(value As CustomMessageBoxButtonInfo())
                ' Nothing falls back to a single OK button. An empty array or more than three
                ' entries throws and leaves the previous buttons in place.
                If value Is Nothing Then
                    value = CustomMessageBoxButtonInfo.From(MessageBoxButtons.OK)
                End If
                If value.Length = 0 Then
                    Throw New ArgumentException("At least one button must be used", NameOf(value))
                End If
                If value.Length > 3 Then
                    Throw New ArgumentException("A maximum of 3 buttons can be used", NameOf(value))
                End If
                m_Buttons = value
            End Set
        End Property

        Private m_MessageControlMaxWidth As Integer = DefaultMessageControlMaxWidth
        Private m_Buttons As CustomMessageBoxButtonInfo() = CustomMessageBoxButtonInfo.From(MessageBoxButtons.OK)
        Private m_Control As Control

        ''' <summary>
        ''' Show the message box
        ''' </summary>
        Public Function Show() As DialogResult
            Return CustomMessageBoxForm.Show(Me)
        End Function
    End Class

End Namespace
