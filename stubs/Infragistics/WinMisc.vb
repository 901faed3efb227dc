' Stand-in for Infragistics.Win.Misc (the commercial Infragistics panels, labels, buttons, group
' boxes, popup containers and layout managers): the called members only, on Windows Forms controls.
Imports System.ComponentModel

Namespace Infragistics.Win.Misc

    Public Enum GroupBoxViewStyle
        [Default]
        Office2000
        OfficeXP
        Office2003
        VisualStudio2005
        Office2007
        XP
        Vista
    End Enum
    Public Enum GroupBoxBorderStyle
        [Default]
        None
        Rectangular3D
        RectangularInset
        RectangularSolid
        Rounded4
        Rounded4Thick
        HeaderSolid
        HeaderDouble
        HeaderDoubleSolid
    End Enum
    Public Enum GroupBoxHeaderPosition
        [Default]
        TopInsideBorder
        TopOnBorder
        TopOutsideBorder
        LeftInsideBorder
        LeftOnBorder
    End Enum
    Public Enum UltraDropDownButtonStyle
        [Default]
        Segmented
        DropDownOnly
    End Enum

    ''' <summary>The client area of an UltraPanel: where its controls go.</summary>
    Public Class UltraPanelClientAreaUnsafe
        Inherits Panel
    End Class

    ''' <summary>A panel whose controls stand in its ClientArea.</summary>
    Public Class UltraPanel
        Inherits Panel
        Public Sub New()
            ClientArea = New UltraPanelClientAreaUnsafe() With {.Dock = DockStyle.Fill}
            Controls.Add(ClientArea)
        End Sub
        Public ReadOnly Property ClientArea As UltraPanelClientAreaUnsafe
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Shadows Property BorderStyle As UIElementBorderStyle
        Public Property AutoScroll As Boolean
            Get
                Return ClientArea.AutoScroll
            End Get
            Set(value As Boolean)
                ClientArea.AutoScroll = value
            End Set
        End Property
        Public Property ScrollBarLook As Object
        Public Event MouseEnterClient As EventHandler
        Public Event MouseLeaveClient As EventHandler
        Public Event MouseDownClient As MouseEventHandler
        Public Event MouseUpClient As MouseEventHandler
        ''' <summary>The client area takes the panel's size at once (also while layout is suspended), so children anchored right keep their places.</summary>
        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            If ClientArea IsNot Nothing Then ClientArea.Size = ClientSize
            MyBase.OnSizeChanged(e)
        End Sub
        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If e.Control Is ClientArea Then
                AddHandler ClientArea.MouseEnter, Sub(s, a) RaiseEvent MouseEnterClient(Me, a)
                AddHandler ClientArea.MouseLeave, Sub(s, a) RaiseEvent MouseLeaveClient(Me, a)
                AddHandler ClientArea.MouseDown, Sub(s, a) RaiseEvent MouseDownClient(Me, a)
                AddHandler ClientArea.MouseUp, Sub(s, a) RaiseEvent MouseUpClient(Me, a)
            End If
        End Sub
    End Class

    ''' <summary>A label with an appearance.</summary>
    Public Class UltraLabel
        Inherits Label
        Private m_Appearance As AppearanceBase = New Appearance()
        Public Property Appearance As AppearanceBase
            Get
                Return m_Appearance
            End Get
            Set(value As AppearanceBase)
                m_Appearance = value
                ApplyAppearance()
            End Set
        End Property
        Public Property HotTrackAppearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        Public Property WrapText As Boolean = True
        Public Shadows Property BorderStyle As UIElementBorderStyle
        Public Property ImageSize As Size
        Public Property UseMnemonic2 As Boolean
        ''' <summary>The space around the text, as width (left and right) and height (top and bottom).</summary>
        Public Shadows Property Padding As Size
            Get
                Return New Size(MyBase.Padding.Left, MyBase.Padding.Top)
            End Get
            Set(value As Size)
                MyBase.Padding = New Padding(value.Width, value.Height, value.Width, value.Height)
            End Set
        End Property
        Private Sub ApplyAppearance()
            Dim a = TryCast(m_Appearance, Appearance)
            If a Is Nothing Then Return
            a.ApplyTo(Me)
            If TypeOf a.Image Is Image Then Image = DirectCast(a.Image, Image)
            Select Case a.TextHAlign
                Case HAlign.Center : TextAlign = ContentAlignment.MiddleCenter
                Case HAlign.Right : TextAlign = ContentAlignment.MiddleRight
            End Select
        End Sub
        Protected Overrides Sub OnCreateControl()
            ApplyAppearance()
            MyBase.OnCreateControl()
        End Sub
    End Class

    ''' <summary>A button with an appearance.</summary>
    Public Class UltraButton
        Inherits Button
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property HotTrackAppearance As AppearanceBase = New Appearance()
        Public Property PressedAppearance As AppearanceBase = New Appearance()
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property ShowFocusRect As Boolean = True
        Public Property ShowOutline As Boolean = True
        Public Property UseAppStyling As Boolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ImageSize As Size
        Public Property WrapText As Boolean
        Public Property AcceptsFocus As Boolean = True
        Protected Overrides Sub OnCreateControl()
            If TypeOf Appearance.Image Is Image AndAlso Image Is Nothing Then Image = DirectCast(Appearance.Image, Image)
            MyBase.OnCreateControl()
        End Sub
    End Class

    ''' <summary>A button that drops down a control or menu (its PopupItem).</summary>
    Public Class UltraDropDownButton
        Inherits UltraButton
        Public Property PopupItem As Object
        Public Property Style As UltraDropDownButtonStyle
        Public Event DroppingDown As CancelEventHandler
        Public Event ClosedUp As EventHandler
        ''' <summary>
        ''' This stub drops down on a click anywhere on the button and ignores Style, so Click and
        ''' the drop-down always come together. In the Infragistics Segmented style, only the arrow
        ''' part drops down, and the rest of the button just clicks.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            Dim args As New CancelEventArgs()
            RaiseEvent DroppingDown(Me, args)
            If args.Cancel Then Return
            Dim popup = TryCast(PopupItem, UltraPopupControlContainer)
            If popup IsNot Nothing Then
                popup.Show(Me, PointToScreen(New Point(0, Height)))
            ElseIf TypeOf PopupItem Is ContextMenuStrip Then
                DirectCast(PopupItem, ContextMenuStrip).Show(Me, New Point(0, Height))
            End If
        End Sub
    End Class

    ''' <summary>A group box with an appearance.</summary>
    Public Class UltraGroupBox
        Inherits GroupBox
        Public Property ViewStyle As GroupBoxViewStyle
        Public Shadows Property BorderStyle As GroupBoxBorderStyle
        Public Property HeaderPosition As GroupBoxHeaderPosition
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ContentAreaAppearance As AppearanceBase = New Appearance()
        Public Property HeaderAppearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        ''' <summary>
        ''' Setting Expanded to False collapses nothing in this stub: the content stays shown at
        ''' full size and no indicator is drawn. Infragistics hides the content area and shrinks the
        ''' group box to its header.
        ''' </summary>
        Public Property Expanded As Boolean = True
        Public Property ExpansionIndicator As Integer
        Public Property SupportThemes As Boolean
        Public Property CaptionAlignment As Integer
        Public ReadOnly Property ContentPadding As New GroupBoxContentPadding()
    End Class

    ' The designer's BeginInit/EndInit of the group box.
    Partial Public Class UltraGroupBox
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Shows a control as a popup.</summary>
    Public Class UltraPopupControlContainer
        Inherits Component
        Private m_Drop As ToolStripDropDown
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public Property PopupControl As Control
        Public Event Opening As CancelEventHandler
        Public Event Opened As EventHandler
        Public Event Closed As EventHandler
        Public ReadOnly Property IsDisplayed As Boolean
            Get
                Return m_Drop IsNot Nothing AndAlso m_Drop.Visible
            End Get
        End Property
        Public Sub Show()
            Show(Nothing, Control.MousePosition)
        End Sub
        Public Sub Show(owner As Control)
            Show(owner, owner.PointToScreen(New Point(0, owner.Height)))
        End Sub
        Public Sub Show(owner As Control, location As Point)
            If PopupControl Is Nothing Then Return
            Dim e As New CancelEventArgs()
            RaiseEvent Opening(Me, e)
            If e.Cancel Then Return
            m_Drop = New ToolStripDropDown() With {.Padding = Padding.Empty}
            Dim host As New ToolStripControlHost(PopupControl) With {.AutoSize = False, .Size = PopupControl.Size}
            m_Drop.Items.Add(host)
            AddHandler m_Drop.Closed, Sub()
                                          m_Drop.Items.Clear()
                                          RaiseEvent Closed(Me, EventArgs.Empty)
                                      End Sub
            m_Drop.Show(location)
            RaiseEvent Opened(Me, EventArgs.Empty)
        End Sub
        Public Sub Close()
            If m_Drop IsNot Nothing Then m_Drop.Close()
        End Sub
    End Class

    ''' <summary>Lays out the controls of its container (a flow of the controls, in order).</summary>
    Public Class UltraGridBagLayoutManager
        Inherits Component
        Implements ISupportInitialize
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        ''' <summary>
        ''' Setting ContainerControl here arranges nothing, and BeginInit and EndInit are empty, so
        ''' the container's controls keep the places the designer gave them. The Infragistics
        ''' manager lays those controls out in a grid.
        ''' </summary>
        Public Property ContainerControl As Control
        Public Property ExpandToFitHeight As Boolean
        Public Property ExpandToFitWidth As Boolean
        Public Property AllowMoving As Infragistics.Win.Layout.GridBagLayoutAllowMoving
        Public Property HorizontalGap As Integer
        Public Property VerticalGap As Integer
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraFlowLayoutManager
        Inherits Component
        Implements ISupportInitialize
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        ''' <summary>
        ''' As with the grid-bag manager above, this stub never moves the container's controls,
        ''' whatever the Orientation, gaps or WrapItems. The Infragistics flow layout manager
        ''' arranges them in a row or column.
        ''' </summary>
        Public Property ContainerControl As Control
        Public Property HorizontalGap As Integer
        Public Property VerticalGap As Integer
        Public Property Orientation As Orientation
        Public Property WrapItems As Boolean
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.Misc
    Public Class GroupBoxContentPadding
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer
        Public Overrides Function ToString() As String
            Return String.Format("{0}, {1}, {2}, {3}", Left, Top, Right, Bottom)
        End Function
    End Class
End Namespace
