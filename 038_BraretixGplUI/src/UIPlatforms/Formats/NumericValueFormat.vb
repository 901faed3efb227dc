' A format editor with no settings of its own. It reports the name "No Format" and ties itself to
' no PortFormat type. It shows itself as the editor control and leaves itself unchanged when
' handed a format. It always passes validation, returns Nothing as the edited format and declares
' no parameters.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Windows.Forms
Imports Braretix.Network.Data

Namespace UIPlatforms.Formats
Public Class NumericValueFormat
    Implements IFormatEditor

#Region " Private members "

    ''' <summary>
    ''' Held only so the Application property can hand it back; nothing else in this class reads it.
    ''' </summary>
    Private m_Application As GplApplication

    ''' <summary>
    ''' Stored for the ErrorProvider property; this editor never sets an error on it.
    ''' </summary>
    Private m_ErrorProvider As ErrorProvider

#End Region ' Private members

#Region " Constructors "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region ' Constructors

#Region " IFormatEditor implementation "

    Private ReadOnly Property _FormatName() As String Implements IFormatEditor.FormatName
        Get
            Return "No Format"
        End Get
    End Property

    Private Property _Application() As GplApplication Implements IFormatEditor.Application
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    ' The format type this control can edit
    Private ReadOnly Property _FormatTypeSupported() As Type Implements IFormatEditor.FormatTypeSupported
        Get
            ' Returning Nothing means no PortFormat type is matched to this editor through this
            ' property.
            Return Nothing
        End Get
    End Property

    Private Property _ErrorProvider() As System.Windows.Forms.ErrorProvider Implements IFormatEditor.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(ByVal value As System.Windows.Forms.ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    Private ReadOnly Property _Editor() As System.Windows.Forms.Control Implements IFormatEditor.Editor
        Get
            ' The editor control is this instance itself, so a host can place it directly in its
            ' own layout.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The format argument is never read, so passing any format, or Nothing, changes nothing on the
    ''' control.
    ''' </summary>
    Private Sub _EditFormat(ByVal format As Model.Shapes.Blocks.PortFormat) Implements IFormatEditor.EditFormat

    End Sub

    Private Function _GetEditedFormat() As Model.Shapes.Blocks.PortFormat Implements IFormatEditor.GetEditedFormat

        ' Callers receive Nothing rather than a format object and must handle that result.
        Return Nothing

    End Function

    Private Function _IsFormatValid() As Boolean Implements IFormatEditor.IsFormatValid

        ' Validation always succeeds and never touches the error provider.
        Return True

    End Function

    Private Function _HasParameters() As Boolean Implements IFormatEditor.HasParameters

        Return False

    End Function

#End Region ' IFormatEditor implementation

End Class
End Namespace
