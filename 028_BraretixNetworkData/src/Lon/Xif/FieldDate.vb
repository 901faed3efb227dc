' Produces a date-stamp field whose text comes from the current clock. The date is formatted with
' a .NET date format string under the en-US culture and then placed into a composite format
' template. InitializeType copies the format and template from the DateTypeWithFormatAttribute and
' marks the field constant. Value and DefaultValue rebuild the text on every read, so anything
' assigned through their setters is stored in the base class but never returned here.
Imports System.Globalization

Namespace Lon.Xif
    Public Class FieldDate : Inherits Field
        Public Overloads Property Attribute() As DateTypeWithFormatAttribute
            Get
                Return DirectCast(MyBase.Attribute, DateTypeWithFormatAttribute)
            End Get
            Set(value As DateTypeWithFormatAttribute)
                MyBase.Attribute = value
            End Set
        End Property

        Private m_Format As String
        Private m_Template As String

        Public Property Template() As String
            Get
                Return m_Template
            End Get
            Set(value As String)
                m_Template = value
            End Set
        End Property

        Public Property Format() As String
            Get
                Return m_Format
            End Get
            Set(value As String)
                m_Format = value
            End Set
        End Property

        Public Overrides Property DefaultValue() As Object
            Get
                ' The clock is read at each call, so two reads can differ. Example: with Format
                ' "yyyy-MM-dd" and Template "DATE {0}", the result is "DATE " followed by today's
                ' date. The en-US culture fixes separators and names whatever the machine's
                ' culture is.
                Return String.Format(Template, DateTime.Now.ToString(Format, CultureInfo.CreateSpecificCulture("en-US")))
            End Get
            Set(value As Object)
                MyBase.DefaultValue = value
            End Set
        End Property

        Public Overrides Property Value() As Object
            Get
                Return String.Format(Template, DateTime.Now.ToString(Format, CultureInfo.CreateSpecificCulture("en-US")))
            End Get
            Set(value As Object)
                MyBase.Value = value
            End Set
        End Property


        Public Sub New(value As DateTypeWithFormatAttribute)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeType()
            Format = Attribute.Format
            Template = Attribute.Template
            Constant = True
        End Sub

        ''' <summary>
        ''' Returns True unconditionally, because the value is generated rather than entered.
        ''' </summary>
        Public Overrides Function Validate() As Boolean
            LastError = String.Empty

            Return True
        End Function

        Public Overrides Sub SetValue(value As String)

        End Sub
    End Class
End Namespace
