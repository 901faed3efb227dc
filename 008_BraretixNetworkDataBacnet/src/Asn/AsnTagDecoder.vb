Imports System.IO

Namespace Asn

    ''' <summary>
    ''' Decodes the ASN1 data to tag data.
    ''' </summary>    
    Public Class AsnTagDecoder

        Private m_Data As MemoryStream

        ''' <summary>
        ''' The currently opened tag.
        ''' </summary>        
        Private m_CurrentOpenedTag As AsnTagInfo

#Region "Constructor"

        ''' <summary>
        ''' Ctor
        ''' </summary>        
        Private Sub New()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Decodes the specified data.
        ''' </summary>
        ''' <param name="data">The data to decode</param>    
        Public Shared Function Decode(ByVal data() As Byte) As AsnTagInfo
            ' Each call gets a new instance because the cursor state lives in fields.
            Dim instance As New AsnTagDecoder()
            Using memoryStream As New MemoryStream(data)
                Return instance.Decode(memoryStream)
            End Using
        End Function

        ''' <summary>
        ''' Decodes the current tag.
        ''' </summary>
        ''' <param name="data">The data.</param>    
        Private Function Decode(ByVal data As MemoryStream) As AsnTagInfo

            ' The synthetic root, numbered -1, collects the top-level tags. The root is returned
            ' only when every opening tag has been closed; otherwise an exception is thrown.
            Me.m_CurrentOpenedTag = New AsnTagInfo(-1, AsnTagType.RootTag)
            Me.m_Data = data

            Dim tag As AsnTagInfo

            ' ReadFromStream reports the end of the stream as InvalidTag, which ends this loop.
            While True
                tag = Me.ReadNextTag()

                If tag Is Nothing Then
                    Exit While
                End If
            End While

            If Not Me.m_CurrentOpenedTag.TagType = AsnTagType.RootTag Then
                Throw New InvalidAsnTagException(String.Format("Unexpected end of data at position {0}. Tag {1} is not closed.", Me.m_Data.Position, Me.m_CurrentOpenedTag.TagNumber))
            End If

            Return Me.m_CurrentOpenedTag
        End Function

        ''' <summary>
        ''' Reads the next tag.
        ''' </summary>
        Private Function ReadNextTag() As AsnTagInfo

            Dim tag As AsnTagInfo
            Dim position As Integer = CInt(Me.m_Data.Position)

            tag = New AsnTagInfo()
            tag.ReadFromStream(m_Data)

            Select Case tag.TagType

                Case AsnTagType.OpeningTag

                    Me.m_CurrentOpenedTag.ChildrenTags.Add(tag)
                    Me.m_CurrentOpenedTag = tag

                Case AsnTagType.ClosingTag

                    ' A closing tag must match the innermost opening tag. ParentTag is set by the
                    ' Inserted handler when the opening tag was added to ChildrenTags.
                    If Not Me.m_CurrentOpenedTag.TagNumber = tag.TagNumber Then
                        Throw New InvalidAsnTagException(String.Format("Invalid closing tag at position {0}. Read {1}, expected {2}.", position, tag.TagNumber, Me.m_CurrentOpenedTag.TagNumber))
                    Else
                        Me.m_CurrentOpenedTag = Me.m_CurrentOpenedTag.ParentTag
                    End If

                Case AsnTagType.ContextSpecificTag

                    Me.m_CurrentOpenedTag.ChildrenTags.Add(tag)

                Case AsnTagType.PrimitiveTag

                    Me.m_CurrentOpenedTag.ChildrenTags.Add(tag)

                ' ReadFromStream leaves InvalidTag only at the end of the stream. Every header
                ' byte it reads gets one of the other types.
                Case AsnTagType.InvalidTag

                    'End reading
                    tag = Nothing

                Case Else

                    Throw New InvalidAsnTagException(String.Format("Invalid tag at position {0}. TagType={1} is not recognized.", position, tag.TagType.ToString()))

            End Select

            Return tag
        End Function

#End Region

    End Class
End Namespace
