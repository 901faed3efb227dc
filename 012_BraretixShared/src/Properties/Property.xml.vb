' Reads and writes ObjectProperty values as XML. GenericPropertyXmlReader and
' GenericPropertyXmlWriter turn values marked with NumericRepresentationAttribute into binary or
' hexadecimal text and back, and leave every other case to the base ObjectProperty reader and
' writer. The formula-property pair adds an optional expression XML attribute next to the normal
' value. The function-property pair stores the expression text as the property's own string value.
' Each CanRead and CanWrite accepts the named property type and anything assignable to it.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Xml
Imports System.Linq
Imports System.Xml

Namespace Properties

  ' ======================================
  Public Class ExpressionFormulaPropertyXmlReader
    Inherits GenericPropertyXmlReader

    Public Shadows Property ObjectToRead() As IExpressionFormulaProperty
      Get
        Return DirectCast(MyBase.ObjectToRead, IExpressionFormulaProperty)
      End Get
      Set(value As IExpressionFormulaProperty)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(IExpressionFormulaProperty).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub InternalReadFromXmlNode(node As XmlNode, inContainerNode As Boolean)
      ' The base reads the ordinary property value first; the expression is applied only after
      ' that.
      MyBase.InternalReadFromXmlNode(node, inContainerNode)

      ' GetNodeForReading can give Nothing, and then nothing more is read.
      Dim nodeToRead = Me.GetNodeForReading(node)

      If (nodeToRead IsNot Nothing) Then
        Dim expressionNode = nodeToRead.SelectSingleNode("@expression")
        ' A missing or empty expression attribute leaves the current Expression as it was; it is
        ' not cleared.
        If (expressionNode IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(expressionNode.InnerText)) Then
          Me.ObjectToRead.Expression = New Expression(expressionNode.InnerText)
        End If
      End If
    End Sub

  End Class

  ' ======================================
  Public Class ExpressionFormulaPropertyXmlWriter
    Inherits GenericPropertyXmlWriter

    Public Shadows Property ObjectToWrite() As IExpressionFormulaProperty
      Get
        Return DirectCast(MyBase.ObjectToWrite, IExpressionFormulaProperty)
      End Get
      Set(value As IExpressionFormulaProperty)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(IExpressionFormulaProperty).IsAssignableFrom(objectType)
    End Function

    Protected Overloads Overrides Function InternalWriteToXmlNode(ByVal node As XmlNode, ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode)) As XmlNode
      ' The base writes the node first, and the expression attribute is then added to the node it
      ' returned.
      Dim rslt = MyBase.InternalWriteToXmlNode(node, customAttributesWriterCallback)

      ' No attribute is written when Expression is Nothing or its text is empty. The reader
      ' ignores a missing attribute, so such a property keeps its existing expression on reading.
      If Me.ObjectToWrite.Expression IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.ObjectToWrite.Expression.Text) Then
        Dim attr = rslt.OwnerDocument.CreateAttribute("expression")
        attr.InnerText = Me.ObjectToWrite.Expression.Text
        rslt.Attributes.Append(attr)
      End If

      Return rslt
    End Function

  End Class

  ' ======================================
  Public Class ExpressionFunctionPropertyXmlReader
    Inherits GenericPropertyXmlReader

    Public Shadows Property ObjectToRead() As ExpressionFunctionProperty
      Get
        Return DirectCast(MyBase.ObjectToRead, ExpressionFunctionProperty)
      End Get
      Set(value As ExpressionFunctionProperty)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(ExpressionFunctionProperty).IsAssignableFrom(objectType)
    End Function

    Protected Overloads Overrides Sub SetStringValueFromXml(value As String)
      Dim rslt As Object = Nothing

      ' An empty or missing string sets Expression to Nothing, clearing any earlier value. This
      ' differs from the formula reader, which keeps the earlier value.
      If (Not (String.IsNullOrEmpty(value))) Then
        rslt = New Expression(value)
      End If

      Me.ObjectToRead.Expression = CType(rslt, IExpression)
    End Sub

  End Class

  ' ======================================
  Public Class ExpressionFunctionPropertyXmlWriter
    Inherits GenericPropertyXmlWriter

    Public Shadows Property ObjectToWrite() As ExpressionFunctionProperty
      Get
        Return DirectCast(MyBase.ObjectToWrite, ExpressionFunctionProperty)
      End Get
      Set(value As ExpressionFunctionProperty)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(ExpressionFunctionProperty).IsAssignableFrom(objectType)
    End Function

    Protected Overloads Overrides Function GetStringValueForXml() As String
      Dim rslt As String

      ' A missing expression and one with empty text are both written as an empty string.
      ' SetStringValueFromXml reads that back as Nothing.
      If (Me.ObjectToWrite.Expression IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(Me.ObjectToWrite.Expression.Text)) Then
        rslt = Me.ObjectToWrite.Expression.Text
      Else
        rslt = String.Empty
      End If

      Return rslt
    End Function

  End Class

  ' ======================================
  Public Class GenericPropertyXmlReader
    Inherits ObjectPropertyXmlReader

    Protected Overrides Sub SetStringValueFromXml(value As String)
      ' Binary and hexadecimal text is parsed as Int64 and then converted to the property's
      ' ValueType. For example, "1010" in Binary gives 10, and "FF" in Hexadecimal gives 255,
      ' which is stored as a Byte if ValueType is Byte. Malformed text makes Convert.ToInt64
      ' throw, and a value out of range for ValueType makes ChangeType throw.
      If (Me.ObjectToRead.HasAttribute(Of NumericRepresentationAttribute)()) Then
        Select Case Me.ObjectToRead.GetAttribute(Of NumericRepresentationAttribute)().Representation
          Case NumericRepresentation.Binary
            Me.ObjectToRead.FastSetValue(Convert.ChangeType(Convert.ToInt64(value, 2), Me.ObjectToRead.ValueType))
          Case NumericRepresentation.Hexadecimal
            Me.ObjectToRead.FastSetValue(Convert.ChangeType(Convert.ToInt64(value, 16), Me.ObjectToRead.ValueType))
          Case Else
            ' Any other representation value falls back to the base string parsing.
            MyBase.SetStringValueFromXml(value)
        End Select
      Else
        MyBase.SetStringValueFromXml(value)
      End If
    End Sub

  End Class

  ' ======================================
  Public Class GenericPropertyXmlWriter
    Inherits ObjectPropertyXmlWriter

    Protected Overrides Function GetStringValueForXml() As String
      Dim rslt As String

      If (Me.ObjectToWrite.HasAttribute(Of NumericRepresentationAttribute)()) Then
        ' The value is widened to Int64 through IConvertible using the invariant culture, so any
        ' integral ValueType can be formatted. The value must be non-null and must implement
        ' IConvertible, or the cast throws.
        Dim v = DirectCast(Me.ObjectToWrite.Value, IConvertible).ToInt64(System.Globalization.CultureInfo.InvariantCulture)
        Select Case Me.ObjectToWrite.GetAttribute(Of NumericRepresentationAttribute)().Representation
          Case NumericRepresentation.Binary
            rslt = NumericRepresentationHelper.NumberToString(v, NumericRepresentation.Binary)
          Case NumericRepresentation.Hexadecimal
            rslt = NumericRepresentationHelper.NumberToString(v, NumericRepresentation.Hexadecimal)
          Case Else
            ' Representations other than Binary and Hexadecimal use the base formatting.
            rslt = MyBase.GetStringValueForXml()
        End Select
      Else
        rslt = MyBase.GetStringValueForXml()
      End If

      Return rslt
    End Function

  End Class

End Namespace
