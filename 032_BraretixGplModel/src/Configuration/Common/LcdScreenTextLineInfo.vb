' Holds one LCD text line's text, bold flag and color name, with custom serialization, cloning,
' and lookup of style and color codes. The color name is resolved against
' LcdScreenColorHelper.ColorDefinitions on each call rather than stored as a color.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization

Namespace Configuration.Common
    <Serializable()>
    Public Class LcdScreenTextLineInfo
        Inherits SerializableObject
        Implements ICloneable

        Private Const BoldTextCode As String = "%b"
        Private Const NormalTextCode As String = "%n"

        ''' <summary>
        ''' These fields are excluded from default field serialization; GetObjectData and
        ''' SetObjectData carry them under explicit names instead.
        ''' </summary>
        <NonSerialized()>
        Private m_Text As String
        <NonSerialized()>
        Private m_IsBold As Boolean
        <NonSerialized()>
        Private m_ColorName As String

        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
            End Set
        End Property

        Public Property IsBold As Boolean
            Get
                Return m_IsBold
            End Get
            Set(value As Boolean)
                m_IsBold = value
            End Set
        End Property

        Public Property ColorName As String
            Get
                Return m_ColorName
            End Get
            Set(value As String)
                m_ColorName = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(text As String, colorName As String, isBold As Boolean)
            Me.Text = text
            Me.IsBold = isBold
            Me.ColorName = colorName
        End Sub

        ''' <summary>
        ''' Only forwards to the base constructor; the field values are restored in SetObjectData.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' These key names must match those read in SetObjectData, or stored data no longer
            ' loads.
            info.AddValue("Text", m_Text)
            info.AddValue("IsBold", m_IsBold)
            info.AddValue("ColorName", m_ColorName)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)
            m_Text = CStr(info.GetValue("Text", GetType(String)))
            m_IsBold = CBool(info.GetValue("IsBold", GetType(Boolean)))
            m_ColorName = CStr(info.GetValue("ColorName", GetType(String)))
        End Sub

        Public Function GetStyleCode() As String
            Dim res As String

            If IsBold Then
                res = BoldTextCode
            Else
                res = NormalTextCode
            End If

            Return res
        End Function

        Public Function GetColorCode() As String
            For Each def As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                ' Color names match case-insensitively and the first matching definition wins. An
                ' unknown or Nothing name gives String.Empty.
                If String.Equals(ColorName, def.ColorName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return def.ColorCodeString
                End If
            Next

            Return String.Empty
        End Function

        Public Function GetColor() As Color
            For Each def As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                If String.Equals(ColorName, def.ColorName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return def.Color
                End If
            Next

            ' Returns Color.Empty when no definition matches, by the same rule as GetColorCode.
            Return Color.Empty
        End Function

        ''' <summary>
        ''' The interface method returns the typed Clone, so both paths produce the same copy.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        Public Function Clone() As LcdScreenTextLineInfo
            ' All three values are strings or a Boolean, so the copy shares nothing mutable with
            ' the original.
            Return New LcdScreenTextLineInfo() With {
                .Text = Text,
                .IsBold = IsBold,
                .ColorName = ColorName
            }
        End Function

        ''' <summary>
        ''' Unlike the color lookups, names compare case-sensitively here, so Red and red count as
        ''' different even though they resolve to the same color. The other line must not be
        ''' Nothing.
        ''' </summary>
        Public Function IsDifferent(other As LcdScreenTextLineInfo) As Boolean
            If Not String.Equals(ColorName, other.ColorName) Then
                Return True
            End If

            If IsBold <> other.IsBold Then
                Return True
            End If

            If Not String.Equals(Text, other.Text) Then
                Return True
            End If

            Return False
        End Function
    End Class
End Namespace
