' Stand-in for the smaller Infragistics WinForms assemblies (the commercial Infragistics
' UltraWinToolTip, UltraWinScrollBar, IGControls, Printing and UltraWinGrid): the called members
' only, on Windows Forms.
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace Infragistics.Win.UltraWinToolTip
    Public Class UltraToolTipInfo
        Public Sub New()
        End Sub
        Public Sub New(toolTipText As String, toolTipImage As ToolTipImage, toolTipTitle As String, enabled As DefaultableBoolean)
            Me.ToolTipText = toolTipText
            Me.ToolTipImage = toolTipImage
            Me.ToolTipTitle = toolTipTitle
            Me.Enabled = enabled
        End Sub
        Public Property ToolTipText As String
        Public Property ToolTipTitle As String
        Public Property ToolTipImage As ToolTipImage
        Public Property Enabled As DefaultableBoolean
        Public Property Appearance As AppearanceBase = New Appearance()
    End Class

    ''' <summary>Tool tips of controls, shown by a Windows Forms ToolTip.</summary>
    Public Class UltraToolTipManager
        Inherits Component
        Private ReadOnly m_Tip As New ToolTip()
        Private ReadOnly m_Infos As New Dictionary(Of Control, UltraToolTipInfo)
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public Property ContainingControl As Control
        Public Property InitialDelay As Integer
            Get
                Return m_Tip.InitialDelay
            End Get
            Set(value As Integer)
                m_Tip.InitialDelay = value
            End Set
        End Property
        Public Property AutoPopDelay As Integer
            Get
                Return m_Tip.AutoPopDelay
            End Get
            Set(value As Integer)
                m_Tip.AutoPopDelay = value
            End Set
        End Property
        Public Property DisplayStyle As Integer
        Public Property ToolTipImage As ToolTipImage
        ''' <summary>
        ''' The manager's Enabled, DisplayStyle and ToolTipImage are stored but read by nothing
        ''' here. Setting Enabled to False therefore leaves tool tips showing, unlike Infragistics,
        ''' which stops them.
        ''' </summary>
        Public Property Enabled As Boolean = True
        Public Sub SetUltraToolTip(control As Control, info As UltraToolTipInfo)
            If control Is Nothing Then Return
            m_Infos(control) = info
            ' Only ToolTipText reaches the Windows Forms ToolTip in this stub. The title, image
            ' and Appearance of the info are kept but never drawn, unlike Infragistics, which
            ' shows a title and image with the text.
            m_Tip.SetToolTip(control, If(info Is Nothing OrElse info.Enabled = DefaultableBoolean.False, Nothing, info.ToolTipText))
        End Sub
        Public Function GetUltraToolTip(control As Control) As UltraToolTipInfo
            Dim info As UltraToolTipInfo = Nothing
            If Not m_Infos.TryGetValue(control, info) Then
                info = New UltraToolTipInfo()
                m_Infos(control) = info
            End If
            Return info
        End Function
        Public Sub ShowToolTip(control As Control)
            Dim info = GetUltraToolTip(control)
            m_Tip.Show(info.ToolTipText, control)
        End Sub
        Public Sub HideToolTip()
            For Each c In m_Infos.Keys : m_Tip.Hide(c) : Next
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_Tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
        Public Sub ShowToolTip(control As Control, screenLocation As Point)
            Dim info = GetUltraToolTip(control)
            m_Tip.Show(info.ToolTipText, control, control.PointToClient(screenLocation))
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinScrollBar
    Public Enum ScrollBarViewStyle
        [Default]
        Standard
        Office2007
        Office2010
        VisualStudio2005
    End Enum
    Public Class ScrollBarLook
        Public Property ViewStyle As ScrollBarViewStyle
        Public Property Appearance As AppearanceBase = New Appearance()
    End Class
End Namespace

Namespace Infragistics.Win.IGControls
    Public Enum MenuStyle
        [Default]
        OfficeXP
        Office2003
        VisualStudio2005
        VisualStudio2008
    End Enum

    ''' <summary>A menu item with an image.</summary>
    Public Class IGMenuItem
        Inherits MenuItem
        Public Sub New()
        End Sub
        Public Sub New(text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(text As String, onClick As EventHandler)
            MyBase.New(text, onClick)
        End Sub
        Public Property Image As Image
        Public Property Style As MenuStyle
    End Class

    Public Class IGContextMenu
        Inherits ContextMenu
        Public Property Style As MenuStyle
    End Class
End Namespace

Namespace Infragistics.Win.Printing
    ''' <summary>A print preview dialog with the toolbars manager of its tools.</summary>
    Public Class UltraPrintPreviewDialog
        Inherits PrintPreviewDialog
        Public Sub New()
            ToolbarsManager = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager()
            For Each key In New String() {"Print", "Page Setup", "Zoom In", "Zoom Out", "Close"}
                ToolbarsManager.Tools.Add(New Infragistics.Win.UltraWinToolbars.ButtonTool(key) With {.Key = key})
            Next
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public ReadOnly Property ToolbarsManager As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
        Public Property Style As Infragistics.Win.UltraWinToolbars.ToolbarStyle
        Public Property UseAntiAlias2 As Boolean
        Public Property PreviewSettings As New PreviewSettings()
        Public Property StatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    End Class
    Public Class PreviewSettings
        Public Property BackColor As Color
        Public Property PageBorderColor As Color
        Public Property ShadowColor As Color
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinGrid
    Public Enum UltraGridAction
        None
    End Enum
End Namespace
