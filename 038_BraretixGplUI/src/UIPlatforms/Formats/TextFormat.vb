' Edits a ConstantTextFormat through the cboConstantText combo box. On load the combo is filled
' with unit-text suggestions for the project's measurement system. EditFormat copies an existing
' format's text into the box, and GetEditedFormat builds a new ConstantTextFormat from the trimmed
' box text. IsFormatValid flags an empty or blank entry through the ErrorProvider, and typing
' non-blank text clears that flag. Application must be assigned before the control loads, because
' the suggestion list reads the project from it. ErrorProvider must be assigned before validation
' or typing, because both write errors through it.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Windows.Forms
Imports Braretix.Network.Data

Namespace UIPlatforms.Formats
Public Class TextFormat
    Implements IFormatEditor

#Region " Private members "

    Private m_Application As GplApplication

    Private m_ErrorProvider As System.Windows.Forms.ErrorProvider

#End Region ' Private members

#Region " Constructors "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region ' Constructors

#Region " Events "

    Private Sub TextFormat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' LoadDefaultItems dereferences m_Application, so Application has to be assigned before
        ' the control is first shown.
        LoadDefaultItems()

    End Sub

    ' Stop displaying the error as soon as we see valid data in the box
    Private Sub cboConstantText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboConstantText.TextChanged

        ' This handler only clears the error and never sets one. Typing spaces over a flagged
        ' empty box leaves the flag in place until IsFormatValid runs again.
        If (Not String.IsNullOrEmpty(Me.cboConstantText.Text.Trim())) Then
            ErrorProvider.SetError(Me.cboConstantText, String.Empty)
        End If

    End Sub

#End Region ' Events

#Region " Private methods "

    Private Sub LoadDefaultItems()
        Dim items As New List(Of Object)
        ' A measurement system other than Metric or US matches no case, so the list stays empty
        ' and the combo gets no suggestions.
        Select Case m_Application.ProjectManager.Project.MeasurementSystem
            Case MeasurementSystem.Metric
                items.Add("°C")
                items.Add("%")
                items.Add("Pa")
                items.Add("kPa")
                items.Add("kJ/kg")
                items.Add("L/s")
                items.Add("m³/h")
                items.Add("ppm")
            Case MeasurementSystem.US
                items.Add("°F")
                items.Add("%")
                items.Add("in. w.c.")
                items.Add("psi")
                items.Add("Btu/lb")
                items.Add("cfm")
                items.Add("ppm")
        End Select
        ' AddRange appends to whatever items are already present. It runs on each Load.
        Me.cboConstantText.Items.AddRange(items.ToArray())
    End Sub

#End Region ' Private methods

#Region " IFormatEditor implementation "

    Private ReadOnly Property _FormatName() As String Implements IFormatEditor.FormatName
        Get
            Return "Numeric Value + Text"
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
            ' Only ConstantTextFormat instances may be passed to EditFormat, because of the
            ' DirectCast below.
            Return GetType(ConstantTextFormat)
        End Get
    End Property

    Private Property ErrorProvider() As System.Windows.Forms.ErrorProvider Implements IFormatEditor.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(ByVal value As System.Windows.Forms.ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    Private ReadOnly Property _Editor() As System.Windows.Forms.Control Implements IFormatEditor.Editor
        Get
            Return Me
        End Get
    End Property

    Private Sub _EditFormat(ByVal format As Model.Shapes.Blocks.PortFormat) Implements IFormatEditor.EditFormat

        ' Nothing leaves the current text as it is.
        If (format IsNot Nothing) Then

            ' A PortFormat of any other type makes DirectCast throw InvalidCastException.
            Dim constantFormat As ConstantTextFormat = DirectCast(format, ConstantTextFormat)

            Me.cboConstantText.Text = constantFormat.Text

        End If

    End Sub

    Private Function _GetEditedFormat() As Model.Shapes.Blocks.PortFormat Implements IFormatEditor.GetEditedFormat

        ' The text is trimmed before storing, so "  kPa " becomes "kPa". Call IsFormatValid first,
        ' or a blank entry produces a format with empty text.
        Return New ConstantTextFormat(Me.cboConstantText.Text.Trim())

    End Function

    Private Function _IsFormatValid() As Boolean Implements IFormatEditor.IsFormatValid

        ' Whitespace-only text counts as empty after Trim, so "   " fails validation.
        If (String.IsNullOrEmpty(Me.cboConstantText.Text.Trim())) Then
            ErrorProvider.SetError(Me.cboConstantText, "The text must be specified.")
            Return False

        End If

        ' An empty message clears any error shown by an earlier failed validation.
        ErrorProvider.SetError(Me.cboConstantText, String.Empty)

        Return True

    End Function

    Private Function _HasParameters() As Boolean Implements IFormatEditor.HasParameters

        ' This editor reports that it has parameters, unlike NumericValueFormat.
        Return True

    End Function

#End Region ' IFormatEditor implementation

End Class
End Namespace
