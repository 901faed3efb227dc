' A string page holding plain strings in registration order, each written null-terminated by the
' base class.
Imports System.IO

Namespace Configuration.Common
    Public Class StandardStringPage
        Inherits StringPage

        Private ReadOnly m_Strings As New List(Of String)

        Public Sub New(manager As LcdScreenConfigurationManager, pageId As LcdStringPageId)
            MyBase.New(manager, pageId, 0)
        End Sub

        Public Sub New(manager As LcdScreenConfigurationManager, pageId As LcdStringPageId, language As Integer)
            MyBase.New(manager, pageId, language)
        End Sub

        Public Overridable Function RegisterString(str As String) As Integer
            m_Strings.Add(str)

            ' The returned index is the string's position on the page, 0 for the first.
            Return m_Strings.Count - 1
        End Function

        Protected Overrides Sub WriteStringMembers(stream As Stream)
            For Each str As String In m_Strings
                WriteStringToStream(stream, str)
            Next
        End Sub

        Protected Overrides Sub WriteEndOfHeader(stream As Stream)
            stream.WriteByte(CByte(m_Strings.Count))
            ' The zero fills the slot where EnumStringPage writes its first value, so both header
            ' entries stay 8 bytes. More than 255 strings make CByte throw.
            stream.WriteByte(CByte(0))
        End Sub
    End Class
End Namespace
