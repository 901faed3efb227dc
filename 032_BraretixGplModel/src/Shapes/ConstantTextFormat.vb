Namespace Shapes.Blocks
''' <summary>
''' Format that shows the value followed by a fixed text.
''' </summary>
Public Class ConstantTextFormat
  Inherits PortFormat

  Private m_Text As String

  ''' <summary>
  ''' Gets or sets the string to be displayed.
  ''' </summary>
  ''' <value>The string to be displayed.</value>
  ''' <exception cref="ArgumentException">One of the argument doesn't respect defined constraints.</exception>
  Public Property Text() As String
    Get
      Return m_Text
    End Get
    Set(ByVal value As String)
      ' '|' is PortFormat.PortFormatSeparator, so the text may not contain it. Nothing and an
      ' empty string are accepted.
      If (Not String.IsNullOrEmpty(value)) AndAlso value.Contains("|") Then
        Throw New ArgumentException(My.Resources.Model_Strings.ConstantTextFormat_Text_InvalidCharacter)
      End If
      m_Text = value
    End Set
  End Property

  ''' <summary>
  ''' Creates a new constant text format.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Creates a new constant text format.
  ''' </summary>
  ''' <param name="text">The text.</param>
  Public Sub New(ByVal text As String)
    If (Not String.IsNullOrEmpty(text)) AndAlso text.Contains("|") Then
      Throw New ArgumentException(My.Resources.Model_Strings.ConstantTextFormat_New_InvalidCharacter)
    End If
    m_Text = text
  End Sub

  Public Overrides Function GetFormattedText(value As Single, project As Project, precision As Integer, insertPlaceHolder As Boolean) As String
    Dim textToReturn As String
    If Double.IsNaN(value) Then
      textToReturn = GetFormattedSingle(value, precision, insertPlaceHolder)
    Else
      ' NaN shows as "null" without the text. For example, 5 with precision 2 and text "kg" gives
      ' "5 kg".
      textToReturn = GetFormattedSingle(value, precision, insertPlaceHolder) & " " & m_Text
    End If
    Return textToReturn
  End Function

  Public Overrides Function GetTextToSerialize() As String
    Return Text
  End Function

  ''' <summary>
  ''' Assigns directly, so this path skips the '|' check.
  ''' </summary>
  Public Overrides Sub SetSerializedText(ByVal text As String)
    m_Text = text
  End Sub

  Public Overrides Function Clone() As PortFormat
    ' Goes through the Text setter, so the '|' check runs again.
    Return New ConstantTextFormat With {.Text = Me.Text}
  End Function

  Public Overrides Function ToString() As String
    Return "Text: " & Me.Text
  End Function


  ''' <summary>
  ''' Compares Text only. With VB string equality, Nothing and "" count as equal.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If TypeOf obj Is ConstantTextFormat Then
      Return (CType(obj, ConstantTextFormat).Text = Me.Text)
    End If

    Return False
  End Function

End Class
End Namespace
