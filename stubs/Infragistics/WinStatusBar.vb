' Stand-in for Infragistics.Win.UltraWinStatusBar (the commercial Infragistics status bar): the
' called members only. The status bar is a StatusStrip showing its panels (text, time or a control).
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinStatusBar

    Public Enum PanelStyle
        [Default]
        Text
        StatusText
        AutoStatusText
        ControlContainer
        Time
        [Date]
        Progress
        Button
        KeyState
        MDIList
        CursorPosition
    End Enum
    Public Enum PanelSizingMode
        [Default]
        Fixed
        Automatic
        Spring
        Adjustable
    End Enum
    Public Enum ViewStyle
        [Default]
        Standard
        Office2003
        Office2007
        VisualStudio2005
        Office2010
    End Enum

    ''' <summary>A panel of the status bar.</summary>
    Public Class UltraStatusPanel
        Inherits KeyedSubObjectBase
        Friend m_Item As ToolStripItem
        Friend m_Bar As UltraStatusBar
        Private m_Text As String
        Private m_Control As Control
        Private m_Visible As Boolean = True
        Private m_Width As Integer = 100

        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Style As PanelStyle
        ''' <summary>
        ''' Enabled, MinWidth, BorderStyle, Appearance and WrapText are kept but never passed to the
        ''' panel's strip item in this stub, so a disabled panel still looks enabled, unlike
        ''' Infragistics.
        ''' </summary>
        Public Property SizingMode As PanelSizingMode
        Public Property MinWidth As Integer
        Public Property BorderStyle As UIElementBorderStyle
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ToolTipText As String
        Public Property WrapText As DefaultableBoolean
        Public Property Enabled As Boolean = True
        Public Property Padding As Size
        Public Property DateTimeFormat As String
        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
                If m_Item IsNot Nothing AndAlso Not TypeOf m_Item Is ToolStripControlHost Then m_Item.Text = value
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return m_Width
            End Get
            Set(value As Integer)
                m_Width = value
                If m_Item IsNot Nothing AndAlso SizingMode <> PanelSizingMode.Automatic Then m_Item.Width = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_Item IsNot Nothing Then m_Item.Visible = value
            End Set
        End Property
        Public Property Control As Control
            Get
                Return m_Control
            End Get
            Set(value As Control)
                m_Control = value
                If m_Bar IsNot Nothing Then m_Bar.Rebuild()
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return If(m_Bar Is Nothing, -1, m_Bar.Panels.IndexOf(Me))
            End Get
        End Property
        Public ReadOnly Property UIElement As UIElement
            Get
                Return New UIElement() With {.Rect = If(m_Item Is Nothing, Rectangle.Empty, m_Item.Bounds)}
            End Get
        End Property
        Public ReadOnly Property UltraStatusBar As UltraStatusBar
            Get
                Return m_Bar
            End Get
        End Property
        ''' <summary>The width the panel needs to show its whole text (or control).</summary>
        Public ReadOnly Property AutoSizeWidth As Integer
            Get
                If m_Control IsNot Nothing Then Return m_Control.Width
                Dim font = If(m_Bar Is Nothing, Control.DefaultFont, m_Bar.Font)
                Return TextRenderer.MeasureText(If(m_Text, String.Empty), font).Width + Padding.Width * 2 + 6
            End Get
        End Property
    End Class

    Public Class StatusPanelsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraStatusPanel)
        Private ReadOnly m_Bar As UltraStatusBar
        Friend Sub New(bar As UltraStatusBar)
            m_Bar = bar
        End Sub
        Public Overloads Function Add(key As String) As UltraStatusPanel
            Dim p As New UltraStatusPanel(key)
            Add(p)
            Return p
        End Function
        Public Overloads Function Add(key As String, style As PanelStyle) As UltraStatusPanel
            Dim p As New UltraStatusPanel(key) With {.Style = style}
            Add(p)
            Return p
        End Function
        Public Overloads Function Add(key As String, text As String, style As PanelStyle) As UltraStatusPanel
            Dim p As New UltraStatusPanel(key) With {.Style = style, .Text = text}
            Add(p)
            Return p
        End Function
        Public Overloads Sub AddRange(panels As UltraStatusPanel())
            MyBase.AddRange(panels)
        End Sub
        Protected Overrides Sub OnItemAdded(item As UltraStatusPanel)
            item.m_Bar = m_Bar
            m_Bar.Rebuild()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As UltraStatusPanel)
            m_Bar.Rebuild()
        End Sub
        Public Shadows Function GetEnumerator() As PanelsEnumerator
            Return New PanelsEnumerator(Me)
        End Function
    End Class

    ''' <summary>Walks the panels of a status bar.</summary>
    Public Class PanelsEnumerator
        Private ReadOnly m_Items As IEnumerator(Of UltraStatusPanel)
        Friend Sub New(panels As StatusPanelsCollection)
            m_Items = DirectCast(panels, IEnumerable(Of UltraStatusPanel)).GetEnumerator()
        End Sub
        Public Function MoveNext() As Boolean
            Return m_Items.MoveNext()
        End Function
        Public ReadOnly Property Current As UltraStatusPanel
            Get
                Return m_Items.Current
            End Get
        End Property
    End Class

    ''' <summary>A status bar showing its panels.</summary>
    Public Class UltraStatusBar
        Inherits StatusStrip
        Implements ISupportInitialize

        Private ReadOnly m_Timer As New Timer() With {.Interval = 1000}

        Public Sub New()
            Panels = New StatusPanelsCollection(Me)
            AddHandler m_Timer.Tick, Sub()
                                         For Each p In Panels.Where(Function(x) x.Style = PanelStyle.Time AndAlso x.m_Item IsNot Nothing)
                                             p.m_Item.Text = Date.Now.ToShortTimeString()
                                         Next
                                     End Sub
        End Sub

        Public ReadOnly Property Panels As StatusPanelsCollection
        ''' <summary>
        ''' ViewStyle, the border styles, the appearances, WrapText and InterPanelSpacing are stored
        ''' but never applied to the strip in this stub, unlike Infragistics, which draws the bar
        ''' with them.
        ''' </summary>
        Public Property ViewStyle As ViewStyle
        Public Property BorderStylePanel As UIElementBorderStyle
        Public Property BorderStyle As UIElementBorderStyle
        Public Property PanelsAppearance As AppearanceBase = New Appearance()
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        Public Property WrapText As Boolean
        Public Property ResizeStyle As Integer
        Public Property InterPanelSpacing As Integer
        Public Property SizeGripVisible As DefaultableBoolean

        ''' <summary>Makes the strip items of the panels again.</summary>
        Friend Sub Rebuild()
            Items.Clear()
            Dim anyTime = False
            For Each p In Panels
                Dim item As ToolStripItem
                If p.Control IsNot Nothing Then
                    item = New ToolStripControlHost(p.Control) With {.AutoSize = False, .Width = Math.Max(p.Width, p.Control.Width)}
                Else
                    Dim label As New ToolStripStatusLabel(p.Text) With {.TextAlign = ContentAlignment.MiddleLeft}
                    ' Only Time panels get a generated value here: the short time of the machine,
                    ' refreshed each second by the timer, with DateTimeFormat ignored. Date,
                    ' Progress, KeyState and the other styles show just their Text in this stub,
                    ' unlike Infragistics, which fills those panels itself.
                    If p.Style = PanelStyle.Time Then
                        label.Text = Date.Now.ToShortTimeString()
                        anyTime = True
                    End If
                    If p.SizingMode = PanelSizingMode.Spring Then
                        label.Spring = True
                    ElseIf p.SizingMode <> PanelSizingMode.Automatic Then
                        label.AutoSize = False
                        label.Width = p.Width
                    End If
                    item = label
                End If
                item.Visible = p.Visible
                item.ToolTipText = p.ToolTipText
                p.m_Item = item
                Items.Add(item)
            Next
            m_Timer.Enabled = anyTime
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Rebuild()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_Timer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
        Public Sub BeginUpdate()
            SuspendLayout()
        End Sub
        Public Sub EndUpdate()
            ResumeLayout()
        End Sub
        Public Property PanelAppearance As AppearanceBase = New Appearance()
    End Class

End Namespace
