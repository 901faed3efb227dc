' Holds a single-precision shape property. Reads fall back to DefaultValue while nothing is
' stored. Writes are converted with CSng and passed through the device platform's ValidateValue
' when the owner's project has one. Loading goes through the same setter, so saved values are
' validated again.
Imports System.Globalization

Namespace Shapes

    ''' <summary>
    ''' Represents a property that stores a single-precision floating point value.
    ''' </summary>
    Public Class SingleProperty
        Inherits ShapeProperty

        Private m_DefaultValue As Single

        Public Overrides Property Value As Object
            Get
                If MyBase.Value Is Nothing Then
                    Return DefaultValue
                Else
                    ' A stored value is returned widened to Double, while the fallback default
                    ' stays a Single.
                    Return CType(MyBase.Value, Double)
                End If
            End Get

            Set(ByVal value As Object)
                ' Owner must be set before assignment, as Owner.Project is read without a check.
                Dim proj = Owner.Project
                Dim val As Single = CSng(value)

                If proj IsNot Nothing AndAlso proj.DevicePlatform IsNot Nothing Then
                    val = proj.DevicePlatform.ValidateValue(val)
                End If

                MyBase.Value = val
            End Set
        End Property

        Public Overrides ReadOnly Property CanBeSerialized() As Boolean
            Get
                ' A value equal to the default is not written, e.g. 0 against a default of 0, so
                ' on load the property keeps its constructed value.
                Return Me.Value <> m_DefaultValue
            End Get
        End Property

        Public Property DefaultValue() As Single
            Get
                Return m_DefaultValue
            End Get

            Set(ByVal Value As Single)
                m_DefaultValue = Value
            End Set
        End Property

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Single)
            MyBase.New(name, initialValue)
        End Sub

        Public Sub New(ByVal name As String, ByVal initialValue As Single, ByVal defaultValue As Single)
            MyBase.New(name, initialValue)
            m_DefaultValue = defaultValue
        End Sub

        Friend Overrides Function GetValueToSerialize() As String
            If Value Is Nothing Then
                Return String.Empty
            End If
            ' Invariant culture uses a period as the decimal separator, e.g. 1.5 is written as
            ' "1.5", which Convert.ToSingle reads back on any machine.
            Return Convert.ToString(Value, CultureInfo.InvariantCulture)
        End Function

        Friend Overrides Sub SetSerializedValue(ByVal value As String)
            Me.Value = Convert.ToSingle(value, CultureInfo.InvariantCulture)
        End Sub
    End Class
End Namespace
