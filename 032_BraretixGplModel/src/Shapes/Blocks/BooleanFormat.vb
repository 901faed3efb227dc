' Turns a numeric port value into one of two labels, FalseText or TrueText, followed by the
' formatted number in parentheses. GetFormattedText chooses the label by the LookupMethod rule and
' falls back to the bare number when no label applies. GetTextToSerialize and SetSerializedText
' round-trip only the two texts as "true;false". Clone copies all three settings, while Equals
' compares only the texts.
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.CustomEnumerations
Imports System.Windows.Forms

Namespace Shapes.Blocks
    Public Class BooleanFormat
        Inherits PortFormat

        Private m_TrueText As String = "TRUE"
        Private m_FalseText As String = "FALSE"
        ''' <summary>
        ''' Under the default rule, zero maps to FalseText and any other value maps to TrueText.
        ''' </summary>
        Private m_LookupMethod As EnumLookupMethod = EnumLookupMethod.ByMemberValue

        Public Property TrueText() As String
            Get
                Return m_TrueText
            End Get
            Set(ByVal value As String)
                m_TrueText = value
            End Set
        End Property

        Public Property FalseText() As String
            Get
                Return m_FalseText
            End Get
            Set(ByVal value As String)
                m_FalseText = value
            End Set
        End Property

        Public Property LookupMethod() As EnumLookupMethod
            Get
                Return m_LookupMethod
            End Get
            Set(ByVal value As EnumLookupMethod)
                m_LookupMethod = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal trueText As String, ByVal falseText As String)
            m_TrueText = trueText
            m_FalseText = falseText

        End Sub

        Public Overrides Function GetFormattedText(ByVal value As Single, ByVal project As Project, ByVal precision As Integer, ByVal insertPlaceHolder As Boolean) As String
            ' NaN is handled first because under ByMemberValue a NaN is not equal to 0 and would
            ' otherwise be labelled TrueText.
            If Double.IsNaN(value) = True Then
                Return PortFormat.GetFormattedSingle(value, precision, insertPlaceHolder)
            Else
                ' The array order fixes index 0 as FalseText and index 1 as TrueText for the
                ' number and index rules.
                Dim s As String() = {m_FalseText, m_TrueText}

                Dim toReturn As String = String.Empty
                Select Case LookupMethod
                    Case EnumLookupMethod.ByMemberNumber
                        ' The value is treated as a 1-based position: 1 gives FalseText, 2 gives
                        ' TrueText, and 3 or 0 leaves the label empty. For 1.5, CInt(0.5) uses
                        ' banker's rounding to give 0, so the label is FalseText.
                        If value >= 1 AndAlso value <= s.Count Then
                            toReturn = s(CInt(value - 1))
                        End If
                    Case EnumLookupMethod.ByMemberIndex
                        ' The value is treated as a 0-based index: 0 gives FalseText and 1 gives
                        ' TrueText. For 1.5, Math.Round rounds to even and gives 2, so the check
                        ' fails and only the number is shown.
                        If value >= 0 AndAlso Math.Round(value) < s.Count Then
                            toReturn = s(CInt(value))
                        End If
                    Case EnumLookupMethod.ByMemberValue
                        If value = 0 Then
                            toReturn = m_FalseText
                        Else
                            toReturn = m_TrueText
                        End If
                End Select
                ' If no rule matched, or the chosen label is itself an empty string, only the
                ' formatted number is returned.
                If Not String.IsNullOrEmpty(toReturn) Then
                    toReturn = toReturn & " (" & PortFormat.GetFormattedSingle(value, precision, insertPlaceHolder) & ")"
                Else
                    toReturn = PortFormat.GetFormattedSingle(value, precision, insertPlaceHolder)
                End If
                Return toReturn
            End If

        End Function

        Public Overrides Function GetTextToSerialize() As String
            Return Me.m_TrueText & ";" & Me.m_FalseText
        End Function

        Public Overrides Sub SetSerializedText(ByVal text As String)
            ' Because empty entries are removed, an empty text, or a text containing ';', yields a
            ' count other than 2, and both texts are left unchanged. LookupMethod is not part of
            ' this string.
            Dim texts As String() = text.Split(New Char() {CType(";", Char)}, StringSplitOptions.RemoveEmptyEntries)
            If texts.Length = 2 Then
                Me.m_TrueText = texts(0)
                Me.m_FalseText = texts(1)
            End If
        End Sub

        Public Overrides Function Clone() As PortFormat
            Return New BooleanFormat With {.TrueText = Me.m_TrueText, .FalseText = Me.m_FalseText, .LookupMethod = Me.m_LookupMethod}
        End Function

        Public Overrides Function ToString() As String
            Return "Boolean" & " " & " (" & Me.m_TrueText & ";" & Me.m_FalseText & ")"
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is BooleanFormat Then
                Dim g As BooleanFormat = CType(obj, BooleanFormat)
                ' LookupMethod is not compared, so two formats that differ only in lookup rule
                ' count as equal.
                Return g.TrueText = Me.TrueText AndAlso g.FalseText = Me.FalseText
            End If
            Return False
        End Function

    End Class
End Namespace
