' Base for pages of strings in the compiled LCD data. WriteToStream has the subclass append its
' strings to the shared strings stream, then adds a header entry only if bytes were added. The
' entry holds page id, language, the 2-byte offset and 2-byte length of the page's strings within
' that stream, then the subclass's header tail.
Imports System.IO
Imports System.Text
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Tools

Namespace Configuration.Common
    Public MustInherit Class StringPage
        Private Shared _Encoding As Encoding = System.Text.Encoding.UTF8

        Public ReadOnly Property Manager As LcdScreenConfigurationManager
            Get
                Return m_Manager
            End Get
        End Property

        Private ReadOnly m_Manager As LcdScreenConfigurationManager

        Public ReadOnly Property PageId As LcdStringPageId
            Get
                Return m_PageId
            End Get
        End Property

        Private ReadOnly m_PageId As LcdStringPageId

        Public Property Language As Integer
            Get
                Return m_Language
            End Get
            Set(value As Integer)
                m_Language = value
            End Set
        End Property

        Private m_Language As Integer

        Public Sub New(manager As LcdScreenConfigurationManager, pageId As LcdStringPageId)
            Me.New(manager, pageId, 0)
        End Sub

        Public Sub New(manager As LcdScreenConfigurationManager, pageId As LcdStringPageId, language As Integer)
            m_Manager = manager
            m_PageId = pageId
            m_Language = language
        End Sub

        Public Overridable Sub WriteToStream(platform As Platform, headerStream As Stream, stringsStream As Stream)
            Dim length As Integer = CInt(stringsStream.Length)

            WriteStringMembers(stringsStream)

            If stringsStream.Length > length Then
                headerStream.WriteByte(CByte(CInt(PageId)))
                headerStream.WriteByte(CByte(Language))
                ' The offset is the strings stream length before this page wrote. A first page
                ' holding only Français gets offset 0 and length 10, and the next page gets offset
                ' 10.
                headerStream.Write(BinaryConverter.GetBytes(CULng(length), 2, platform.DefaultEndianness), 0, 2)
                headerStream.Write(BinaryConverter.GetBytes(CULng(stringsStream.Length - length), 2, platform.DefaultEndianness), 0, 2)

                WriteEndOfHeader(headerStream)
            End If
        End Sub

        Protected MustOverride Sub WriteStringMembers(stream As Stream)

        Protected Sub WriteStringToStream(stream As Stream, str As String)
            ' Empty and Nothing strings become the single byte 3, so every string takes at least
            ' two bytes. Other strings are UTF-8, so Français is 9 bytes plus the terminator.
            If String.IsNullOrEmpty(str) Then
                stream.WriteByte(&H3)
            Else
                Dim asBytes As Byte() = _Encoding.GetBytes(str)
                stream.Write(asBytes, 0, asBytes.Length)
            End If

            stream.WriteByte(CByte(0))
        End Sub

        Protected MustOverride Sub WriteEndOfHeader(stream As Stream)
    End Class
End Namespace
