' Holds an integer shape property. Reads fall back to DefaultValue while nothing is stored. Writes
' are coerced with CInt and, when the owner's project has a device platform, passed through that
' platform's ValidateValue before being stored. Saving writes invariant-culture text, and loading
' goes back through the same setter, so a loaded value is validated again.
Imports System.Globalization

Namespace Shapes

    ''' <summary>
    ''' Represents a property that stores an integer value.
    ''' </summary>
    Public Class IntegerProperty
        Inherits ShapeProperty

        Private m_DefaultValue As Integer
        ''' <summary>
        ''' Nullable so that the name-only constructor leaves it empty; CanBeSerialized then judges
        ''' the value against DefaultValue alone.
        ''' </summary>
        Private m_InitialValue As Integer?
        Private m_IsPlatformValue As Boolean = True

        Public Overrides ReadOnly Property CanBeSerialized() As Boolean
            Get
                ' A value equal to both the default and the value the property was constructed
                ' with is not written. After loading, the property keeps the value it was
                ' constructed with.
                Return Me.Value <> m_DefaultValue OrElse (m_InitialValue.HasValue AndAlso CInt(Me.Value) <> m_InitialValue.Value)
            End Get
        End Property

        Public Overrides Property Value As Object
            Get
                ' With nothing stored the default is returned, so this getter never yields
                ' Nothing.
                If MyBase.Value Is Nothing Then
                    Return DefaultValue
                Else
                    Return CType(MyBase.Value, Integer)
                End If
            End Get
            Set(ByVal value As Object)
                ' Owner must be set before assignment, as Owner.Project is read without a check;
                ' with no project or no platform the coerced value is stored as is.
                Dim proj = Owner.Project
                ' CInt rounds half to even, so 2.5 is stored as 2 and 3.5 as 4.
                Dim val = CInt(value)

                If proj IsNot Nothing AndAlso proj.DevicePlatform IsNot Nothing Then
                    val = proj.DevicePlatform.ValidateValue(val)
                End If

                MyBase.Value = val
            End Set
        End Property

        Public Property DefaultValue As Integer
            Get
                Return m_DefaultValue
            End Get
            Set(ByVal Value As Integer)
                m_DefaultValue = Value
            End Set
        End Property

        Public ReadOnly Property IsPlatformValue As Boolean
            Get
                Return m_IsPlatformValue
            End Get
        End Property

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Integer)
            MyBase.New(name, initialValue)
            m_InitialValue = initialValue
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Integer, ByVal defaultValue As Integer)
            MyBase.New(name, initialValue)
            m_InitialValue = initialValue
            m_DefaultValue = defaultValue
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Integer, ByVal defaultValue As Integer, ByVal isPlatformValue As Boolean)
            MyBase.New(name, initialValue)
            m_InitialValue = initialValue
            m_DefaultValue = defaultValue
            m_IsPlatformValue = isPlatformValue
        End Sub

        Friend Overrides Function GetValueToSerialize() As String
            If Value Is Nothing Then
                Return String.Empty
            End If

            ' Invariant culture keeps the text as plain digits with a leading minus, e.g. -1200
            ' becomes "-1200" on any machine.
            Return Convert.ToString(Value, CultureInfo.InvariantCulture)
        End Function

        Friend Overrides Sub SetSerializedValue(ByVal value As String)
            ' Text that is not an integer, such as "1.5", raises a FormatException, and a value
            ' beyond the Int32 range raises an OverflowException.
            Me.Value = Convert.ToInt32(value, CultureInfo.InvariantCulture)
        End Sub

    End Class
End Namespace
