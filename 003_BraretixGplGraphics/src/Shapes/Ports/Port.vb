' Defines a list of ports that disposes its own ports, and an input port shape anchored at the
' middle of its left edge. The input port places its value text and its "no path" square to the
' left of that anchor, spaced by GlobalManager.MinDistance. Before painting its value, it takes
' the display text of the OutputPort of its first link. Building it from an IInputPort keeps that
' model port both for its events and as PortLink.
#Region " Imports "

Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Enums

#End Region

Namespace Shapes.Ports

    Public Class PortCollection : Inherits List(Of Port) : Implements IDisposable

#Region " Dispose "

        Private m_DisposedValue As Boolean = False      ' Pour détecter les appels redondants.


        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)

            ' Each port is disposed and the list emptied only on the first call, and only when
            ' disposing is True.
            If Not m_DisposedValue Then
                If disposing Then
                    For Each p As Port In Me
                        p.Dispose()
                    Next
                    ' Clearing happens after the loop because changing a List while For Each runs
                    ' over it throws.
                    Me.Clear()
                End If
            End If
            m_DisposedValue = True

        End Sub

        ' Ce code est ajouté par Visual Basic pour permettre la bonne implémentation du modèle Disposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ne pas modifier ce code. Placez le code de nettoyage dans Dispose(disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

    Public Class InputPort : Inherits Port

#Region " Declarations "

        Private WithEvents m_ModelPort As IInputPort

        Private m_OldLoaction As Point

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property PortLocation As PointF
            Get
                Return Me.MyLocation
            End Get
        End Property

        Friend ReadOnly Property MyLocation As Point
            Get
                Dim r As Rectangle = New Rectangle(Location, Me.Size())
                ' Integer division centres the anchor vertically: Location (10,20) with height 9
                ' gives (10,24).
                Return New Point(r.X, r.Y + (r.Height \ 2))
            End Get
        End Property

#End Region

#Region " Dispose "

        Public Overrides Sub Dispose()
            MyBase.Dispose()

            ' The model port reference is dropped only after the base class has disposed.
            Me.m_ModelPort = Nothing
        End Sub

#End Region

#Region " Constructors "

        Public Sub New(rect As Rectangle, parent As Shape, manager As Edit.GlobalManager)
            MyBase.New(rect, manager, parent, Enums.ShapeTypes.InputPort)
            Me.Format = manager.FormatManager(Enums.Formats.OutputPort)
        End Sub

        Public Sub New(port As IInputPort, rect As Rectangle, parent As Shape, manager As Edit.GlobalManager)
            Me.New(rect, parent, manager)

            Me.m_ModelPort = port
            Me.PortLink = port
        End Sub

#End Region

#Region " Methods "

        Public Overrides Function LocationForLink() As Point
            Return Point.Round(Me.PortLocation)
        End Function


        Public Overrides Function GetCoverValueRectangle(rect As Rectangle) As Rectangle
            ' Returns an empty rectangle when the value fits. Otherwise, with ValueSize width 50
            ' and rect width 30 at Left 100, it returns Left 74 and width 32, and sets NeedReset.
            If Me.ValueSize.Width > rect.Width Then
                rect.Location = New Point(rect.Left - (Me.ValueSize.Width - rect.Width) - 6, rect.Top)
                rect.Size = New Size(Me.ValueSize.Width - rect.Width + 12, rect.Height)
                Me.NeedReset = True
                Return rect
            End If
            Return New Rectangle(0, 0, 0, 0)
        End Function

        Public Overrides Function GetDisplayRectangle(g As System.Drawing.Graphics) As Rectangle
            ' PrintRoundValue chooses between the rounded DisplayText and the raw Value.
            Dim t As String = IIf(GlobalManager.PrintRoundValue, Me.DisplayText, Me.Value)
            ' The size is measured with a ")" added, so the rectangle includes that character's
            ' width.
            Dim s As Size = New Size(Size.Round(g.MeasureString(t + ")", GlobalManager.FormatManager.Font(Fonts.Normal))))

            Return New Rectangle(Me.GetDisplayLocation(s), s)
        End Function

        Public Overrides Function GetDisplayLocation(s As Size) As Point
            Dim pos As Point = Point.Round(Me.PortLocation)
            Dim d As Single = GlobalManager.MinDistance

            ' With the anchor at (100,50), MinDistance 10 and text size 40x12, this gives (45,44).
            ' The text ends 15 pixels left of the port and is centred on it vertically.
            Return pos + New Size(CInt(-d * 1.5 - s.Width), CInt(-s.Height / 2))
        End Function

        Protected Overrides Function GetNoPathRectangle() As Rectangle
            Dim pos As PointF = Me.PortLocation
            Dim r As Integer = GlobalManager.MinDistance
            Dim r2 As Integer = r
            pos.X -= r2 + r \ 2
            ' With MinDistance 10 and the anchor at (100,50), the square is 10x10 at (85,45).
            Return New Rectangle(pos.X, pos.Y - r2 \ 2, r2, r2)
        End Function

        Public Overrides Sub PaintValue(g As System.Drawing.Graphics, initial As Boolean)
            If Me.Links.Count > 0 Then
                ' The first link's output port sets the text shown here, so the input repeats its
                ' source's value.
                Me.DisplayText = Me.Links(0).OutputPort.DisplayText
            End If

            MyBase.PaintValue(g, initial)
        End Sub

#End Region

    End Class

End Namespace
