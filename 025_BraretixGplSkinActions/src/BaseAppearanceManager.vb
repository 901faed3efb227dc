Imports Infragistics.Win

''' <summary>
''' Base for appearance actions: subclasses apply these colours to a target in Execute. Only
''' BorderColor is set by the constructor; BackColor and ForeColor stay Color.Empty until
''' assigned.
''' </summary>
Public MustInherit Class BaseAppearanceManager

    Private _BackColor As Color
    Private _ForeColor As Color
    Private _BorderColor As Color

    Public Sub New(bord As Color)
        _BorderColor = bord
    End Sub

    Public Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal value As Color)
            _BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ForeColor used to set the appearance
    ''' </summary>
    Public Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal value As Color)
            _ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the BorderColor used to set the appearance
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal value As Color)
            _BorderColor = value
        End Set
    End Property

    ''' <summary>
    ''' SkinApplication always passes an empty args array, never Nothing.
    ''' </summary>
    Public MustOverride Sub Execute(ByVal value As Object, ByVal args As Object())

End Class
