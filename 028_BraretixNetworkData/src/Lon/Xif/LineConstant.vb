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
        ''' <summary>
        ''' The line has no field enum (Type), so its one field is written, read and copied
        ''' directly; being constant, that field writes, reads and copies nothing.
        ''' </summary>
        Public Overrides Sub WriteXml(writer As System.Xml.XmlWriter)
            If Not Enabled Then Return
            OnCommandingAction()
            Me(0).WriteXml(writer)
        End Sub
        Public Overrides Sub ReadXml(value As System.Xml.XmlElement)
            Me(0).ReadXml(value)
        End Sub
        Public Overrides Sub Copy(value As Line)
            Me(0).Copy(value(0))
        End Sub
    End Class
End Namespace
