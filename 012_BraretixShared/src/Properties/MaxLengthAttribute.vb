Imports System.Globalization
Imports System.Xml

Namespace Properties
	''' <summary>
	''' Defines a maximal length of a string.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
	Public NotInheritable Class MaxLengthAttribute
		Inherits ValidatorAttribute
		Implements IXmlWritableAttribute

		''' <summary>
		''' The only constructor always overwrites this initial value.
		''' </summary>
		Private m_MaxLength As Int32 = Int32.MaxValue

		''' <summary>
		''' Gets the maximum length (number of letters) of a string.
		''' </summary>
		Public ReadOnly Property MaxLength() As Int32
			Get
				Return m_MaxLength
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of the <see cref="MaxLengthAttribute"/>, with the specified <paramref name="maxLength"/> property.
		''' </summary>
		''' <param name="maxLength">The maximum length (number of letters) of a string.</param>
		Public Sub New(maxLength As Int32)
			m_MaxLength = maxLength
		End Sub

		''' <summary>
		''' Saves the attribute in the specified XmlWriter.
		''' </summary>
		''' <param name="writer">The XmlWriter in which the attribute is written.</param>
		Public Sub WriteToXml(writer As System.Xml.XmlWriter) Implements IXmlWritableAttribute.WriteToXml
			' Invariant culture keeps the written number the same on every machine.
			writer.WriteAttributeString("maxLength", MaxLength.ToString(CultureInfo.InvariantCulture))
		End Sub

		''' <summary>
		''' Saves the attribute in the node.
		''' </summary>
		''' <param name="node">The node in which the attribute is written..</param>
		Public Sub WriteToXml(node As XmlNode) Implements IXmlWritableAttribute.WriteToXml
			Dim attribute As XmlAttribute = node.OwnerDocument.CreateAttribute("maxLength")
			attribute.Value = MaxLength.ToString(CultureInfo.InvariantCulture)
			node.Attributes.Append(attribute)

			attribute = node.OwnerDocument.CreateAttribute("maxLength")
			attribute.Value = MaxLength.ToString(CultureInfo.InvariantCulture)
			node.Attributes.Append(attribute)
		End Sub

		Public Overrides Function Validate(prop As ObjectProperty, value As Object) As Object
			' A Nothing value becomes an empty string, so the validated result is never Nothing.
			If value Is Nothing Then
				Return String.Empty
			End If

			' The length is taken from ToString(), so non-string values are checked by their text.
			' For example, with MaxLength 5, 123456 fails. The length counts UTF-16 characters.
			If value.ToString().Length > MaxLength Then
				Throw New ArgumentException(String.Format("The length of the value ({0}) is greater than the maximum number ({1}) of letters .", value.ToString(), MaxLength), "value")
			End If

			Return value
		End Function
	End Class
End Namespace
