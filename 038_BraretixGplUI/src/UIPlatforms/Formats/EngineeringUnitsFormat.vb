' A Windows Forms editor for an engineering-units port format, where the peUnits picker selects
' the unit. EditFormat stores a clone of the incoming format, so GetEditedFormat only updates that
' clone's Units and never touches the caller's object. Without a prior format, a new format is
' built from the selected unit. Load falls back to the NoUnits unit when the picker's unit lacks a
' name, and validation always succeeds.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet

Namespace UIPlatforms.Formats
Public Class EngineeringUnitsFormat
    Implements IFormatEditor

#Region "Private Members"
    Private m_Application As GplApplication
    ''' <summary>
    ''' Stays Nothing until EditFormat receives a format; once set, the same instance is updated and
    ''' returned by every later GetEditedFormat call.
    ''' </summary>
    Private m_Format As Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat
    Private m_ErrorProvider As ErrorProvider
#End Region

#Region "Construction"
    Public Sub New()
        MyBase.New

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Implements IFormatEditor"
    Private ReadOnly Property FormatName As String Implements IFormatEditor.FormatName
        Get
            Return "Engineering Units"
        End Get
    End Property

    Private Property Application As GplApplication Implements IFormatEditor.Application
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Private ReadOnly Property FormatTypeSupported As Type Implements IFormatEditor.FormatTypeSupported
        Get
            Return GetType(Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat)
        End Get
    End Property

    Private Property ErrorProvider As System.Windows.Forms.ErrorProvider Implements IFormatEditor.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(value As System.Windows.Forms.ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    Private ReadOnly Property Editor As Control Implements IFormatEditor.Editor
        Get
            Return Me
        End Get
    End Property

    Private Sub EngineeringUnitsFormat_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        'Load default unit
        If peUnits.SelectedUnit.Name Is Nothing OrElse peUnits.SelectedUnit.ShortName Is Nothing Then
            peUnits.SelectedUnit = UnitsManager.GetUnit(EngineeringUnits.NoUnits)
        End If

    End Sub

    Private Sub EditFormat(ByVal format As PortFormat) Implements IFormatEditor.EditFormat

        If format IsNot Nothing Then

            ' Cloning keeps edits off the caller's format until the result is taken. A format of
            ' any other type makes this cast throw.
            m_Format = CType(format.Clone, Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat)

            ' A format without units leaves the picker's current unit in place, and
            ' GetEditedFormat then writes that unit into the clone.
            If m_Format.Units IsNot Nothing Then
                peUnits.SelectedUnit = m_Format.Units
            End If
        End If


    End Sub

    Private Function GetEditedFormat() As PortFormat Implements IFormatEditor.GetEditedFormat
        If m_Format Is Nothing Then
            m_Format = New Braretix.Gpl.Model.Shapes.Blocks.EngineeringUnitsFormat(peUnits.SelectedUnit)
        Else
            m_Format.Units = peUnits.SelectedUnit
        End If

        Return m_Format
    End Function

    Private Function IsFormatValid() As Boolean Implements IFormatEditor.IsFormatValid
        Return True
    End Function

    Private Function HasParameters() As Boolean Implements IFormatEditor.HasParameters
        Return True
    End Function
#End Region

End Class
End Namespace
