' Dialog that shows and sets the value of a ShortStack resource acting as a modifiable network
' variable, together with its manual-mode flag. Load builds a value editor chosen by the
' resource's ValueType, reads both the value and the manual flag from the network into a bound
' parameters object, and sizes the form. ValueMode decides whether the manual flag comes from the
' form, with the bpeManual control shown, or is forced to true or false when writing. After OK,
' WriteValueToNetwork sends the value and flag together when forced or when either has changed.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack

#Region "ShortStack Set Value Form"

Partial Public Class ShortStackObjectSetValueForm
  Inherits ObjectForm

#Region "Constants"

  Private ReadOnly SetValueFormMinHeight As Integer = 125
  ''' <summary>
  ''' Extra height added in Load when the manual control is shown.
  ''' </summary>
  Private ReadOnly SetValueFormHeightAdjust As Integer = 28
  Public Const DefaultFormName As String = "Set"

#End Region

  ''' <summary>
  ''' Holds the value and manual flag that the dialog edits, read from and written to the network.
  ''' </summary>
  Public Class ShortStackObjectSetValueParameters

    Private m_BooleanValue As GenericProperty(Of Integer) = New GenericProperty(Of Integer)(Me, NameOf(BooleanValue))
    Private m_NumericValue As GenericProperty(Of Single) = New GenericProperty(Of Single)(Me, NameOf(NumericValue))
    Private m_ValueMode As GenericProperty(Of Boolean) = New GenericProperty(Of Boolean)(Me, NameOf(ValueMode))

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

    Public ReadOnly Property ValueMode As GenericProperty(Of Boolean)
      Get
        Return m_ValueMode
      End Get
    End Property

  End Class

#Region "Fields"

  Private m_Parameters As ShortStackObjectSetValueParameters = New ShortStackObjectSetValueParameters
  Private m_Application As GplApplication
  Private m_ResourceToEdit As ShortStackResource
  Private m_FormName As String = DefaultFormName
  ''' <summary>
  ''' By default the manual flag is taken from the form.
  ''' </summary>
  Private m_ValueMode As ObjectValueMode = ObjectValueMode.UseFormValue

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

  ''' <summary>
  ''' Set before the form loads: the setter only ever hides bpeManual, and Load chooses the form
  ''' height from this mode.
  ''' </summary>
  Public Property ValueMode As ObjectValueMode
    Get
      Return m_ValueMode
    End Get
    Set(value As ObjectValueMode)
      m_ValueMode = value
      If m_ValueMode <> ObjectValueMode.UseFormValue Then
        bpeManual.Visible = False
      End If
    End Set
  End Property

#End Region

#Region "Methods"

  Private Sub ShortStackObjectSetValueForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    ' CType throws if Resource does not implement INetworkVariableModifiableValue.
    Dim modifiableValue = CType(Me.Resource, INetworkVariableModifiableValue)

    Dim editor As PropertyEditor = Nothing

    ' Integer values are limited to -128 to 127, Numeric values to the full Single range, and
    ' Boolean values to 0 or 1. Any other type adds no editor.
    Select Case modifiableValue.ValueType
      Case ModifiableValueType.Integer
        editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Resource.ResourceFormat, -128, 127)
        editor.ObjectQuery = NameOf(ShortStackObjectSetValueParameters.NumericValue)
      Case ModifiableValueType.Numeric
        editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Resource.ResourceFormat, Single.MinValue, Single.MaxValue)
        editor.ObjectQuery = NameOf(ShortStackObjectSetValueParameters.NumericValue)
      Case ModifiableValueType.Boolean
        ' A Boolean resource keeps any non-null format of its own and only falls back to a new
        ' BooleanFormat when it has none.
        If Resource.ResourceFormat IsNot Nothing Then
          editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Resource.ResourceFormat, 0, 1)
        Else
          editor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, New BooleanFormat, 0, 1)
        End If
        editor.ObjectQuery = NameOf(ShortStackObjectSetValueParameters.BooleanValue)
    End Select

    If editor IsNot Nothing Then
      editor.PropertyName = "Value:"
      editor.TabIndex = 1
      Me.FlowLayoutPanel1.Controls.Add(editor)
      editor.BringToFront()
    End If

    Me.Text = $"{m_FormName} {m_ResourceToEdit.Name} Value"

    ReadValueFromNetwork()

    Height = SetValueFormMinHeight

    ' For example, 125 becomes 153 when the manual control is shown, and stays 125 when it is
    ' hidden.
    If m_ValueMode = ObjectValueMode.UseFormValue Then
      Height += SetValueFormHeightAdjust
    End If

    ' Bound last, after the network read has filled the parameters.
    ObjectToBind = m_Parameters

  End Sub

  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

    If Not IsInError Then
      Me.DialogResult = DialogResult.OK
      Me.Close()
    End If
  End Sub

  Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

    Me.DialogResult = DialogResult.Cancel
    Me.Close()

  End Sub

  ''' <summary>
  ''' Each value read is saved on its parameter so that WriteValueToNetwork can later test it for
  ''' changes.
  ''' </summary>
  Private Sub ReadValueFromNetwork()

    Dim modifiableValue = CType(Me.Resource, INetworkVariableModifiableValue)

    Select Case modifiableValue.ValueType

      Case ModifiableValueType.Boolean
        m_Parameters.BooleanValue.Value = CInt(modifiableValue.Read(True))
        m_Parameters.BooleanValue.Save()

      Case ModifiableValueType.Integer, ModifiableValueType.Numeric
        m_Parameters.NumericValue.Value = CSng(modifiableValue.Read(True))
        m_Parameters.NumericValue.Save()

    End Select

    ' The manual flag is read for every value type, including types that leave the value
    ' untouched.
    m_Parameters.ValueMode.Value = modifiableValue.IsManual(True)
    m_Parameters.ValueMode.Save()

  End Sub

  ''' <summary>
  ''' In the two forced modes the manual flag is overwritten before the change checks, so the flag
  ''' written is the forced one and not the one read or edited.
  ''' </summary>
  Public Sub WriteValueToNetwork(resource As ShortStackResource, forcingValue As Boolean)

    Select Case m_ValueMode
      Case ObjectValueMode.ManualModeTrue
        m_Parameters.ValueMode.Value = True
      Case ObjectValueMode.ManualModeFalse
        m_Parameters.ValueMode.Value = False
    End Select

    ' A resource that does not implement the interface is skipped without writing, although the
    ' forced flag has already been stored.
    Dim networkVariable = TryCast(resource, INetworkVariableModifiableValue)
    If networkVariable Is Nothing Then
      Return
    End If

    Select Case networkVariable.ValueType

      Case ModifiableValueType.Boolean
        ' A Boolean write happens when forced, when the value changed, or when only the manual
        ' flag changed, and the value and flag are always sent together.
        If Not forcingValue AndAlso Not m_Parameters.BooleanValue.HasChanged AndAlso Not m_Parameters.ValueMode.HasChanged Then
          Return
        End If
        networkVariable.Write(m_Parameters.BooleanValue.Value, m_Parameters.ValueMode.Value)

      Case ModifiableValueType.Integer, ModifiableValueType.Numeric
        ' Integer and Numeric values follow the same rule, sent as the Single parameter with the
        ' flag.
        If forcingValue OrElse m_Parameters.NumericValue.HasChanged OrElse m_Parameters.ValueMode.HasChanged Then
          networkVariable.Write(m_Parameters.NumericValue.Value, m_Parameters.ValueMode.Value)
        End If

    End Select

  End Sub

#End Region

End Class

#End Region

End Namespace
