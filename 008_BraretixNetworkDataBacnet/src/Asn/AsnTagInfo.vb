Imports System.IO
Imports Braretix.Shared.Collections

Namespace Asn

    ''' <summary>
    ''' Represents information about a tag.
    ''' </summary>    
    Public Class AsnTagInfo

#Region "Fields"

        ''' <summary>
        ''' The tag type.
        ''' </summary>        
        Private m_TagType As AsnTagType = AsnTagType.InvalidTag

        ''' <summary>
        ''' The value bits of the tag header.
        ''' </summary>
        Private m_Value As Integer

        ''' <summary>
        ''' The tag number.
        ''' </summary>        
        Private m_TagNumber As Integer

        ''' <summary>
        ''' The tag length.
        ''' </summary>        
        Private m_TagNumberLength As Integer

        ''' <summary>
        ''' The data length.
        ''' </summary>        
        Private m_DataLength As Integer

        ''' <summary>
        ''' The tag data.
        ''' </summary>        
        Private m_Data As Byte()

        ''' <summary>
        ''' The parent tag.
        ''' </summary>        
        Private m_ParentTag As AsnTagInfo

        ''' <summary>
        ''' The data's position in the stream.
        ''' </summary>        
        Private m_DataPosition As Integer

        ''' <summary>
        ''' The children tags list.
        ''' </summary>        
        Private WithEvents m_ChildrenTags As PowerList(Of AsnTagInfo)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the tag type.
        ''' </summary>        
        Public ReadOnly Property TagType() As AsnTagType
            Get
                Return Me.m_TagType
            End Get
        End Property

        ''' <summary>
        ''' Gets the tag number.
        ''' </summary>        
        Public ReadOnly Property TagNumber() As Integer
            Get
                Return Me.m_TagNumber
            End Get
        End Property

        Public ReadOnly Property TagNumberLength() As Integer
            Get
                Return Me.m_TagNumberLength
            End Get
        End Property

        ''' <summary>
        ''' Gets the data length.
        ''' </summary>        
        Public ReadOnly Property DataLength() As Integer
            Get
                Return Me.m_DataLength
            End Get
        End Property

        ''' <summary>
        ''' Gets the tag data.
        ''' </summary>        
        Public ReadOnly Property Data() As Byte()
            Get
                Return Me.m_Data
            End Get
        End Property

        ''' <summary>
        ''' Gets the children tags list.
        ''' </summary>        
        Public ReadOnly Property ChildrenTags() As PowerList(Of AsnTagInfo)
            Get
                If Me.m_ChildrenTags Is Nothing Then
                    Me.m_ChildrenTags = New PowerList(Of AsnTagInfo)
                End If
                Return Me.m_ChildrenTags
            End Get
        End Property

        ''' <summary>
        ''' Gets the parent tag.
        ''' </summary>        
        Public ReadOnly Property ParentTag() As AsnTagInfo
            Get
                Return Me.m_ParentTag
            End Get
        End Property

        ''' <summary>
        ''' Gets the tag data position.
        ''' </summary>        
        Public ReadOnly Property DataPosition() As Integer
            Get
                Return Me.m_DataPosition
            End Get
        End Property

        Public ReadOnly Property Value() As Integer
            Get
                Return Me.m_Value
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Ctor
        ''' </summary>        
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="tagNumber">The tag number.</param>    
        ''' <param name="tagType">The tag type.</param>    
        Public Sub New(ByVal tagNumber As Integer, ByVal tagType As AsnTagType)
            Me.m_TagNumber = tagNumber
            Me.m_TagType = tagType
        End Sub

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="tagNumber">The tag number.</param>    
        ''' <param name="tagType">The tag type.</param>    
        ''' <param name="data">The tag data.</param>    
        Public Sub New(ByVal tagNumber As Integer, ByVal tagType As AsnTagType, ByVal data() As Byte)
            Me.m_TagNumber = tagNumber
            Me.m_TagType = tagType
            Me.m_Data = data

            Me.m_DataLength = data.Length

            ' Tag numbers of 15 and above need a second byte: the header's high nibble is F and
            ' the number follows.
            If Me.m_TagNumber >= 15 Then
                Me.m_TagNumberLength = 2
            Else
                Me.m_TagNumberLength = 1
            End If

            If tagType = AsnTagType.PrimitiveTag AndAlso tagNumber = 1 Then
                ' For a Boolean application tag (1), the value sits in the length bits. data(0)
                ' becomes DataLength and no data bytes are written. For example, {1} encodes as
                ' the single byte &H11.
                Me.m_DataLength = data(0)
                Me.m_Data = Nothing
            End If

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Read tag informations from a stream.
        ''' </summary>
        ''' <param name="stream">Stream to be read.</param>
        Public Sub ReadFromStream(ByVal stream As Stream)
            Dim headerByte As Byte

            Me.m_DataPosition = CInt(stream.Position)

            If stream.Position >= stream.Length Then
                Me.m_TagType = AsnTagType.InvalidTag
                Me.m_TagNumber = -1
                m_TagNumberLength = 0
                Exit Sub
            End If

            headerByte = CByte(stream.ReadByte())

            Me.m_TagNumber = headerByte

            ' The low 3 bits are kept as they are. They hold the length, or the Boolean value.
            Me.m_Value = headerByte And &H7

            ' A high nibble of F means the tag number is in the next byte. For example, &HF9 &H20
            ' is tag 32, context specific, with length 1.
            If (Me.m_TagNumber And &HF0) = &HF0 Then
                Me.m_TagNumber = stream.ReadByte()
                Me.m_TagNumberLength = 2
            Else
                Me.m_TagNumber = Me.m_TagNumber >> 4
                Me.m_TagNumberLength = 1
            End If

            ' Opening (E) and closing (F) are checked first because both also have bit 3 set,
            ' which would otherwise read as context specific.
            If (headerByte And &HF) = &HE Then
                Me.m_TagType = AsnTagType.OpeningTag
            ElseIf (headerByte And &HF) = &HF Then
                Me.m_TagType = AsnTagType.ClosingTag
            End If

            If Me.m_TagType = AsnTagType.InvalidTag Then
                If (headerByte And &H8) = &H8 Then
                    Me.m_TagType = AsnTagType.ContextSpecificTag
                Else
                    Me.m_TagType = AsnTagType.PrimitiveTag
                End If
            End If

            ' A length of 5 means an extended length byte follows. Values up to 253 are the length
            ' itself. 254 means the next 2 bytes, big-endian. 255 means the next 4. For example,
            ' &H65 &HFE &H01 &H2C is tag 6 with length 300.
            If (headerByte And &H7) = 5 AndAlso (Me.m_TagType = AsnTagType.PrimitiveTag OrElse Me.m_TagType = AsnTagType.ContextSpecificTag) Then
                'This is an extended value
                Dim extValue As Integer
                headerByte = CByte(stream.ReadByte())
                extValue = headerByte
                Me.m_DataLength = extValue
                ' This counts one extra byte, even when 254 or 255 brings two or four more.
                Me.m_TagNumberLength = Me.m_TagNumberLength + 1

                If extValue = 254 Then
                    Me.m_DataLength = stream.ReadByte() << 8
                    Me.m_DataLength = Me.m_DataLength Or stream.ReadByte()
                ElseIf extValue = 255 Then
                    Me.m_DataLength = stream.ReadByte() << 24
                    Me.m_DataLength = Me.m_DataLength Or stream.ReadByte() << 16
                    Me.m_DataLength = Me.m_DataLength Or stream.ReadByte() << 8
                    Me.m_DataLength = Me.m_DataLength Or stream.ReadByte()
                End If
            ElseIf Me.m_TagType = AsnTagType.ContextSpecificTag OrElse Me.m_TagType = AsnTagType.PrimitiveTag Then
                Me.m_DataLength = headerByte And &H7
            End If

            ' DataLength holds the Boolean value (0 or 1) here, so no bytes are consumed.
            If Me.m_TagType = AsnTagType.PrimitiveTag AndAlso Me.m_TagNumber = 1 Then
                'Boolean: the value is held in the tag header, there is no data to read.
            ElseIf Me.m_DataLength > 0 Then
                ' The length is checked against the bytes left in the stream before the buffer is
                ' allocated.
                If Me.m_DataLength > stream.Length - stream.Position Then
                    Throw New InvalidAsnTagException(String.Format("Invalid tag data length at position {0}. Read {1}, available {2}.", Me.m_DataPosition, Me.m_DataLength, stream.Length - stream.Position))
                End If
                Dim data As Byte() = New Byte(Me.m_DataLength - 1) {}
                stream.Read(data, 0, Me.m_DataLength)
                Me.m_Data = data
            End If

        End Sub

        ''' <summary>
        ''' Gets the tag bytes to be used to encode the ASN.1 stream.
        ''' </summary>
        ''' <returns>The tag bytes.</returns>    
        Public Function GetBytes() As Byte()
            Using data As New MemoryStream()
                Dim childTag As AsnTagInfo

                'Got to all children tags and get their encoded bytes. The root tag does NOT add itself to the data stream, only its children.
                For Each childTag In Me.ChildrenTags
                    childTag.WriteBytes(data)
                Next

                ' Trimming the capacity to the length makes GetBuffer return exactly the written
                ' bytes, with no spare zeros.
                data.Capacity = CInt(data.Length)
                Return data.GetBuffer()
            End Using
        End Function

        ''' <summary>
        ''' Writes the tag's data in the specified stream.
        ''' </summary>
        ''' <param name="stream">The stream to write the data to.</param>    
        Private Sub WriteBytes(ByVal stream As Stream)
            Dim byteHeader As Byte

            Select Case Me.m_TagType

                Case AsnTagType.ClosingTag
                    byteHeader = &HF

                Case AsnTagType.OpeningTag
                    byteHeader = &HE

                Case AsnTagType.PrimitiveTag, AsnTagType.ContextSpecificTag
                    ' Lengths over 4 write marker 5 in the header and the real length in the bytes
                    ' below. Opening and closing tags carry no length.
                    If Me.m_DataLength > 4 Then
                        byteHeader = &H5
                    Else
                        byteHeader = Me.m_DataLength
                    End If
            End Select

            ' Bit 3 is the context specific class bit.
            If Me.m_TagType = AsnTagType.ContextSpecificTag Then
                byteHeader = byteHeader Or &H8
            End If

            ' And 255 keeps only the low byte, so tag numbers above 255 do not round-trip.
            If Me.m_TagNumber >= 15 Then
                stream.WriteByte(&HF0 Or byteHeader)
                stream.WriteByte(CByte((Me.m_TagNumber And 255)))
            Else
                stream.WriteByte(Me.m_TagNumber << 4 Or byteHeader)
            End If

            ' The length is written in one of four ranges. Up to 4 it sits in the header, 5 to 253
            ' takes one byte, and up to 65535 takes marker 254 plus 2 bytes. Larger lengths take
            ' marker 255 plus 4 bytes. For example, 300 writes &HFE &H01 &H2C.
            If Me.m_DataLength > 65535 Then
                stream.WriteByte(255)
                stream.WriteByte(CByte(((Me.m_DataLength >> 24) And 255)))
                stream.WriteByte(CByte(((Me.m_DataLength >> 16) And 255)))
                stream.WriteByte(CByte(((Me.m_DataLength >> 8) And 255)))
                stream.WriteByte(CByte((Me.m_DataLength And 255)))
            ElseIf Me.m_DataLength > 253 Then
                stream.WriteByte(254)
                stream.WriteByte(CByte(((Me.m_DataLength >> 8) And 255)))
                stream.WriteByte(CByte((Me.m_DataLength And 255)))
            ElseIf Me.m_DataLength > 4 Then
                stream.WriteByte(Me.m_DataLength)
            End If

            If Me.m_Data IsNot Nothing Then
                stream.Write(Me.m_Data, 0, Me.m_Data.Length)
            End If

            ' This reads the field, not the property, so writing does not create empty child
            ' lists.
            If Not m_ChildrenTags Is Nothing Then
                For Each subTag As AsnTagInfo In Me.ChildrenTags
                    subTag.WriteBytes(stream)
                Next
            End If

            ' The closing tag is built here. Neither the decoder nor the encoder stores closing
            ' tags in the tree.
            If Me.m_TagType = AsnTagType.OpeningTag Then
                Dim tag As New AsnTagInfo(Me.TagNumber, AsnTagType.ClosingTag)
                tag.WriteBytes(stream)
            End If
        End Sub

        ''' <summary>
        ''' Get the context specific tag of the current tag or itself if current tag is already a context specific tag.
        ''' </summary>
        ''' <returns>Context specific tag.</returns>        
        Public Function GetContextSpecificTag() As AsnTagInfo
            ' Opening and closing tags are copied as a context tag that keeps the number and
            ' lengths. The original is left untouched.
            If Me.m_TagType = AsnTagType.ClosingTag Or Me.m_TagType = AsnTagType.OpeningTag Then
                Dim tag As New AsnTagInfo(Me.m_TagNumber, AsnTagType.ContextSpecificTag)
                tag.m_TagNumberLength = Me.m_TagNumberLength
                tag.m_DataLength = Me.m_DataLength
                Return tag
            End If

            Return Me
        End Function

        ''' <summary>
        ''' Catches the inserted event of the sub tags list.
        ''' </summary>
        ''' <param name="sender">The sender.</param>        
        ''' <param name="e">The new tag.</param>        
        Private Sub m_SubTags_Inserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of AsnTagInfo)) Handles m_ChildrenTags.Inserted
            ' The parent link is kept only through these list events. Any child added to
            ' ChildrenTags gets ParentTag set, and the decoder's closing step relies on that.
            e.Element.SetParentTag(Me)
        End Sub

        ''' <summary>
        ''' Catches the removed event of the sub tags list.
        ''' </summary>
        ''' <param name="sender">The sender.</param>        
        ''' <param name="e">The removed tag.</param>        
        Private Sub m_SubTags_Removed(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of AsnTagInfo)) Handles m_ChildrenTags.Removed
            e.Element.SetParentTag(Nothing)
        End Sub

        ''' <summary>
        ''' Sets the parent tag.
        ''' </summary>
        ''' <param name="parent">The tag.</param>        
        Private Sub SetParentTag(ByVal parent As AsnTagInfo)
            Me.m_ParentTag = parent
        End Sub

        ''' <summary>
        ''' Determines if the current tag is a Context Specific tag
        ''' </summary>
        ''' <returns>True when the tag is a Context Specific tag.</returns>
        Public Function IsContextSpecificTag() As Boolean
            ' Opening tags count as context specific, but closing tags do not.
            If Me.m_TagType = AsnTagType.ContextSpecificTag OrElse Me.m_TagType = AsnTagType.OpeningTag Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Gets the first child tag whose  tag number is equal to the specified tag nuber.
        ''' </summary>
        ''' <param name="tagNumber">The tag number to check.</param>
        ''' <returns>The children tag.</returns>
        Public Function GetChildTagFromTagNumber(ByVal tagNumber As Integer) As AsnTagInfo

            ' This returns the first match by number only. Application and context tag numbers are
            ' not told apart.
            For Each subTag As AsnTagInfo In ChildrenTags
                If subTag.TagNumber = tagNumber Then
                    Return subTag
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Determines if all the children tags have the same Tag Number and are all Primitive Tag.
        ''' </summary>
        ''' <returns>True when all the children tags have the same Tag Number and are all Primitive Tag.</returns>        
        Public Function IsAllChildrenTagsOfSamePrimitiveType() As Boolean
            ' -1 means no number has been seen yet. With no children the result is True. Any
            ' opening or context tag makes it False.
            Dim tagNumber As Integer = -1

            For Each subTag As AsnTagInfo In ChildrenTags
                If subTag.IsContextSpecificTag() Then
                    Return False
                ElseIf Not tagNumber = -1 Then
                    If Not subTag.TagNumber = tagNumber Then
                        Return False
                    End If
                Else
                    tagNumber = subTag.TagNumber
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Determines if the children contains constructed children. When this case happen, the tag is constructed too and cannot be encoded inline.
        ''' </summary>
        ''' <returns>True when the children contains constructed children, False otherwise.</returns>
        Public Function ContainsConstructedChildren() As Boolean
            For Each subTag As AsnTagInfo In ChildrenTags
                If subTag.TagType = AsnTagType.OpeningTag Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region

    End Class
End Namespace
