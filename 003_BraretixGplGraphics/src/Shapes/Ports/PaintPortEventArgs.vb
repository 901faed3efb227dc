' Paint arguments for a port, with three read-only flags. The constructor takes them in the order
' value, link region, body, which differs from the order the properties are declared in.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Shapes.Ports
    Public Class PaintPortEventArgs
        Inherits PaintEventArgs

        Public ReadOnly Property Value() As Boolean
        Public ReadOnly Property PortBody() As Boolean
        Public ReadOnly Property LinkRegion() As Boolean

        Public Sub New(ByVal g As System.Drawing.Graphics, ByVal clipRect As Rectangle, ByVal paintValue As Boolean, ByVal paintLinkRegion As Boolean, ByVal paintBody As Boolean)
            MyBase.New(g, clipRect)
            Value = paintValue
            PortBody = paintBody
            LinkRegion = paintLinkRegion
        End Sub
    End Class
End Namespace
