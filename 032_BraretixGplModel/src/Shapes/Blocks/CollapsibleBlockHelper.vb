' Decides whether a block may be shown collapsed, keeps its Collapsed property in line with port
' usage, and picks the port and caption a collapsed block shows. A port counts as used when it is
' connected or must be connected, and collapsing is allowed with at most one used port. The setter
' refuses to collapse when that rule fails, and the LinkCreated and PortsChanged handlers clear
' the flag when the rule breaks later.
Namespace Shapes.Blocks
Public Class CollapsibleBlockHelper
    ''' <summary>
    ''' The state lives in the block's own property set under the key "Collapsed", not in this
    ''' helper.
    ''' </summary>
    Public ReadOnly Property CollapsedProperty() As BooleanProperty
        Get
            Return DirectCast(m_Block.Properties.Item("Collapsed"), BooleanProperty)
        End Get
    End Property

    Public Property Collapsed() As Boolean
        Get
            Return CollapsedProperty.Value
        End Get
        Set(ByVal Value As Boolean)
            ' Only setting True is checked, so the event handlers below can always clear the flag
            ' without this exception.
            If Value AndAlso Not CanCollapse() Then
                Throw New InvalidOperationException("The block cannot collapse since more than one port is currently linked and/or required to be connected.")
            End If
            CollapsedProperty.Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below subscribe to this block's events.
    ''' </summary>
    Private WithEvents m_Block As Block

    Public Sub New(ByVal block As Block)
        m_Block = block
    End Sub

    Public Overridable Function CanCollapse() As Boolean
        ' Counts used ports on both sides. For example, one connected input plus one required but
        ' unlinked output gives 2, so the block cannot collapse, while 0 or 1 allows it.
        Dim CanBeCollapsed As Integer

        For Each input As IInputPort In m_Block.InputPorts
            If input.IsConnected OrElse input.MustBeConnected Then
                CanBeCollapsed = CanBeCollapsed + 1
            End If
        Next

        For Each output As IOutputPort In m_Block.OutputPorts
            If output.IsConnected OrElse output.MustBeConnected Then
                CanBeCollapsed = CanBeCollapsed + 1
            End If
        Next

        Return CanBeCollapsed <= 1
    End Function

    Public Overridable Function GetCollapsedPort() As IPort
        If Not Collapsed Then
            Return Nothing
        End If

        ' Fallback when no port is used: the first visible input, or the first visible output if
        ' no input is visible.
        Dim visiblePort As IPort = Nothing

        ' Inputs are searched before outputs, and a used port returns at once, so a used output
        ' still wins over a visible input met earlier.
        For Each input As IInputPort In m_Block.InputPorts
            If input.IsConnected OrElse input.MustBeConnected Then
                Return input
            ElseIf visiblePort Is Nothing AndAlso input.Visible Then
                visiblePort = input
            End If
        Next

        For Each output As IOutputPort In m_Block.OutputPorts
            If output.IsConnected OrElse output.MustBeConnected Then
                Return output
            ElseIf visiblePort Is Nothing AndAlso output.Visible Then
                visiblePort = output
            End If
        Next

        Return visiblePort
    End Function

    Public Overridable Function GetCollapsedPortText() As String
        Dim port As IPort = GetCollapsedPort()

        If port Is Nothing Then
            Return String.Empty
        ElseIf String.Equals(port.Name, "output", StringComparison.InvariantCultureIgnoreCase) OrElse String.Equals(port.Name, "input", StringComparison.InvariantCultureIgnoreCase) Then
            Return m_Block.Name & " (" & Braretix.Shared.Tools.TextTools.SummarizeName(m_Block.ProgrammaticName) & ") "
        Else
            Return m_Block.Name & " (" & Braretix.Shared.Tools.TextTools.SummarizeName(m_Block.ProgrammaticName) & "): " & port.DisplayName
        End If
    End Function

    Private Sub OnBlockLinkCreated(ByVal sender As Object, ByVal e As LinkCreatedEventArgs) Handles m_Block.LinkCreated
        ' Skipped when there is no project or while it changes device platform, so collapsed
        ' blocks keep their state through that change.
        If m_Block.Project IsNot Nothing AndAlso Not m_Block.Project.ChangingDevicePlatform Then
            If Collapsed AndAlso Not CanCollapse() Then
                Collapsed = False
            End If
        End If
    End Sub

    Private Sub OnBlockPortsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Block.PortsChanged
        If m_Block.Project IsNot Nothing AndAlso Not m_Block.Project.ChangingDevicePlatform Then
            If Collapsed AndAlso Not CanCollapse() Then
                Collapsed = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only when both sides have a visible port and neither side has a used visible port; each
    ''' comparison with a MustVisible flag is false exactly when that side has one.
    ''' </summary>
    Public Function CanChooseDirection() As Boolean
        Dim portAvailibility As PortAvailability = GetPortAvailabilities()

        Dim isOutputVisible = CBool(portAvailibility.HasFlag(PortAvailability.OutputVisible))
        Dim isInputVisible = CBool(portAvailibility.HasFlag(PortAvailability.InputVisible))

        If isInputVisible AndAlso isOutputVisible AndAlso (isOutputVisible <> portAvailibility.HasFlag(PortAvailability.OutputMustVisible)) AndAlso (isInputVisible <> portAvailibility.HasFlag(PortAvailability.InputMustVisible)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike CanCollapse, a used port counts here only if it is visible.
    ''' </summary>
    Private Function GetPortAvailabilities() As PortAvailability
        Dim availabilities As PortAvailability = PortAvailability.None

        For Each portInput As IInputPort In m_Block.InputPorts
            If portInput.Visible Then
                availabilities = availabilities Or PortAvailability.InputVisible

                If portInput.IsConnected OrElse portInput.MustBeConnected Then
                    availabilities = availabilities Or PortAvailability.InputMustVisible
                End If
            End If
        Next

        For Each portOutput As IOutputPort In m_Block.OutputPorts
            If portOutput.Visible Then
                availabilities = availabilities Or PortAvailability.OutputVisible

                If portOutput.IsConnected OrElse portOutput.MustBeConnected Then
                    availabilities = availabilities Or PortAvailability.OutputMustVisible
                End If
            End If
        Next

        Return availabilities
    End Function

#Region "enumeration"
    ''' <summary>
    ''' Flags combine; a connected visible input plus a visible output gives 1 Or 4 Or 2 = 7.
    ''' </summary>
    <Flags>
    Private Enum PortAvailability
        None = 0
        InputVisible = 1
        OutputVisible = 2
        InputMustVisible = 4
        OutputMustVisible = 8
    End Enum
#End Region
End Class
End Namespace
