Imports Infragistics.Win

''' <summary>
''' Gestionnaire d'apparences UltraWingrid
''' </summary>
''' <remarks></remarks>
Public Class UltraAppearanceManager
    Inherits Action
    ''' <summary>
    ''' Couleur d'arriere plan
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BackColor() As Color
    ''' <summary>
    ''' Couleur de la police
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ForeColor() As Color
    ''' <summary>
    ''' Couleur de bordure
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BorderColor() As Color
    ''' <summary>
    ''' Le style de Gradient
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BackGradientStyle() As GradientStyle
    ''' <summary>
    ''' Constructeur par defaut
    ''' </summary>
    ''' <param name="backColor"></param>
    ''' <param name="foreColor"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal backColor As Color, ByVal foreColor As Color, ByVal borderColor As Color, ByVal style As GradientStyle)
        ' The colors and style are stored as given, and Execute applies them. BorderColor is kept
        ' on the instance, but Execute never writes it to the target.
        Me.BackColor = backColor
        Me.ForeColor = foreColor
        Me.BorderColor = borderColor
        Me.BackGradientStyle = style
    End Sub
    ''' <summary>
    ''' Appel a cette fonction permet de changer l'apparence d'un ultragrid
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)
        ' Any value that is not an Appearance, including Nothing, is ignored. Callers can
        ' therefore pass appearance properties straight through without checking them.
        If value IsNot Nothing AndAlso TypeOf value Is Appearance Then
            Dim app As Appearance = DirectCast(value, Appearance)
            app.BackColor = Me.BackColor
            app.ForeColor = Me.ForeColor
            app.BackGradientStyle = Me.BackGradientStyle
        End If
    End Sub
    ''' <summary>
    ''' Cette fonction permet de changer les couleurs de fond et de polices d'un application
    ''' </summary>
    ''' <param name="app"></param>
    ''' <param name="backColor"></param>
    ''' <param name="foreColor"></param>
    ''' <remarks></remarks>
    Public Shared Sub ChangeAppearance(ByVal app As Appearance, ByVal backColor As System.Drawing.Color, ByVal foreColor As System.Drawing.Color, ByVal index As GradientStyle)
        ' The app parameter must not be Nothing, because members are set on it directly. This
        ' overload leaves the border color untouched.
        app.BackColor = backColor
        app.ForeColor = foreColor
        app.BackGradientStyle = index
    End Sub
    ''' <summary>
    ''' Cette fonction permet de changer les couleurs de fond et de polices d'un application
    ''' </summary>
    ''' <param name="app"></param>
    ''' <param name="backColor"></param>
    ''' <param name="foreColor"></param>
    ''' <remarks></remarks>
    Public Shared Sub ChangeAppearance(ByVal app As Appearance, ByVal backColor As System.Drawing.Color, ByVal foreColor As System.Drawing.Color, ByVal borderColor As System.Drawing.Color, ByVal index As GradientStyle)
        ' Same as the four-argument overload, but this one also writes the border color.
        app.BackColor = backColor
        app.ForeColor = foreColor
        app.BorderColor = borderColor
        app.BackGradientStyle = index
    End Sub

End Class
