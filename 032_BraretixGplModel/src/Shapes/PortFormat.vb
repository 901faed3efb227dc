' Provides the base for objects that turn a port's Single value into display text and save
' themselves as a string. Subclasses supply the four-argument GetFormattedText, Clone,
' GetTextToSerialize and SetSerializedText. The shorter overloads fill in defaults and funnel into
' the abstract one. GetFormattedSingle is the shared number formatter that subclasses such as
' ConstantTextFormat and DrfFormat build on.
Namespace Shapes.Blocks
Public MustInherit Class PortFormat
  Implements ICloneable

  ''' <summary>
  ''' ConstantTextFormat refuses text containing this character.
  ''' </summary>
  Public Const PortFormatSeparator As String = "|"

  Public MustOverride Function GetFormattedText(ByVal value As Single, ByVal project As Project, ByVal precision As Integer, ByVal insertPlaceHolder As Boolean) As String

  Public Overridable ReadOnly Property IsValid() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overridable Function GetFormattedText(ByVal value As Single) As String
    ' The overload chain supplies the defaults: no project, precision 4 and no placeholder.
    Return GetFormattedText(value, Nothing)
  End Function

  Public Function GetFormattedText(ByVal value As Single, ByVal project As Project) As String
    Return GetFormattedText(value, project, 4)
  End Function

  Public Function GetFormattedText(ByVal value As Single, ByVal project As Project, ByVal precision As Integer) As String
    Return GetFormattedText(value, project, precision, False)
  End Function

  Public Shared Function GetFormattedSingle(ByVal dblValue As Single) As String
    Return GetFormattedSingle(dblValue, 4)
  End Function

  Public Shared Function GetFormattedSingle(ByVal dblValue As Single, ByVal precision As Integer) As String
    Return GetFormattedSingle(dblValue, precision, False)
  End Function

  Public Shared Function GetFormattedSingle(ByVal dblValue As Single, ByVal precision As Integer, ByVal insertPlaceHolder As Boolean) As String
    ' The special values are checked first, so NaN, positive infinity and negative infinity never
    ' reach the placeholder or number-format branches.
    If Double.IsNaN(dblValue) Then
      Return "null"
    End If

    If Double.IsPositiveInfinity(dblValue) Then
      Return "∞"
    End If

    If Double.IsNegativeInfinity(dblValue) Then
      Return "-∞"
    End If

    ' When a placeholder is requested, the number is replaced by "{0}" whatever the precision.
    If insertPlaceHolder Then
      Return "{0}"
    ElseIf precision < 0 Then
      Return dblValue.ToString("R")
    Else
      ' Precision 2 builds "#,0.##", so 1234.5 prints as "1,234.5" and 3 prints as "3". Separators
      ' follow the current culture because no culture is passed.
      Dim format As String = New String("#"c, precision)
      format = "#,0." & format
      Return dblValue.ToString(format)
    End If

  End Function


  Public Overridable Function GetExtendedSerializationText(ByVal project As Project) As String
    Return GetTextToSerialize()
  End Function

  ''' <summary>
  ''' By default the project is ignored and the plain serialized text is used; subclasses may
  ''' override to use it.
  ''' </summary>
  Public Overridable Sub SetExtendedSerializedText(ByVal text As String, ByVal project As Project)
    SetSerializedText(text)
  End Sub

  Public MustOverride Function Clone() As PortFormat

  ''' <summary>
  ''' Private interface implementation that routes ICloneable callers to the typed Clone.
  ''' </summary>
  Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
    Return Clone()
  End Function

  Public Overridable Overloads Function ToString(ByVal project As Project) As String
    Return Me.ToString
  End Function

  Public Shared Operator =(ByVal formatA As PortFormat, ByVal formatB As PortFormat) As Boolean
    ' Object.Equals returns True when both are Nothing and False when only one is; otherwise it
    ' calls the subclass Equals override.
    Return Object.Equals(formatA, formatB)
  End Operator

  Public Shared Operator <>(ByVal formatA As PortFormat, ByVal formatB As PortFormat) As Boolean
    Return Object.Equals(formatA, formatB) = False
  End Operator

  ''' <summary>
  ''' Gets the text to serialize.
  ''' </summary>
  ''' <returns>The text to serialize.</returns>
  Public MustOverride Function GetTextToSerialize() As String

  ''' <summary>
  ''' Sets the serialized text.
  ''' </summary>
  ''' <param name="text">The serialized text.</param>
  Public MustOverride Sub SetSerializedText(ByVal text As String)

End Class
End Namespace
