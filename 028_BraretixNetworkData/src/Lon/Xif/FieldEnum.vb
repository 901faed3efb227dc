Imports System.ComponentModel
Imports System.Xml

Namespace Lon.Xif
    ''' <summary>
    ''' Field holding a member of the linked enum, or a plain Integer when the attribute is
    ''' formatted.
    ''' </summary>
    Public Class FieldEnum : Inherits Field
        Public Shadows Property Attribute As LinkTypeAttribute
            Get
                Return DirectCast(MyBase.Attribute, LinkTypeAttribute)
            End Get
            Set(value As LinkTypeAttribute)
                MyBase.Attribute = value
            End Set
        End Property

        ''' <summary>
        ''' Enum Field Constructor
        ''' </summary>
        ''' <param name="value">LinkTypeAttribute value.</param>
        Public Sub New(value As LinkTypeAttribute)
            MyBase.New(value)
        End Sub


        ''' <summary>
        ''' Use initialisation of this field.
        ''' </summary>
        Protected Overrides Sub InitializeType()
            DefaultValue = Attribute.DefaultValue
            Value = DefaultValue
            Me.Type = Attribute.LinkedType
        End Sub

        ''' <summary>
        ''' Generate enum definition value depending of the current enum or integer value.
        ''' </summary>
        ''' <returns>Definition integer value.</returns>
        ''' <remarks>Work for LinkTypeAttrbute or descendant.</remarks>
        Public Overrides Function GetDefinitionValue() As String
            Dim result As LinkTypeFormatedAttribute = TryCast(Attribute, LinkTypeFormatedAttribute)
            ' Convert.ToInt32 gives the member's underlying number, e.g. a member with value 3
            ' writes "3".
            If result Is Nothing Then Return Convert.ToInt32(Value).ToString()

            ' Formatted attributes apply a numeric format string, e.g. "X2" turns 10 into "0A".
            Return Convert.ToInt32(Value).ToString(result.Format)
        End Function

        ''' <summary>
        ''' Return integer value.
        ''' </summary>
        ''' <returns>Integer value.</returns>
        Public Overrides Function GetNumericValue() As String
            Return GetDefinitionValue()
        End Function

        ''' <summary>
        ''' Check whatever the value is valid.
        ''' </summary>
        ''' <returns>Return False if the operation is false.</returns>
        Public Overrides Function Validate() As Boolean
            LastError = String.Empty

            If Value Is Nothing Then
                LastError = "The value is not set."
                Return False
            End If

            Try
                ' A value that is already a member of the linked enum is valid as it stands.
                If Value.GetType().IsEnum AndAlso Value.GetType().Equals(Type) Then Return True
                ' A matching number is replaced by its member, so Validate can change Value.
                If IsNumeric(Value) Then
                    For Each item As [Enum] In [Enum].GetValues(Type)
                        Dim numeric As Integer = Convert.ToInt32(item)
                        If numeric.Equals(CInt(Value)) Then
                            Me.Value = item
                            Return True
                        End If
                    Next
                    ' A number with no matching member skips the name search and fails as not in
                    ' the list.
                    Exit Try
                End If
                ' Names are compared ignoring case.
                For Each item As [Enum] In [Enum].GetValues(Type)
                    If item.ToString().ToLower().Equals(Value.ToString().ToLower()) Then
                        Me.Value = item
                        Return True
                    End If
                Next
            Catch exception As Exception
                LastError = exception.Message
                Return False
            End Try

            LastError = "The value is not in the list."
            Return False
        End Function

        ''' <summary>
        ''' Manipulate value by using a enum list.
        ''' </summary>
        ''' <param name="value"></param>
        Public Overrides Sub SetValue(value As String)
            If String.IsNullOrEmpty(value) Then Return

            ' Formatted attributes keep the raw Integer without member matching; CInt throws on
            ' non-numeric text.
            If TypeOf (Me.Attribute) Is LinkTypeFormatedAttribute Then
                Me.Value = CInt(value)
                Return
            End If

            ' An unmatched number or name keeps the current value.
            If IsNumeric(value) Then
                For Each item As [Enum] In [Enum].GetValues(Type)
                    If Convert.ToInt32(item).Equals(CInt(value)) Then
                        Me.Value = item
                        Return
                    End If
                Next
            Else
                For Each item As [Enum] In [Enum].GetValues(Type)
                    If item.ToString().ToLower().Equals(value.ToString().ToLower()) Then
                        Me.Value = item
                        Return
                    End If
                Next
            End If
        End Sub

        Public Overrides Sub ReadXml(value As XmlElement)
            If TypeOf (Me.Attribute) Is LinkTypeFormatedAttribute Then
                ' The stored attribute is parsed as hexadecimal when the format is hexadecimal,
                ' e.g. "1A" becomes 26, and as decimal otherwise; the fallback is the current
                ' formatted value.
                Dim formated As LinkTypeFormatedAttribute = DirectCast(Me.Attribute, LinkTypeFormatedAttribute)
                Dim text As String = Tools.ReadXmlAttribute(value, Name, Me.GetNumericValue())
                If formated.Format IsNot Nothing AndAlso formated.Format.StartsWith("X", StringComparison.OrdinalIgnoreCase) Then
                    SetValue(CInt("&H" & text))
                Else
                    SetValue(CInt(text))
                End If
            Else
                MyBase.ReadXml(value)
            End If
        End Sub

    End Class
End Namespace
