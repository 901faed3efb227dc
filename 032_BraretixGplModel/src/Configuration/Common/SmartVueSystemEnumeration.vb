' System enumerations are numbered after the scene manager's regular enumerations and compile each
' member into a separator-prefixed string.
Imports System.Xml

Namespace Configuration.Common
Public Class SmartVueSystemEnumeration
    Inherits SmartVueEnumeration

    Public Overrides ReadOnly Property Index As Integer
        Get
            If SceneManager Is Nothing Then
                Return -1
            End If
            ' With 3 regular enumerations, the system enumeration at list position 1 gets index 3
            ' + 1 = 4.
            Return SceneManager.Enumerations.Count + SceneManager.SystemEnumerations.IndexOf(Me)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(node As XmlNode)
        MyBase.New(node)
    End Sub

    Public Overrides Function GetCompiledMembers(format As SmartVueStringFormat) As List(Of String)
        Dim lpenumMembers As New List(Of String)
        ' Binary output starts each member with a null character, while other formats use § twice,
        ' so member "A" becomes "§§A".
        Dim lpfontCharSeparatorNoFormat As Char = If(format = SmartVueStringFormat.BinaryString, Chr(0), "§"c)
        Dim lpfontCharSeparatorMemberValue As Char = "§"c
        For Each lpenumMemberValue In Me.Members
            lpenumMembers.Add(String.Format("{0}{1}{2}", lpfontCharSeparatorNoFormat, lpfontCharSeparatorMemberValue, lpenumMemberValue))
        Next
        Return lpenumMembers
    End Function
End Class
End Namespace
