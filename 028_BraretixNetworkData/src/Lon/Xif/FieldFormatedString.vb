' Holds a string field whose stored value is shown through a composite format pattern taken from a
' FormatedStringAttribute. InitializeType copies the attribute's pattern and default, then seeds
' the value. The Value getter wraps the raw base value with String.Format on each read, SetValue
' stores input unchanged, and Validate accepts anything.
Imports System.ComponentModel
Namespace Lon.Xif
    Public Class FieldFormatedString : Inherits Field
        Private m_Format As String
        Public Property Format() As String
            Get
                Return m_Format
            End Get
            Set(value As String)
                m_Format = value
            End Set
        End Property

        Public Overrides Property Value() As Object
            Get
                ' The raw value fills the {0} slot. For example, Format "<{0}>" with a stored "ab"
                ' reads back as "<ab>", while the base class keeps "ab".
                Return String.Format(Format, MyBase.Value)
            End Get
            Set(value As Object)
                MyBase.Value = value
            End Set
        End Property
        Public Shadows Property Attribute() As FormatedStringAttribute
            Get
                Return DirectCast(MyBase.Attribute, FormatedStringAttribute)
            End Get
            Set(value As FormatedStringAttribute)
                MyBase.Attribute = value
            End Set
        End Property
        Public Sub New(value As FormatedStringAttribute)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeType()
            Format = Attribute.Format
            DefaultValue = Attribute.DefaultValue
            Value = DefaultValue
        End Sub
        Public Overrides Function Validate() As Boolean
            LastError = String.Empty

            Return True
        End Function

        Public Overrides Sub SetValue(value As String)
            Me.Value = value
        End Sub
    End Class
End Namespace
