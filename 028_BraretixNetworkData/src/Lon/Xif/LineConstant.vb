Imports System.Xml.Serialization

Namespace Lon.Xif
    ''' <summary>
    ''' One-field line whose text is the constant carried by the attribute.
    ''' </summary>
    Public Class LineConstant : Inherits Line
        ''' <summary>
        ''' Line Constructor
        ''' </summary>
        ''' <param name="value">Item's attribute</param>
        Public Sub New(value As ConstantStringValueAttribute)
            MyBase.New(value)
        End Sub
        ''' <summary>
        ''' Applied field declarations.
        ''' </summary>
        Protected Overrides Sub InitializeType()
            ReDim m_Field(0)

            ' FieldDiscrete marks this field constant, and its SetValue has no branch for constant
            ' attributes, so the line text always stays the attribute value.
            Me(0) = New FieldDiscrete(Attribute)
        End Sub
        ''' <summary>
        ''' Generate LON Line.
        ''' </summary>
        ''' <returns>Line</returns>
        Public Overrides Function GetLine() As String
            Return Me(0).Value.ToString
        End Function
    End Class
End Namespace
