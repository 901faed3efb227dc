Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace Lon.Xif
    ''' <summary>
    ''' StringType (restriction) and Any (restriction) declaration.
    ''' </summary>
    Public Class LineString : Inherits Line
        ''' <summary>
        ''' Line Constructor
        ''' </summary>
        ''' <param name="value">Item's attribute</param>
        Public Sub New(value As StringValueAttribute)
            MyBase.New(value)
        End Sub
        ''' <summary>
        ''' Applied field declarations.
        ''' </summary>
        Protected Overrides Sub InitializeType()
            ReDim m_Field(0)

            Me(0) = New FieldString(DirectCast(Attribute, StringValueAttribute))

            Type = GetType(String)
        End Sub
        ''' <summary>
        ''' Generate LON Line.
        ''' </summary>
        ''' <returns>Line</returns>
        Public Overrides Function GetLine() As String
            Return Me(0).Value.ToString
        End Function
        ''' <summary>
        ''' Default write xml implementation.
        ''' </summary>
        ''' <param name="writer">Xml Writer to be output code.</param>
        Public Overrides Sub WriteXml(writer As XmlWriter)
            ' Disabled lines write nothing; OnCommandingAction runs before the line text is taken.
            If Not Enabled Then Return
            OnCommandingAction()

            ' The XML attribute name is the display name without spaces, e.g. "Model Number"
            ' becomes "ModelNumber"; ReadXml must build the same name.
            Tools.WriteXmlAttribute(writer, Attribute.DisplayName.Replace(" ", ""), GetLine())
        End Sub
        ''' <summary>
        ''' Default load xml implementation.
        ''' </summary>
        ''' <param name="value">Xml Element</param>
        Public Overrides Sub ReadXml(value As XmlElement)
            ' A missing attribute reads as the empty string, which FieldString stores without
            ' checks.
            Me(0).SetValue(Tools.ReadXmlAttribute(value, Attribute.DisplayName.Replace(" ", ""), ""))
        End Sub
        ''' <summary>
        ''' The line has no field enum (Type is String), so its one field is copied directly.
        ''' </summary>
        Public Overrides Sub Copy(value As Line)
            Me(0).Copy(value(0))
        End Sub
    End Class
End Namespace
