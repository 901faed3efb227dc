' Part of the Editor control: it holds a bitmap set at run time, turns on double buffering after
' component setup, and makes the arrow keys reach the key events instead of moving focus. Page, a
' picture box, gets the same arrow-key handling.
Imports System.ComponentModel

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Basic
Imports System.Resources

Partial Public Class Editor
    Inherits Control

    Private m_Image As Bitmap

#Region "Properties"
    ''' <summary>
    ''' Hidden from the Properties window and kept out of designer-generated code, so the bitmap is
    ''' only ever assigned at run time.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Image() As Bitmap

        Get
            Return m_Image
        End Get
        Set(ByVal value As Bitmap)
            m_Image = value
        End Set
    End Property
#End Region

    Public Sub New()
        Me.InitializeComponent()
        Me.DoubleBuffered = True
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' Without this, the form takes the arrow keys for focus navigation; any other key keeps
        ' the base decision.
        Select Case keyData
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function
End Class

Public Class Page
    Inherits System.Windows.Forms.PictureBox

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

End Class
