' Pairs a display name and a Color with a fixed integer color code and a default-color flag. It
' exposes that code as a "%Nc" text token and the color as an HTML hex string. Only the public
' constructors can create instances, so a name, color and code are always given.
Imports System.Drawing

Namespace Configuration.Common
    Public Class LcdScreenColorDefinition

        ''' <summary>
        ''' Set only by the constructor and exposed through read-only properties, so the code cannot
        ''' change after construction.
        ''' </summary>
        Private m_ColorCode As Integer
        Private _ColorName As String

        Public Property ColorName As String
            Get
                Return _ColorName
            End Get
            Set(value As String)
                _ColorName = value
            End Set
        End Property

        Private _Color As Color

        Public Property Color As Color
            Get
                Return _Color
            End Get
            Set(value As Color)
                _Color = value
            End Set
        End Property

        Public ReadOnly Property ColorCodeString As String
            Get
                ' For example, a code of 5 gives "%5c".
                Return String.Format("%{0}c", m_ColorCode)
            End Get
        End Property

        Public ReadOnly Property ColorCodeValue As Integer
            Get
                Return m_ColorCode
            End Get
        End Property

        Private _IsDefaultColor As Boolean

        Public Property IsDefaultColor As Boolean
            Get
                Return _IsDefaultColor
            End Get
            Set(value As Boolean)
                _IsDefaultColor = value
            End Set
        End Property

        Private Sub New()
            ' To prevent empty constructor.
        End Sub

        Public Sub New(colorName As String, color As Color, colorCode As Integer)
            ' Delegates to the full constructor with isDefaultColor set to False.
            Me.New(colorName, color, colorCode, False)
        End Sub

        Public Sub New(colorName As String, color As Color, colorCode As Integer, isDefaultColor As Boolean)
            Me.ColorName = colorName
            Me.Color = color
            Me.m_ColorCode = colorCode
            Me.IsDefaultColor = isDefaultColor
        End Sub

        Public Function GetColorHtmlCode() As String
            ' Alpha is ignored. For example, R=255, G=128, B=0 gives "#FF8000".
            Return String.Format("#{0:X2}{1:X2}{2:X2}", Color.R, Color.G, Color.B)
        End Function
    End Class
End Namespace
