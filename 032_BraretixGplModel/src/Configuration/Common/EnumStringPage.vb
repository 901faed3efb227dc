' Writes a string page whose entries are named integer values. Each member is stored as a one-byte
' code relative to the first member, followed by its string. The header tail holds the member
' count and the first value, so a value is code - 1 + first value.
Imports System.IO

Namespace Configuration.Common
    Public Class EnumStringPage
        Inherits StringPage

        Private ReadOnly m_Members As New List(Of KeyValuePair(Of Integer, String))

        Public Sub New(manager As LcdScreenConfigurationManager, pageId As LcdStringPageId)
            MyBase.New(manager, pageId)
        End Sub

        Public Sub New(manager As LcdScreenConfigurationManager, pageId As LcdStringPageId, language As Integer)
            MyBase.New(manager, pageId, language)
        End Sub

        Public Sub AddMember(memberName As String, value As Integer)
            m_Members.Add(New KeyValuePair(Of Integer, String)(value, memberName))
        End Sub

        Protected Overrides Sub WriteStringMembers(stream As Stream)
            If m_Members.Count = 0 Then
                Return
            End If

            Dim asInt As Integer

            Dim vFirstValue As KeyValuePair(Of Integer, String) = m_Members.Item(0)
            asInt = vFirstValue.Key

            For Each item As KeyValuePair(Of Integer, String) In m_Members
                ' With values 0, 1, 2 the codes are 1, 2, 3. A value more than one below the
                ' first, or 255 or more above it, makes CByte throw OverflowException.
                stream.WriteByte(CByte(item.Key - asInt + 1))

                WriteStringToStream(stream, item.Value)
            Next
        End Sub

        Protected Overrides Sub WriteEndOfHeader(stream As Stream)
            stream.WriteByte(CByte(m_Members.Count))
            Dim asInt As Integer
            If m_Members.Count > 0 Then
                asInt = m_Members.Item(0).Key
            End If

            If asInt < 0 Then
                ' A negative first value is stored in two's complement, so -1 becomes 255.
                stream.WriteByte(CByte(&H100 + asInt))
            Else
                stream.WriteByte(CByte(asInt))
            End If
        End Sub
    End Class
End Namespace
