Imports System.Xml.Serialization

Namespace Lon.Xif
    ''' <summary>
    ''' DateType (restriction) and Any (restriction) declaration.
    ''' </summary>
    Public Class LineDateType : Inherits Line
        ''' <summary>
        ''' Line Constructor
        ''' </summary>
        ''' <param name="value">Item's attribute</param>
        Public Sub New(value As DateTypeWithFormatAttribute)
            MyBase.New(value)
        End Sub
        ''' <summary>
        ''' Applied field declarations.
        ''' </summary>
        Protected Overrides Sub InitializeType()
            ' Single date field; its text comes from the clock, not from loaded input.
            ReDim m_Field(0)

            Me(0) = New FieldDate(DirectCast(Attribute, DateTypeWithFormatAttribute))

            Type = GetType(String)
        End Sub
        ''' <summary>
        ''' Generate LON Line.
        ''' </summary>
        ''' <returns>Line</returns>
        Public Overrides Function GetLine() As String
            ' Changes on every call because FieldDate reads the current time.
            Return Me(0).Value.ToString
        End Function
        ''' <summary>
        ''' The line has no field enum (Type is String), so its one field is written, read and
        ''' copied directly; reading and copying leave the date, which comes from the clock.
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
