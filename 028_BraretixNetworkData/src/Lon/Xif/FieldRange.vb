' Keeps a numeric field inside an inclusive unsigned range taken from a LinkTypeRangeAttribute.
' InitializeType converts the attribute's bounds to UInteger, starts from the attribute default or
' else the minimum, and records the linked type. SetValue ignores text that is non-numeric or
' outside the range and stores accepted input as Double. Validate reports which check failed
' through LastError.
Imports System.ComponentModel

Namespace Lon.Xif
    Public Class FieldRange : Inherits Field
        Private m_MinValue As UInteger
        Private m_MaxValue As UInteger

        Public Property MinValue() As UInteger
            Get
                Return m_MinValue
            End Get
            Set(value As UInteger)
                m_MinValue = value
            End Set
        End Property
        Public Property MaxValue() As UInteger
            Get
                Return m_MaxValue
            End Get
            Set(value As UInteger)
                m_MaxValue = value
            End Set
        End Property
        Public Shadows Property Attribute() As LinkTypeRangeAttribute
            Get
                Return DirectCast(MyBase.Attribute, LinkTypeRangeAttribute)
            End Get
            Set(value As LinkTypeRangeAttribute)
                MyBase.Attribute = value
            End Set
        End Property
        Public Sub New(value As LinkTypeRangeAttribute)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeType()
            Dim rangeAttribute As LinkTypeRangeAttribute = Attribute

            MinValue = CType(rangeAttribute.MinValue, UInteger)
            MaxValue = CType(rangeAttribute.MaxValue, UInteger)
            ' A Nothing default falls back to the lower bound; for example, range 5..255 starts at
            ' 5.
            If Not rangeAttribute.DefaultValue Is Nothing Then
                DefaultValue = rangeAttribute.DefaultValue
            Else
                DefaultValue = MinValue
            End If

            Value = DefaultValue

            Type = Attribute.LinkedType
        End Sub

        Public Overrides Function Validate() As Boolean
            LastError = String.Empty

            If Value Is Nothing Then
                LastError = "The value is not set."
                Return False
            End If

            Try
                If Not IsNumeric(Value) Then
                    LastError = "The value is not a numeric value."
                    Return False
                End If

                ' The comparison is done in Double, so fractional values are measured too. With
                ' range 1..10, "10" passes, while "10.5" and "0" fall through to the out-of-range
                ' error.
                Dim numericValue As Double = CDbl(Value)
                If numericValue >= MinValue AndAlso numericValue <= MaxValue Then Return True
            Catch ex As Exception
                LastError = ex.Message
                Return False
            End Try

            LastError = "The value is out of range."
            Return False
        End Function

        Public Overrides Sub SetValue(value As String)
            If Not IsNumeric(value) Then Return

            Dim doubleValue As Double = CDbl(value)
            ' Out-of-range text is dropped without setting LastError, which leaves the previous
            ' value in place. For example, with range 0..100 the input "150" keeps the old value.
            If doubleValue >= MinValue AndAlso doubleValue <= MaxValue Then Me.Value = CDbl(value)
        End Sub

    End Class
End Namespace
