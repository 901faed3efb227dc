' Pairs a graphical object with a point, both fixed at construction, so a copy can carry the two
' together; neither can be changed afterwards.
Namespace Shapes
    Public Class ShapeCopyInfo

        Private m_Object As Braretix.Gpl.Model.Shapes.IGraphicalObject
        Private m_Location As Point

        Public ReadOnly Property Location() As Point
            Get
                Return m_Location
            End Get
        End Property

        Public ReadOnly Property [Object]() As Braretix.Gpl.Model.Shapes.IGraphicalObject
            Get
                Return m_Object
            End Get
        End Property

        ''' <summary>
        ''' No check is made here, so a Nothing object is stored as given.
        ''' </summary>
        Public Sub New(ByVal obj As Braretix.Gpl.Model.Shapes.IGraphicalObject, ByVal location As Point)
            m_Object = obj
            m_Location = location
        End Sub
    End Class
End Namespace
