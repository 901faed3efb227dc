' Stores a font shape property whose default may be Nothing. Reads fall back to the default while
' nothing is stored. A value is written only when it differs from the default, through the font
' type converter in invariant text.
Imports System.ComponentModel

Namespace Shapes

    ''' <summary>
    ''' Represents a property that stores a font, serialized in its invariant text form
    ''' ("Arial, 7pt, style=Bold").
    ''' </summary>
    Public Class FontProperty
        Inherits ShapeProperty

        Private m_DefaultValue As Font

        Public Overrides Property Value As Object
            Get
                If MyBase.Value Is Nothing Then
                    Return DefaultValue
                Else
                    Return CType(MyBase.Value, Font)
                End If
            End Get

            Set(ByVal value As Object)
                ' Setting Nothing stores Nothing, unlike the value-type properties, so later reads
                ' return DefaultValue again.
                MyBase.Value = CType(value, Font)
            End Set
        End Property

        Public Overrides ReadOnly Property CanBeSerialized() As Boolean
            Get
                ' Object.Equals treats two Nothing fonts as equal and otherwise compares fonts by
                ' value, so a separate but equal Font instance is not written.
                Return Not Object.Equals(Me.Value, m_DefaultValue)
            End Get
        End Property

        Public Property DefaultValue() As Font
            Get
                Return m_DefaultValue
            End Get

            Set(ByVal Value As Font)
                m_DefaultValue = Value
            End Set
        End Property

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Font, ByVal defaultValue As Font)
            MyBase.New(name, initialValue)
            m_DefaultValue = defaultValue
        End Sub

        Friend Overrides Function GetValueToSerialize() As String
            ' Value is Nothing only when both the stored font and DefaultValue are Nothing, and an
            ' empty string is returned then.
            If Value Is Nothing Then
                Return String.Empty
            End If
            Return TypeDescriptor.GetConverter(GetType(Font)).ConvertToInvariantString(Value)
        End Function

        Friend Overrides Sub SetSerializedValue(ByVal value As String)
            Me.Value = TypeDescriptor.GetConverter(GetType(Font)).ConvertFromInvariantString(value)
        End Sub
    End Class
End Namespace
