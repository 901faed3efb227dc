Imports System.Drawing
Imports System.IO
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Imaging
Imports Braretix.Shared.Tools

Namespace Configuration.Common
    ''' <summary>
    ''' Helper class responsible for the encoding of an LCD screen image file.
    ''' </summary>
    Public Class LcdImageEncoder
        Implements IDisposable

        ''' <summary>
        ''' Default width of the target image.
        ''' </summary>
        ''' <remarks>CCT supports a maximum width size of 400 pixels.</remarks>
        Public Const DefaultTargetImageSizeWidth As Integer = 400
        ''' <summary>
        ''' Default height of the target image.
        ''' </summary>
        ''' <remarks>CCT supports a maximum height size of 180 pixels.</remarks>
        Public Const DefaultTargetImageSizeHeight As Integer = 180

        Private m_OriginalImage As Bitmap
        Private m_CanDisposeOriginalImage As Boolean

        ''' <summary>
        ''' The size of the target image.
        ''' </summary>
        Public Property TargetImageSize As Size = New Size(DefaultTargetImageSizeWidth, DefaultTargetImageSizeHeight)
        ''' <summary>
        ''' The padding to apply to the target image.
        ''' </summary>
        ''' <remarks>The image calculated to fit the target image size will be further reduced so all sides will
        ''' be padded by the specified amount.</remarks>
        Public Property ImagePadding As Integer
        ''' <summary>
        ''' Indicates whether or not the original image may increase in size when adjusted to fit the target image size.
        ''' </summary>
        ''' <remarks>Most of the time, the original image will need to be scaled up in order to fit the target image
        ''' size. Setting this property to true will allow for that to happen.</remarks>
        Public Property AllowImageToGrow As Boolean
        ''' <summary>
        ''' The endianness of the underlying platform.
        ''' </summary>
        ''' <remarks>The final encoded image data will take into account the platform endianness.</remarks>
        Public Property PlatformEndianness As Endianness = Endianness.BigEndian

        Private m_TargetImage As Bitmap
        Private m_PixelGroups As New List(Of PixelColorGroup)
        Private m_Palette As New List(Of Color)

        ''' <summary>
        ''' The maximum size of the encoded image.
        ''' </summary>
        ''' <remarks>The default size is based on the a 400 x 180 pixels image (the max resolution supported
        ''' by the Modbus firmware).</remarks>
        Public Property MaximumEncodedImageSize As Integer = 18977

        ''' <summary>
        ''' Constructs a new instance of an LcdImageEncoder given the source image file.
        ''' </summary>
        ''' <param name="imageFilePath">The file path to the original image that will be encoded.</param>
        ''' <remarks>If the image file path is null, a file is not found or no image can be generated, the LcdImageEncoder will
        ''' be useless.</remarks>
        Public Sub New(imageFilePath As String)
            ' If the path is empty or the file is missing, no original image exists and
            ' GetPreferredImage returns Nothing.
            If Not String.IsNullOrEmpty(imageFilePath) AndAlso File.Exists(imageFilePath) Then
                m_OriginalImage = ImageTools.GetBitmapFromFile(imageFilePath, DefaultTargetImageSizeWidth, DefaultTargetImageSizeHeight)
                m_CanDisposeOriginalImage = True
            End If
        End Sub

        ''' <summary>
        ''' Constructs a new instance of an LcdImageEncoder given the source image itself.
        ''' </summary>
        ''' <param name="image">A Bitmap instnace that represents the original image that will be encoded.</param>
        ''' <remarks>If the <paramref name="image"/> is null, nothing will be encoded.</remarks>
        Public Sub New(image As Bitmap)
            m_OriginalImage = image
            ' The caller keeps ownership of this bitmap, so Dispose leaves it alone.
            m_CanDisposeOriginalImage = False
        End Sub

        ''' <summary>
        ''' The original image.
        ''' </summary>
        Public ReadOnly Property OriginalImage As Bitmap
            Get
                Return m_OriginalImage
            End Get
        End Property

        ''' <summary>
        ''' Generates and returns the image resulting from the scaling and color reduction of the original image.
        ''' </summary>
        ''' <remarks>The returned image is a clone of the temporary image generated for encoding purpose only.
        ''' It is not the real encoded image. To obtain the encoded image, use the 
        ''' LcdImageEncoder.GetRleEncodedImageData method instead.</remarks>
        Public Function GetPreferredImage() As Bitmap
            Return GetPreferredImage(False)
        End Function

        ''' <summary>
        ''' Generates and returns the image resulting from the scaling and color reduction of the original image.
        ''' </summary>
        ''' <param name="addWhitePadding">A boolean flag indicating if white padding must be added to the generated image
        ''' (to fit bounds of 400x180).</param>
        ''' <remarks>The returned image is a clone of the temporary image generated for encoding purpose only.
        ''' It is not the real encoded image. To obtain the encoded image, use the 
        ''' LcdImageEncoder.GetRleEncodedImageData method instead.</remarks>
        Public Function GetPreferredImage(addWhitePadding As Boolean) As Bitmap
            If OriginalImage Is Nothing Then
                Return Nothing
            End If

            GeneratePreferredTargetImage(addWhitePadding)
            ' Clone first, since the working image is disposed right after.
            Dim result = CType(m_TargetImage.Clone(), Bitmap)

            m_TargetImage.Dispose()
            Return result
        End Function

        ''' <summary>
        ''' Generates an RLE-encoded stream of data that represents the image source.
        ''' </summary>
        ''' <returns>The encoded data.</returns>
        Public Function GetRleEncodedImageData() As Byte()
            Try
                ' With no original image and the default size limit, the first pass still succeeds
                ' and returns a header with zero width and height and an empty palette.
                Return GeneratePreferredTargetImage(True)
            Finally
                If m_TargetImage IsNot Nothing Then
                    m_TargetImage.Dispose()
                End If
            End Try
        End Function

        Private Function GeneratePreferredTargetImage(addWhitePadding As Boolean) As Byte()
            Dim numberOfColors As Integer = 254
            Dim success As Boolean
            Dim encodedImage As Byte()

            Do
                Try
                    ' Each attempt quantizes a fresh scaled copy of the original, so fewer colours
                    ' never compound earlier loss.
                    m_TargetImage = GetScaledAndColorReducedImage(numberOfColors)

                    ' Padding comes before grouping so the white border is counted in the palette,
                    ' the runs and the size check.
                    If addWhitePadding Then
                        AddWhitePaddingToTargetImage()
                    End If

                    CreatePixelGroups()
                    ' Must follow CreatePixelGroups, which leaves only single color groups in the
                    ' list.
                    OptimizeGroups()

                    encodedImage = EncodeImage()
                    ' The limit applies to the whole output, including the 8-byte size and CRC
                    ' prefix.
                    If encodedImage.Length <= MaximumEncodedImageSize Then
                        success = True
                    Else
                        ' CInt rounds halves to even, so the sequence is 254, 127, 64, 32, 16 and
                        ' on down.
                        numberOfColors = CInt(numberOfColors / 2)
                    End If
                Finally
                    ' This runs on oversize results and on exceptions alike, so only the accepted
                    ' image survives the loop.
                    If Not success AndAlso m_TargetImage IsNot Nothing Then
                        m_TargetImage.Dispose()
                    End If
                End Try
            Loop While Not success

            Return encodedImage
        End Function

        Private Sub AddWhitePaddingToTargetImage()
            If m_TargetImage Is Nothing Then
                Return
            End If

            ' The result always has TargetImageSize, so the header later reports the full target
            ' width and height.
            Dim targetImageWithWhitePadding = New Bitmap(TargetImageSize.Width, TargetImageSize.Height)
            Dim originalImageWidth = m_TargetImage.Width
            Dim originalImageHeight = m_TargetImage.Height

            ' Centres the image. "/" yields a Double and CInt rounds halves to even; e.g. a 400
            ' wide target and a 297 wide image give 51.5, rounded to 52 on the left.
            Dim paddingWidth As Integer = CInt((TargetImageSize.Width - originalImageWidth) / 2)
            Dim paddingHeight As Integer = CInt((TargetImageSize.Height - originalImageHeight) / 2)

            Using g = Graphics.FromImage(targetImageWithWhitePadding)
                g.Clear(Color.White)
                g.DrawImage(m_TargetImage, New Rectangle(paddingWidth, paddingHeight, originalImageWidth, originalImageHeight))
            End Using

            m_TargetImage.Dispose()
            m_TargetImage = targetImageWithWhitePadding
        End Sub

        ''' <summary>
        ''' Generates the resulting image as a Bitmap applying only a scaling effect.
        ''' </summary>
        ''' <returns>A Bitmap instance representing a scaled version of the original image. The number of colors
        ''' <br/>present in the original image is not changed in the least. For example, if the original image
        ''' <br/>is in 32bpp, then the resulting image will also be in 32bpp with all of its original colors.</returns>
        Public Function GetScaledImage() As Bitmap
            If OriginalImage Is Nothing Then
                Return Nothing
            End If

            ' Padding is removed from both sides of each axis before fitting.
            Dim maxWidth = TargetImageSize.Width - (ImagePadding * 2)
            Dim maxHeight = TargetImageSize.Height - (ImagePadding * 2)
            ' The smaller ratio keeps the aspect ratio; e.g. 800x200 into 400x180 gives min(0.5,
            ' 0.9) = 0.5, so 400x100. "/" on Integers yields a Double, so nothing is truncated
            ' here.
            Dim ratio As Double = Math.Min(maxWidth / OriginalImage.Width, maxHeight / OriginalImage.Height)

            ' Without AllowImageToGrow a small image keeps its own size; e.g. 100x50 would
            ' otherwise become 360x180 at a ratio of 3.6.
            If Not AllowImageToGrow AndAlso ratio > 1 Then
                ratio = 1
            End If

            Dim width = CInt(OriginalImage.Width * ratio)
            Dim height = CInt(OriginalImage.Height * ratio)

            Return New Bitmap(OriginalImage, width, height)
        End Function

        ''' <summary>
        ''' Generates the resulting image as a Bitmap applying a scaling effect AND a color reduction.
        ''' </summary>
        ''' <returns>A Bitmap instance representing the resulting image with color reduction AND scaling applied.</returns>
        Public Function GetScaledAndColorReducedImage() As Bitmap
            Return GetScaledAndColorReducedImage(254)
        End Function

        ''' <summary>
        ''' Generates the resulting image as a Bitmap applying a scaling effect AND a color reduction.
        ''' </summary>
        ''' <param name="numberOfColors">The maximum number of colors to obtain in the final image.
        ''' Note that it cannot be higher than 254. In fact, even though a 8bpp image can contain up to 256 colors,
        ''' the first Color index will always be used for black (0x00, 0x00, 0x00) and the last index (0xff) for
        ''' white (0xff, 0xff, 0xff).</param>
        ''' <returns>A Bitmap instance representing a scaled version of the original image and whose number of
        ''' colors is less than or equal to <paramref name="numberOfColors"/>.</returns>
        Public Function GetScaledAndColorReducedImage(numberOfColors As Integer) As Bitmap
            If numberOfColors > 254 Then
                Throw New ArgumentException("The number of colors must be less than 255.")
            End If

            ' The scaled intermediate is released when the Using block exits.
            Using scaledImage = GetScaledImage()
                If scaledImage Is Nothing Then
                    Return Nothing
                End If
                Dim quantizer = New OctreeQuantizer(numberOfColors, 8)
                Return quantizer.Quantize(scaledImage)
            End Using
        End Function

        ''' <summary>
        ''' Scans rows top to bottom, left to right. The palette keeps the order of first
        ''' appearance, so a colour's index is fixed by where it first occurs.
        ''' </summary>
        Private Sub CreatePixelGroups()
            m_PixelGroups.Clear()
            m_Palette.Clear()

            If m_TargetImage Is Nothing Then
                Return
            End If

            ' Kept across rows, so a run can continue from the end of one row into the start of
            ' the next.
            Dim groupInfo As SingleColorPixelGroup = Nothing

            '-- Parse image to extract single color groups.
            For y = 0 To m_TargetImage.Height - 1
                For x = 0 To m_TargetImage.Width - 1
                    Dim pixelColor = m_TargetImage.GetPixel(x, y)

                    If Not m_Palette.Contains(pixelColor) Then
                        m_Palette.Add(pixelColor)
                    End If

                    ' Runs are capped at 255 pixels; e.g. 400 white pixels in a row become runs of
                    ' 255 and 145.
                    If groupInfo IsNot Nothing AndAlso groupInfo.PixelCount < 255 AndAlso pixelColor = groupInfo.Color Then
                        groupInfo.PixelCount += 1
                        Continue For
                    End If

                    groupInfo = New SingleColorPixelGroup(pixelColor, 1)
                    m_PixelGroups.Add(groupInfo)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Walks backwards so that replacing a stretch above i does not shift the indices still to
        ''' be visited. A stretch of consecutive one-pixel groups becomes one multiple color group
        ''' of at most 255 colours. A stretch of one stays as it is.
        ''' </summary>
        Private Sub OptimizeGroups()
            Dim currentGroup As MultipleColorPixelGroup = Nothing
            Dim lastIndex As Integer

            '-- Merge consecutive single color groups whose pixel count is 1.
            For i = m_PixelGroups.Count - 1 To 0 Step -1
                ' Indices at or below i still hold the single color groups from CreatePixelGroups,
                ' since merged groups are only inserted above i.
                Dim sGroup = CType(m_PixelGroups(i), SingleColorPixelGroup)

                If sGroup.PixelCount = 1 AndAlso (currentGroup Is Nothing OrElse currentGroup.Colors.Count < 255) Then
                    If currentGroup Is Nothing Then
                        currentGroup = New MultipleColorPixelGroup()
                        ' lastIndex is the highest index of the stretch being collected.
                        lastIndex = i
                    End If
                    ' Inserting at the front keeps the colours in scan order while walking
                    ' backwards.
                    currentGroup.Colors.Insert(0, sGroup.Color)
                ElseIf currentGroup IsNot Nothing AndAlso currentGroup.Colors.Count > 1 Then
                    ' Example: one-pixel groups at 3, 4 and 5 and a longer group at 2 give a total
                    ' of 3, so indices 3 to 5 are replaced by one merged group at 3.
                    Dim total = lastIndex - i
                    m_PixelGroups.RemoveRange(i + 1, total)
                    m_PixelGroups.Insert(i + 1, currentGroup)
                    currentGroup = Nothing
                Else
                    currentGroup = Nothing
                End If
            Next
        End Sub

        ''' <summary>
        ''' Size and CRC are written as placeholders first and filled in once the rest of the stream
        ''' is known.
        ''' </summary>
        Private Function EncodeImage() As Byte()
            Using m = New MemoryStream()
                '-- Point 1: Add a dummy image size.
                m.Write(BinaryConverter.GetBytes(0, PlatformEndianness), 0, 4)

                '-- Point 2: Add a dummy CRC value.
                m.Write(BinaryConverter.GetBytes(0, PlatformEndianness), 0, 4)

                '-- Point 3: Add proprietary header.
                m.WriteByte(&HFF)
                m.WriteByte(&H42)
                m.WriteByte(&H4D)

                '-- Point 4: Add Image bitmap header.
                m.Write(BinaryConverter.GetBytes(CShort(7), PlatformEndianness), 0, 2)
                ' Width and height fall back to 0 when no target image exists. CShort throws
                ' OverflowException for values above 32767.
                m.Write(BinaryConverter.GetBytes(CShort(If(m_TargetImage Is Nothing, 0, m_TargetImage.Width)), PlatformEndianness), 0, 2)
                m.Write(BinaryConverter.GetBytes(CShort(If(m_TargetImage Is Nothing, 0, m_TargetImage.Height)), PlatformEndianness), 0, 2)
                m.Write(BinaryConverter.GetBytes(CShort(If(m_TargetImage Is Nothing, 0, m_TargetImage.Width)), PlatformEndianness), 0, 2)
                m.Write(BinaryConverter.GetBytes(CShort(8), PlatformEndianness), 0, 2)
                m.Write(BinaryConverter.GetBytes(CShort(m_Palette.Count), PlatformEndianness), 0, 2)
                m.Write(BinaryConverter.GetBytes(CShort(0), PlatformEndianness), 0, 2)

                '-- Point 5: Add the palette of colors
                For Each c In m_Palette
                    ' Each palette entry is four bytes in R, G, B, A order. The groups receive
                    ' this same list when they are written.
                    m.WriteByte(c.R)
                    m.WriteByte(c.G)
                    m.WriteByte(c.B)
                    m.WriteByte(c.A)
                Next

                '-- Point 6: Add each group of colors.
                For Each g In m_PixelGroups
                    g.WriteToStream(m, m_Palette)
                Next

                '-- Point 7: Align of "3 by 4": write "0" byte until ((File Size - 8) % 4 = 3).
                Dim padding As Integer = CInt(3 - (m.Length - 8) Mod 4)
                For b = 1 To padding
                    m.WriteByte(0)
                Next

                '-- Point 8: Dump the size into the reserved set of bytes.
                m.Seek(0, SeekOrigin.Begin)
                ' The size counts every byte after the first 8, leaving the size and CRC fields
                ' out. Writing it leaves the position at 4, where the CRC is written next.
                m.Write(BinaryConverter.GetBytes(CInt(m.Length - 8), PlatformEndianness), 0, 4)

                '-- Point 9: Dump the CRC value into its bytes.
                Using crc = New CRC32()
                    crc.OutputEndianness = PlatformEndianness
                    ' The checksum covers the same bytes the size counts, so the CRC placeholder
                    ' does not affect it.
                    Dim CRCValue = crc.ComputeHash(m.ToArray(), 8, CInt(m.Length - 8))
                    m.Write(CRCValue, 0, 4)
                    ' Taken after the CRC is written, so the returned array includes it.
                    Return m.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The original image is released only when this class loaded it from a file. A bitmap
        ''' passed in stays the caller's to dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If m_CanDisposeOriginalImage AndAlso m_OriginalImage IsNot Nothing Then
                m_OriginalImage.Dispose()
            End If

            If m_TargetImage IsNot Nothing Then
                m_TargetImage.Dispose()
            End If

            m_PixelGroups.Clear()
            m_Palette.Clear()
        End Sub

    End Class
End Namespace
