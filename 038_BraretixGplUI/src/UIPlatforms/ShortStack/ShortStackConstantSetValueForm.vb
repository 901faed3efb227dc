' Dialog that shows and sets the value of a ShortStack constant resource. Application and Resource
' must be set before the form loads, because Load uses both to build a value editor for the
' constant's subtype and to read its current value from the network into a parameters object that
' the editor binds to. OK closes the dialog only when no input is in error, and the caller then
' passes a resource to WriteValueToNetwork, which writes only a changed value unless told to force
' it.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack

Partial Public Class ShortStackConstantSetValueForm
  Inherits ObjectForm

#Region "Constants"

  ''' <summary>
  ''' Height applied at the end of Load.
  ''' </summary>
  Private ReadOnly SetValueFormMinHeight As Integer = 125
  Private ReadOnly SetValueFormHeightAdjust As Integer = 28
  Public Const DefaultFormName As String = "Set"

#End Region

#Region "Fields"

  ''' <summary>
  ''' Shared by the bound editor, the network read and the network write.
  ''' </summary>
  Private m_Parameters As ShortStackConstantSetValueParameters = New ShortStackConstantSetValueParameters
  Private m_Application As GplApplication
  Private m_ResourceToEdit As ShortStackResource
  ''' <summary>
  ''' Prefix of the window title, for example "Set Pump1 Value" with the default.
  ''' </summary>
  Private m_FormName As String = DefaultFormName

#End Region

#Region "Constructor"

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

#End Region

#Region "Properties"

  Public Property Application As GplApplication
    Get
      Return m_Application
    End Get
    Set(value As GplApplication)
      m_Application = value
    End Set
  End Property

  Public Property Resource As ShortStackResource
    Get
      Return m_ResourceToEdit
    End Get
    Set(value As ShortStackResource)
      m_ResourceToEdit = value
    End Set
  End Property

  Public Property FormName As String
    Get
      Return m_FormName
    End Get
    Set(value As String)
      m_FormName = value
    End Set
  End Property

#End Region

#Region "Methods"

  Private Sub ShortStackConstantSetValueForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    ' CType throws if Resource is not a ShortStackObjectConstantResource.
    Dim constantResource = CType(Me.Resource, ShortStackObjectConstantResource)

    Dim editor As PropertyEditor = Nothing

    ' Select Case True takes the first TypeOf test that matches: enum constants are limited to
    ' -128 to 127, numeric constants to the full Single range, and Boolean constants to 0 or 1. If
    ' none matches, no editor is added, but the title and network read still happen.
    Select Case True
      Case TypeOf constantResource Is ShortStackEnumConstantResource
        editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Resource.ResourceFormat, -128, 127)
        editor.ObjectQuery = NameOf(ShortStackConstantSetValueParameters.NumericValue)
      Case TypeOf constantResource Is ShortStackNumericConstantResource
        editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Resource.ResourceFormat, Single.MinValue, Single.MaxValue)
        editor.ObjectQuery = NameOf(ShortStackConstantSetValueParameters.NumericValue)
      Case TypeOf constantResource Is ShortStackBooleanConstantResource
        ' A Boolean constant keeps its own format only when that is a BooleanFormat; otherwise a
        ' new BooleanFormat is used.
        If TypeOf Resource.ResourceFormat Is BooleanFormat Then
          editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Resource.ResourceFormat, 0, 1)
        Else
          editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, New BooleanFormat, 0, 1)
        End If
        editor.ObjectQuery = NameOf(ShortStackConstantSetValueParameters.BooleanValue)
    End Select

    If editor IsNot Nothing Then
      editor.PropertyName = "Value:"
      Me.FlowLayoutPanel1.Controls.Add(editor)
      editor.BringToFront()
    End If

    Me.Text = $"{m_FormName} {Resource.Name} Value"

    ' The read runs before ObjectToBind is set, so the editor first shows the value read from the
    ' network.
    ReadValueFromNetwork()

    Height = SetValueFormMinHeight

    ObjectToBind = m_Parameters

  End Sub

  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

    ' While IsInError is true, OK leaves the dialog open.
    If Not IsInError Then
      Me.DialogResult = DialogResult.OK
      Me.Close()
    End If
  End Sub

  Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

    Me.DialogResult = DialogResult.Cancel
    Me.Close()

  End Sub

  Private Sub ReadValueFromNetwork()

    Dim constantResource = CType(Me.Resource, ShortStackObjectConstantResource)

    ' The branch follows the resource's ValueType, not its subtype, and value types other than
    ' these three leave the parameters as they were.
    Select Case constantResource.ValueType

      Case ModifiableValueType.Boolean
        ' Saving right after the read stores the network value on the parameter, which the change
        ' checks in WriteValueToNetwork then test.
        m_Parameters.BooleanValue.Value = CInt(constantResource.ReadValue(True))
        m_Parameters.BooleanValue.Save()

      Case ModifiableValueType.Integer, ModifiableValueType.Numeric
        m_Parameters.NumericValue.Value = CSng(constantResource.ReadValue(True))
        m_Parameters.NumericValue.Save()

    End Select

  End Sub

  ''' <summary>
  ''' Writes to the resource passed in, not to Resource, and does nothing when the value has not
  ''' changed unless forcingValue is true.
  ''' </summary>
  Public Sub WriteValueToNetwork(resource As ShortStackObjectConstantResource, forcingValue As Boolean)

    Select Case resource.ValueType

      Case ModifiableValueType.Boolean
        If Not forcingValue AndAlso Not m_Parameters.BooleanValue.HasChanged Then
          Return
        End If
        resource.WriteValue(m_Parameters.BooleanValue.Value)

      ' Integer and Numeric values both travel through the Single parameter.
      Case ModifiableValueType.Integer, ModifiableValueType.Numeric
        If forcingValue OrElse m_Parameters.NumericValue.HasChanged Then
          resource.WriteValue(m_Parameters.NumericValue.Value)
        End If

    End Select

  End Sub

#End Region

  ''' <summary>
  ''' Holds the values the editor binds to by name through ObjectQuery.
  ''' </summary>
  Public Class ShortStackConstantSetValueParameters

    Private m_BooleanValue As GenericProperty(Of Integer) = New GenericProperty(Of Integer)(Me, NameOf(BooleanValue))
    Private m_NumericValue As GenericProperty(Of Single) = New GenericProperty(Of Single)(Me, NameOf(NumericValue))
    Private m_ValueMode As GenericProperty(Of Boolean) = New GenericProperty(Of Boolean)(Me, "ValueMode")

    Public ReadOnly Property BooleanValue As GenericProperty(Of Integer)
      Get
        Return m_BooleanValue
      End Get
    End Property

    Public ReadOnly Property NumericValue As GenericProperty(Of Single)
      Get
        Return m_NumericValue
      End Get
    End Property

  End Class

End Class

End Namespace
