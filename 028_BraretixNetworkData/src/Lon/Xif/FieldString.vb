' Stores free text limited to a maximum length taken from a StringValueAttribute. InitializeType
' reads that limit and the default, and replaces a missing default with an empty string so that
' both Value and DefaultValue start non-Nothing. SetValue stores input as is; only Validate
' enforces the length.
Imports System.ComponentModel
Namespace Lon.Xif
    Public Class FieldString : Inherits Field
        ''' <summary>
        ''' Maximal string length
        ''' </summary>
        Private m_MaxLength As Integer

        Public Property MaxLength() As Integer
            Get
                Return m_MaxLength
            End Get
            Set(value As Integer)
                m_MaxLength = value
            End Set
        End Property

        Public Sub New(value As StringValueAttribute)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeType()
            MaxLength = DirectCast(Attribute, StringValueAttribute).MaxLength
            DefaultValue = DirectCast(Attribute, StringValueAttribute).DefaultValue
            Value = DefaultValue
            ' Value was already given the Nothing default above, so both are reset here and
            ' Validate does not report an unset value on a fresh field.
            If DefaultValue Is Nothing Then
                Value = ""
                DefaultValue = ""
            End If
        End Sub

        Public Overrides Function Validate() As Boolean
            LastError = String.Empty

            If Value Is Nothing Then
                LastError = "The value is not set."
                Return False
            End If

            Try
                ' The limit is inclusive: with MaxLength 8, an 8-character string passes and a
                ' 9-character one fails.
                If Value.ToString().Length > MaxLength Then
                    LastError = String.Format("The string length passed the limit {0}.", MaxLength)
                    Return False
                End If
            Catch ex As Exception
                LastError = ex.Message
                Return False
            End Try

            Return True
        End Function

        Public Overrides Sub SetValue(value As String)
            Me.Value = value
        End Sub
    End Class
End Namespace
