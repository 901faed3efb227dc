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
    End Class
End Namespace
