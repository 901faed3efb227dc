' Stores a color shape property that has a default. Reads fall back to the default while nothing
' is stored, and a value is written only when it differs from the default. Values go through the
' color type converter in invariant text, so reading them back does not depend on the current
' culture.
Imports System.ComponentModel

Namespace Shapes

    ''' <summary>
    ''' Represents a property that stores a color, serialized in its invariant text form
    ''' ("Black", "255, 128, 0"...).
    ''' </summary>
    Public Class ColorProperty
        Inherits ShapeProperty

        Private m_DefaultValue As Color

        Public Overrides Property Value As Object
            Get
                If MyBase.Value Is Nothing Then
                    Return DefaultValue
                Else
                    Return CType(MyBase.Value, Color)
                End If
            End Get

            Set(ByVal value As Object)
                ' Nothing becomes an empty Color rather than Nothing, so the getter then stops
                ' returning DefaultValue.
                MyBase.Value = CType(value, Color)
            End Set
        End Property

        Public Overrides ReadOnly Property CanBeSerialized() As Boolean
            Get
                ' Compares ARGB values, not Color instances, so a named Black and an unnamed color
                ' with the same components count as equal and nothing is written.
                Return CType(Me.Value, Color).ToArgb() <> m_DefaultValue.ToArgb()
            End Get
        End Property

        Public Property DefaultValue() As Color
            Get
                Return m_DefaultValue
            End Get

            Set(ByVal Value As Color)
                m_DefaultValue = Value
            End Set
        End Property

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Color, ByVal defaultValue As Color)
            MyBase.New(name, initialValue)
            m_DefaultValue = defaultValue
        End Sub

        Friend Overrides Function GetValueToSerialize() As String
            Return TypeDescriptor.GetConverter(GetType(Color)).ConvertToInvariantString(Value)
        End Function

        Friend Overrides Sub SetSerializedValue(ByVal value As String)
            Me.Value = TypeDescriptor.GetConverter(GetType(Color)).ConvertFromInvariantString(value)
        End Sub
    End Class
End Namespace
