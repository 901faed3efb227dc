' Carries the state of a mouse hit on a shape: the MouseInShape index, the object under the mouse
' with its previous value, and, once a port is assigned, the input ports linked to it with their
' bounding rectangle. Assigning a non-null Port is what fills Items and RectangleInputs; the
' constructor leaves both empty.
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports System.Windows.Forms

Namespace Edit.Mouse
    Public Class MouseRegionEventArgs
#Region " Members "
        Private m_Index As MouseInShape
        Private m_Object As Object
        Private m_ObjectBackUp As Object
#End Region
#Region "Properties"
        Public Property Index() As MouseInShape
            Get
                Return m_Index
            End Get
            Set(ByVal value As MouseInShape)
                m_Index = value
            End Set
        End Property

        Public Property [Object]() As Object
            Get
                Return m_Object
            End Get
            Set(ByVal value As Object)
                ' The old value is saved before it is overwritten, so ObjectBackUp holds the value
                ' from before the latest assignment. It stays Nothing until this setter first
                ' runs, because the constructor writes the field directly.
                m_ObjectBackUp = m_Object
                m_Object = value
            End Set
        End Property

        Public ReadOnly Property ObjectBackUp() As Object
            Get
                Return m_ObjectBackUp
            End Get
        End Property

        Private m_Port As Shapes.Ports.Port = Nothing
        Public Property Port() As Shapes.Ports.Port
            Get
                Return m_Port
            End Get
            Set(ByVal value As Shapes.Ports.Port)
                m_Port = value
                ' Assigning Nothing leaves the Items and RectangleInputs of the previous port in
                ' place.
                If (value IsNot Nothing) Then
                    InitializeCollection()
                End If
            End Set
        End Property

        Private m_Items As New List(Of Shapes.Ports.InputPort)
        Public ReadOnly Property Items() As List(Of Shapes.Ports.InputPort)
            Get
                Return m_Items
            End Get
        End Property

        Private m_RectangleInputs As Rectangle
        Public ReadOnly Property RectangleInputs() As Rectangle
            Get
                Return m_RectangleInputs
            End Get
        End Property
#End Region
#Region " Constructor "
        Public Sub New(ByVal index As MouseInShape, ByVal value As Object)
            m_Index = index
            m_Object = value
        End Sub

        Private Sub InitializeCollection()
            Items.Clear()
            m_RectangleInputs = Rectangle.Empty
            ' Any other port type ends with Items cleared and RectangleInputs set to
            ' Rectangle.Empty.
            If TypeOf Port Is Shapes.Ports.OutputPort Then
                For Each Link As Shapes.Ports.Link In Port.Links
                    Items.Add(Link.InputPort)

                    ' Each input port adds a 1x1 box at its rounded location. For example, ports
                    ' at (100,50) and (120,80) union to X 100, Y 50, width 21, height 31.
                    If m_RectangleInputs.IsEmpty Then
                        m_RectangleInputs = New Rectangle(Point.Round(Link.InputPort.PortLocation), New Size(1, 1))
                    Else
                        m_RectangleInputs = Rectangle.Union(m_RectangleInputs, New Rectangle(Point.Round(Link.InputPort.PortLocation), New Size(1, 1)))
                    End If
                Next

                ' Only the location moves, 24 pixels to the left, so that example ends at (76,50)
                ' with its size unchanged.
                m_RectangleInputs.Location -= New Point(24, 0)
            End If
        End Sub
#End Region
    End Class
End Namespace
