' Stores a boolean shape property that has a default. Reads fall back to the default while nothing
' is stored. A value is written only when it differs from the default, as "True" or "False" in
' invariant text, and SetSerializedValue reads it back.
Imports System.Globalization

Namespace Shapes

    ''' <summary>
    ''' Represents a property that stores a boolean value.
    ''' </summary>
    Public Class BooleanProperty
        Inherits ShapeProperty

        Private m_DefaultValue As Boolean

        Public Overrides Property Value As Object
            Get
                If MyBase.Value Is Nothing Then
                    Return DefaultValue
                Else
                    Return CBool(MyBase.Value)
                End If
            End Get

            Set(ByVal value As Object)
                ' CBool turns Nothing into False, so once set the stored value is never Nothing
                ' and the getter stops falling back to DefaultValue.
                MyBase.Value = CBool(value)
            End Set
        End Property

        Public Overrides ReadOnly Property CanBeSerialized() As Boolean
            Get
                ' With default True and value False this is True and "False" is written; a value
                ' equal to the default is skipped.
                Return CBool(Me.Value) <> m_DefaultValue
            End Get
        End Property

        Public Property DefaultValue() As Boolean
            Get
                Return m_DefaultValue
            End Get

            Set(ByVal Value As Boolean)
                m_DefaultValue = Value
            End Set
        End Property

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' The default stays False here, so an initial value of True is serialized.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal initialValue As Boolean)
            MyBase.New(name, initialValue)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Boolean, ByVal defaultValue As Boolean)
            MyBase.New(name, initialValue)
            m_DefaultValue = defaultValue
        End Sub

        Friend Overrides Function GetValueToSerialize() As String
            Return Convert.ToString(CBool(Value), CultureInfo.InvariantCulture)
        End Function

        Friend Overrides Sub SetSerializedValue(ByVal value As String)
            Me.Value = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
        End Sub
    End Class
End Namespace
