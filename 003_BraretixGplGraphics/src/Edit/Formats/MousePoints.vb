' Tracks the mouse points for one drag gesture in an array indexed by Enums.Points. ResetPoints
' must be called on mouse-down: it stores the press position as both DynamicMouseDown and Start.
' GetMouseRectangle then measures from Start to the current mouse position; before any reset,
' Start is (0,0).
#Region "Imports "

Imports System.Drawing
Imports System.Windows.Forms

Imports NLog

Imports Braretix.Gpl.Graphics.Utils

#End Region

Namespace Edit.Formats

#Region "Points class "

    Public Class MousePoints

#Region "Variables "

        ''' <summary>
        ''' Sized from the count of enum names, so the Points values must run from 0 upward without
        ''' gaps.
        ''' </summary>
        Private m_Points(System.Enum.GetNames(GetType(Enums.Points)).Length - 1) As Point
        Private _Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Edit)

#End Region

#Region "Property  "

        Protected Property Logger As Logger
            Get
                Return _Logger
            End Get
            Set(ByVal value As Logger)
                _Logger = value
            End Set
        End Property

        Default Public Property Point(ByVal index As Enums.Points) As Point
            Get
                Return m_Points(index)
            End Get
            Set(ByVal value As Point)
                If (Me.m_Points(index) <> value) Then
                    Me.m_Points(index) = value
                End If
            End Set
        End Property
#End Region

#Region "Subs "

        Public Sub ResetPoints(ByVal e As MouseEventArgs)
            ' The check avoids building the log arguments when debug logging is off.
            If (Logger.IsDebugEnabled) Then
                Logger.Debug("DynamicMouseDown changed from {0} to ({1}, {2}).", Me(Enums.Points.DynamicMouseDown).ToString, e.X, e.Y)
            End If
            Me(Enums.Points.DynamicMouseDown) = New Point(e.X, e.Y)
            Me(Enums.Points.Start) = Me(Enums.Points.DynamicMouseDown)
        End Sub

        Public Function GetMouseRectangle(ByVal e As MouseEventArgs) As Rectangle
            ' Width and height can be negative: Start (10,20) with the mouse at (4,30) gives a
            ' size of (-6,10) before ConvertRectangle is applied.
            Return PointManager.ConvertRectangle(New Rectangle(m_Points(Enums.Points.Start), New Size(e.X - m_Points(Enums.Points.Start).X, e.Y - m_Points(Enums.Points.Start).Y)))
        End Function

        Sub New(ByVal value As PointManager)
            m_PointManager = value
        End Sub


#End Region

#Region "Declaration "
        Private m_PointManager As PointManager
#End Region

    End Class

#End Region

End Namespace
