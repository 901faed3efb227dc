' Holds a string shape property that returns DefaultValue while nothing is stored and is written
' only when it differs from that default. Unlike the numeric properties, it applies no platform
' validation.
Namespace Shapes

    ''' <summary>
    ''' Represents a property that stores a string value.
    ''' </summary>
    Public Class StringProperty
        Inherits ShapeProperty

        Private m_DefaultValue As String

        Public Overrides Property Value As Object
            Get
                If MyBase.Value Is Nothing Then
                    Return DefaultValue
                Else
                    Return CStr(MyBase.Value)
                End If
            End Get

            Set(ByVal value As Object)
                ' CStr keeps Nothing as Nothing, so assigning Nothing clears the stored text and
                ' the getter returns the default again.
                MyBase.Value = CStr(value)
            End Set
        End Property

        Public Overrides ReadOnly Property CanBeSerialized() As Boolean
            Get
                ' VB string comparison treats Nothing as equal to an empty string, so an empty
                ' value against a Nothing default is not written.
                Return Me.Value <> m_DefaultValue
            End Get
        End Property

        Public Property DefaultValue() As String
            Get
                Return m_DefaultValue
            End Get

            Set(ByVal Value As String)
                m_DefaultValue = Value
            End Set
        End Property

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As String)
            MyBase.New(name, initialValue)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As String, ByVal defaultValue As String)
            MyBase.New(name, initialValue)
            m_DefaultValue = defaultValue
        End Sub

        Friend Overrides Function GetValueToSerialize() As String
            If Value Is Nothing Then
                Return String.Empty
            End If
            Return CStr(Value)
        End Function

        Friend Overrides Sub SetSerializedValue(ByVal value As String)
            ' Loaded text is stored without conversion or validation.
            Me.Value = value
        End Sub
    End Class
End Namespace
